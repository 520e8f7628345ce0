using System;
using System.IO;
using System.Linq;
using COMMUNICATIONADAPTERSERVERLib;
using ECMPlugin.VersionedData;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;
using Xunit;
using static Frames;

// 017's jobs as the simulator runs them: CComTrainer starts the trainer application of the shipped simulator database, whose
// Plugins table loads FlashManager.dll for each ECM (CDL 1001 at instance 0, ATA 1002 at 1, J1939 1003 at 2), and request frames
// go through the loopback adapter stand-in. ATA flash frames come from MID 0 (first byte), then the PID; the ECM answers from MID 1
// with a status byte in place of the PID. CDL: tool 0x80 to the ECM 0x24 (to the flash address 0xFE once in flash mode), the PID
// right after the addresses, then a byte count. J1939: PGN 0xEF00, priority 6, tool 0xF9 to address 2, command (0x80 read,
// 0x81 write), PID; the flash status (PID 0x88) is command << 4 | mode.
public class FlashManagerTests : IDisposable
{
    private const T_DATALINK CDL = T_DATALINK.T_DATALINK_CDL, ATA = T_DATALINK.T_DATALINK_TA, J1939 = T_DATALINK.T_DATALINK_J1939;
    private const string SerialNumber = "43 44 4C 30 30 30 31 30 30 31"; // "CDL0001001", PID 63505 of the CDL ECM
    private static readonly string Program = SimulatorProgram.Create("");
    private readonly CComTrainer Trainer = SimulatorProgram.Start(Program);

    public void Dispose()
    {
        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
    }

    private ECM.CTormeNex ECMAt(int Instance)
    {
        return SimulatorProgram.ECMs(Trainer)[Instance];
    }

    private string Value(int Instance, ulong PID)
    {
        return SimulatorProgram.Value(Trainer, Instance, PID);
    }

    private static void EnterCDLFlashMode()
    {
        Send(CDL, "80 24 F8 0D 0B 11 " + SerialNumber);
        Assert.Equal("00 00 F4 2F 0B 11 " + SerialNumber + " 02 05", Next(CDL));
        Assert.Equal("00 00 F4 2F 0B 11 " + SerialNumber + " 02 05", Next(CDL));
        Assert.Equal("FE 80 F8 0D 02 00 AA", Next(CDL));
    }

    [Fact]
    public void EachECMStartsTheIdleStateOfItsDataLink()
    {
        Assert.Equal("01 00 AA", Ask(ATA, "00 07"));
        Assert.Equal("00 EF 00 06 02 F9 88 00 00 FF FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 80 88"));
    }

    [Fact]
    public void AnATASessionSendsTheIDsAcknowledgesBlocksAndAsksToResendOnAGap()
    {
        // Detection: 0xFAA3 + 0xFB11 under status 0x0E, 0xFAA2 under 0x0F, 0xFB50 under 0x08.
        Send(ATA, "00 0E");
        Assert.Equal("01 0E 50 52 47 30 30 30 30 30 30 32 32 33 34 35 36 37 38 2D 30 31", Next(ATA));
        Assert.Equal("01 0F 49 4E 54 30 30 30 30 30 30 31", Next(ATA));
        Assert.Equal("01 08 41 54 41 30 30 30 31 30 30 32", Next(ATA));
        Assert.Equal("01 00 AA", Ask(ATA, "00 05 01"));

        // Packet 2 before packet 1: rejected, and the resend request names block 0, packet 1.
        Send(ATA, "00 04 00 00 11");
        Send(ATA, "00 24 00 00 11");
        Assert.Equal("01 05 01", Next(ATA));
        Assert.Equal("01 04 00 00 01", Next(ATA));
        for (int Packet = 1; Packet < 15; Packet++)
        {
            Send(ATA, string.Format("00 {0:X}4 00 00 11", Packet));
        }
        Assert.Null(Next(ATA, 500));
        Assert.Equal("01 00 AA", Ask(ATA, "00 F4 00 00 11"));
    }

    [Fact]
    public void ATAStoresTheServiceToolSerialFilePartNumberAndInternalFileID()
    {
        Assert.Equal("01 00 AA", Ask(ATA, "00 08 53 4E 30 30 30 30 30 30 30 31 50 4E 2D 31"));
        Assert.Equal("53 4E 30 30 30 30 30 30 30 31", Value(1, 0xFAA3));
        Assert.Equal("50 4E 2D 31", Value(1, 0xFB11));
        Assert.Equal("01 00 AA", Ask(ATA, "00 09 49 44 30 30 30 41 42 43"));
        Assert.Equal("49 44 30 30 30 41 42 43", Value(1, 0xFAA2));
        // The checksum exchange answers with bytes 5 and 6 of the internal file ID.
        Assert.Equal("01 06 41 42", Ask(ATA, "00 0D"));
    }

    [Fact]
    public void CDLEntersFlashModeOnlyForTheECMSerialNumber()
    {
        Send(CDL, "80 24 F8 0D 0B 11 43 44 4C 30 30 30 31 30 30 32");
        Assert.Null(Next(CDL, 500));
        EnterCDLFlashMode();
    }

    [Fact]
    public void ACDLFlashSessionStoresTheIDsCountsBlocksAndEnds()
    {
        EnterCDLFlashMode();
        Send(CDL, "80 FE F8 0D 01 0E");
        Assert.Equal("FE 80 F8 11 0A " + SerialNumber, Next(CDL));
        Assert.Equal("FE 80 F8 14 0A 31 32 33 34 35 36 37 2D 30 31", Next(CDL));
        Assert.Equal("FE 80 F8 0E 02 01 02", Next(CDL));
        Assert.Equal("FE 80 F8 0F 0A 50 52 47 30 30 30 30 30 30 31", Next(CDL));

        Assert.Equal("FE 80 F8 0D 02 00 AA", Ask(CDL, "80 FE F8 0D 03 09 12 34"));
        Assert.Equal("12 34", Value(0, 0xF80E));
        Assert.Equal("FE 80 F8 0D 02 00 AA", Ask(CDL, "80 FE F8 0D 01 02"));
        for (int Packet = 0; Packet < 15; Packet++)
        {
            Send(CDL, string.Format("80 FE 85 03 {0:X2} AA BB", Packet));
        }
        Assert.Equal("FE 80 F8 0D 03 06 01 00", Ask(CDL, "80 FE 85 03 0F AA BB"));
        Assert.Equal("FE 80 F8 0D 04 0C 01 AB CD", Ask(CDL, "80 FE F8 0D 04 0C 00 AB CD"));
        Assert.Equal("FE 80 F8 0D 0C 13 FF " + SerialNumber, Ask(CDL, "80 FE F8 0D 01 13"));
        Assert.Equal("FE 80 F8 0D 02 00 AA", Ask(CDL, "80 FE F8 14 04 41 42 43 44"));
        Assert.Equal("41 42 43 44", Value(0, 0xF814));

        Assert.Equal("FE 80 F8 0D 02 00 AA", Ask(CDL, "80 FE F8 0D 01 14"));
        Send(CDL, "80 FE F8 0D 01 01");
        Assert.Null(Next(CDL, 500));
    }

    [Fact]
    public void AJ1939FlashSessionChecksOffsetsReportsBusyThenTheChecksumAndTerminates()
    {
        const string Reply = "00 EF 00 06 02 F9 ";
        Send(J1939, "00 EF 00 06 F9 02 81 88 00 01 00 00 00 00");
        Assert.Equal("00 DF 00 06 02 FF 83 88 FF FF FF F0 FF FF", Next(J1939));
        Assert.Equal(Reply + "83 88 00 01 FF FF FF FF", Next(J1939));

        // The first block must start at offset 0 (InvalidOffset 6), and the data must have the announced length (BadFileData 0x0C).
        Assert.Equal(Reply + "83 88 00 61 00 00 00 08", Ask(J1939, "00 EF 00 06 F9 02 81 F0 01 00 00 00 08 00 04"));
        Assert.Equal(Reply + "83 88 00 71 FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 F0 01 00 00 00 00 00 04"));
        Assert.Equal(Reply + "83 88 00 C1 FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 F0 02 00 00 00 00 01 02 03"));
        Assert.Equal(Reply + "83 88 00 81 00 00 00 04", Ask(J1939, "00 EF 00 06 F9 02 81 F0 02 00 00 00 00 01 02 03 04"));

        // A new hardware ID puts it in file mode.
        ECMAt(2).DataManager.SetPIDValue(DATALINK.J1939, 0xFFFFFFFD, new CByteDataV1(new byte[] { 1, 2 }), false);
        Assert.Equal(Reply + "83 88 00 02 FF FF FF FF", Next(J1939));

        Assert.Equal(Reply + "83 88 00 14 FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 88 00 23 11 22 33 44"));
        string Status;
        DateTime End = DateTime.UtcNow.AddMilliseconds(TimeOut);
        while ((Status = Ask(J1939, "00 EF 00 06 F9 02 80 88")) == Reply + "88 00 14 FF FF FF FF FF" && DateTime.UtcNow < End)
        {
            System.Threading.Thread.Sleep(100);
        }
        Assert.Equal(Reply + "88 00 23 11 22 33 44 FF", Status);

        Assert.Equal(Reply + "83 88 00 90 FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 88 00 90 00 00 00 00"));
        Assert.Equal(Reply + "88 00 00 FF FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 80 88"));
    }
}
