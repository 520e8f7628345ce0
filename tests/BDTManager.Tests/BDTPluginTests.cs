using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using COMMUNICATIONADAPTERSERVERLib;
using ECM;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;
using Xunit;
using static Frames;

// 002's jobs as the training program runs them: CComTrainer starts application 1 of the shipped simulator database
// (CDL ECM 1001, ATA ECM 1002, J1939 ECM 1003, each with the BDT plug-in of its Plugins table), and a tool's request
// frames go through the loopback adapter stand-in. Only one simulator database may be open per process, so every
// test that starts the trainer is in this class.
public class BDTPluginTests : IDisposable
{
    private static readonly string ProgramDirectory = SimulatorProgram.Create("");
    private readonly CComTrainer Trainer = new CComTrainer();
    private const T_DATALINK CDL = T_DATALINK.T_DATALINK_CDL, ATA = T_DATALINK.T_DATALINK_TA, J1939 = T_DATALINK.T_DATALINK_J1939;
    // J1939: proprietary A (PGN 0xEF00), priority 6, from the tool 0xF9 to the ECM at address 2; answers come back
    // with the two addresses swapped. The BDT PID is the first data byte.
    private const string ToJ1939 = "00 EF 00 06 F9 02 ", FromJ1939 = "00 EF 00 06 02 F9 ";

    public BDTPluginTests()
    {
        Trainer.Initialize(1, (int)LANGUAGE.English, ProgramDirectory, Path.Combine(ProgramDirectory, "User-" + Guid.NewGuid().ToString("N")));
        Trainer.StartApplication(1);
    }

    public void Dispose()
    {
        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
        // Frames a test did not read (e.g. a request to send of a transfer it left open) are not for the next test.
        Frames.Drain();
    }

    private static string Hex(byte[] Frame)
    {
        return BitConverter.ToString(Frame).Replace("-", " ");
    }

    [Fact]
    public void TheServerOfEachDataLinkAnswersTheProtocolVersionRequest()
    {
        // Version 1 of the 1-byte version information, protocol 2: CDL PID 0xF86A (count byte added), ATA PID 0xFE15.
        Assert.Equal("24 80 F8 6A 04 01 01 00 02", Ask(CDL, "80 24 F8 6A"));
        Assert.Equal("80 FE AC 90 FE 15 01 01 00 02", Ask(ATA, "AC FE 80 80 FE 15"));
    }

    [Fact]
    public void AConnectionRequestPicksTheFilesByDataTypeAndIndexAndAnswersOnTheLinksPIDs()
    {
        // Count, version 2, data type, data index, flags, 6 trailing bytes; the 16-bit result code replaces the 4th.
        Assert.Equal("24 80 F8 5F 10 00 02 C1 00 00 00 00 02 00 00 00 00 00 00 00 00",
                     Ask(CDL, "80 24 F8 5E 0F 00 02 C1 00 00 00 00 02 00 00 00 00 00 00 00"));
        Assert.Equal("24 80 F8 5F 10 00 02 C2 00 00 00 00 02 00 00 00 00 00 01 00 00",
                     Ask(CDL, "80 24 F8 5E 0F 00 02 C2 00 00 00 00 02 00 00 00 00 00 00 00"));
        Assert.Equal("24 80 F8 5F 10 00 02 C1 00 00 00 00 09 00 00 00 00 00 02 00 00",
                     Ask(CDL, "80 24 F8 5E 0F 00 02 C1 00 00 00 00 09 00 00 00 00 00 00 00"));
        // The ATA ECM takes the ATA PIDs (0xFE17 in, 0xFE18 out); index 0xFFFFFFFF takes every file of the type.
        Assert.Equal("80 FE AC 90 FE 18 00 02 C1 00 FF FF FF FF 00 00 00 00 00 00 00 00",
                     Ask(ATA, "AC FE 80 80 FE 17 0F 00 02 C1 00 FF FF FF FF 00 00 00 00 00 00 00"));
        // Its request to send (0xFE43): 27 bytes in packets of 10 bytes, so 3.
        Assert.Equal("80 FE AC 90 FE 43 01 00 00 03 00 00 1B 0A", Next(ATA));
    }

    [Fact]
    public void TheDataTransportFileBuiltAtStartIsSentInPacketsOnClearToSend()
    {
        Ask(CDL, "80 24 F8 5E 0F 00 02 CF 80 00 00 00 01 00 00 00 00 00 00 00");
        // Request to send after a second: 2 packets, 39 bytes (0x27); a tool that missed it gets it again a second later.
        Assert.Equal("24 80 92 08 01 00 00 02 00 00 27 0A", Next(CDL));
        Assert.Equal("24 80 92 08 01 00 00 02 00 00 27 0A", Next(CDL));

        Send(CDL, "80 24 92 05 02 02 00 00 00");
        string Data = Next(CDL) + " " + Next(CDL);

        // Packets 0 and 1 (24 bytes, then the rest): the transfer header (block 0xB100, maker = first block ID, one
        // file), then the data transport file: block 0xCF80, version 2, record 1, length 26, 2 files, and one
        // dependency entry for block 0xC100 with the highest version of its two files (3).
        Assert.Equal("24 80 93 1B 00 00 00 B1 00 00 01 00 01 CF 80 00 00 00 00 01 CF 80 00 02 00 00 00 01 00 1A 00 " +
                     "24 80 93 12 00 00 01 00 02 CF 90 C1 00 00 03 00 00 00 00 00 00 00", Data);
    }

    [Fact]
    public void J1939ProtocolsAndServicesAreAnsweredWithTheCapabilityList()
    {
        Assert.Equal(FromJ1939 + "F0 0A 01 03 01 01 01 02 01 FF 03 01 FF 02 05 01 01 02 02 03 AB CD EF 03 0A 01 02 03 04 05 06 07 08 09 0A 04 02 BB BB 05 03 CC DD EE",
                     Ask(J1939, ToJ1939 + "F0 0A"));
    }

    // Source 0x10, destination 0x20, file 1: initiate (0x01), protocol 1, data type, data index, direction/priority.
    private static string Initiate(string TypeIndexDirection)
    {
        return Ask(J1939, ToJ1939 + "8C 10 20 01 01 01 " + TypeIndexDirection);
    }

    [Fact]
    public void AJ1939TransactionInitiateIsAnsweredWithItsStatus()
    {
        // The status word goes in before the echoed protocol; the answer is on PID 0x8D with the two numbers swapped.
        Assert.Equal(FromJ1939 + "8D 20 10 01 01 00 70 01 C1 00 00 00 00 07 40", Initiate("C1 00 00 00 00 07 40"));
        Assert.Equal(FromJ1939 + "8D 20 10 01 01 00 71 01 C2 00 00 00 00 01 40", Initiate("C2 00 00 00 00 01 40"));
        Assert.Equal(FromJ1939 + "8D 20 10 01 01 00 21 01 C1 00 00 00 00 01 80", Initiate("C1 00 00 00 00 01 80"));
        Assert.Equal(FromJ1939 + "8D 20 10 01 01 00 01 01 C1 00 00 00 00 01 40", Initiate("C1 00 00 00 00 01 40"));
    }

    // An accepted transaction: a second later the source opens the connection (0x8E 01, file size 27, segment 320).
    private static void StartTransfer()
    {
        Initiate("C1 00 00 00 00 01 40");
        Assert.Equal(FromJ1939 + "8E 20 10 01 01 00 00 1B 00 01 40", Next(J1939));
    }

    [Fact]
    public void AJ1939FileTransferSendsTheSegmentsTheRecipientAsksFor()
    {
        StartTransfer();

        Assert.Equal(FromJ1939 + "8E 20 10 01 02 00 00 00", Ask(J1939, ToJ1939 + "8F 10 20 01 01 00 20 00 01 40"));
        // Segment 0 on PID 0xF00B: the transfer header, then the trip record of the J1939 ECM.
        Assert.Equal(FromJ1939 + "F0 0B 20 10 01 00 00 00 B1 00 00 01 00 01 C1 00 00 00 00 00 01 C1 00 00 01 00 00 00 01 00 04 11 22 33 44",
                     Ask(J1939, ToJ1939 + "8F 10 20 01 02 00 00 00"));
        Assert.Equal(FromJ1939 + "8E 20 10 01 05 FF FF FF", Ask(J1939, ToJ1939 + "8F 10 20 01 05"));
        // Past the last segment: end of file, naming the last segment (0).
        Assert.Equal(FromJ1939 + "8E 20 10 01 03 00 00 00", Ask(J1939, ToJ1939 + "8F 10 20 01 02 00 00 01"));
    }

    [Fact]
    public void AfterEndOfFileTheChecksumAndSizeAreVerifiedAndTheTransactionCloses()
    {
        StartTransfer();

        Send(J1939, ToJ1939 + "8F 10 20 01 03");
        string Checksum = Next(J1939);
        Assert.StartsWith(FromJ1939 + "8E 20 10 01 21 ", Checksum);
        Checksum = Checksum.Substring((FromJ1939 + "8E 20 10 01 21 ").Length, 5);
        Assert.Equal(FromJ1939 + "8E 20 10 01 22 00 00 1B", Next(J1939));

        Send(J1939, ToJ1939 + "8F 10 20 01 21 00 0F");
        Assert.Equal(FromJ1939 + "8E 20 10 01 23 FF FF FF", Ask(J1939, ToJ1939 + "8F 10 20 01 22 00 0F"));
        Assert.Equal(FromJ1939 + "8E 20 10 01 30 FF FF FF", Ask(J1939, ToJ1939 + "8F 10 20 01 23 00 01"));
        // Plaintext verification: the checksum reported above matches (0x01); another one does not (0x04, 0x38).
        Assert.Equal(FromJ1939 + "8D 20 10 01 20 01 FF FF", Ask(J1939, ToJ1939 + "8C 10 20 01 20 01 " + Checksum));
        Assert.Equal(FromJ1939 + "8D 20 10 01 20 04 00 38", Ask(J1939, ToJ1939 + "8C 10 20 01 20 01 00 00"));
    }

    [Fact]
    public void AJ1939TerminateTransactionIsAcknowledgedAsItCame()
    {
        Assert.Equal(FromJ1939 + "8D 20 10 01 30 FF FF FF", Ask(J1939, ToJ1939 + "8C 10 20 01 30"));
        Assert.Equal(FromJ1939 + "8D 20 10 01 31 FF FF FF", Ask(J1939, ToJ1939 + "8C 10 20 01 31"));
    }

    [Fact]
    public void ADependentValueBlockWritesItsCountBeforeItsValues()
    {
        // GID 7: unsigned 16-bit values with scale index 1 and unit index 0 of the simulator database.
        Common.Static.Managers.Manager<IPluginDatabaseInterfaceV1, BDTManager.CBDTPluginManager>.ManagedObject = SimulatorProgram.ECMs(Trainer)[0].DataManager;
        BDTManager.CDependentVarBlock Block = new BDTManager.CDependentVarBlock(7, new List<byte> { 2, 0, 0, 0x10, 3, 2, 1, 0 }, 2);
        Block.SetDecodedData(new List<double> { 5, 6 });

        // Block 0x4220, the GID (ID, then its encoding), the count 2, then the two values.
        Assert.Equal("42 20 00 00 00 07 02 00 00 10 03 02 01 00 00 02 00 05 00 06", Hex(Block.GetRawData().ToArray()));
    }

    // The CDL ECM (instance 0) and the domain its BDT plug-in (the Plugins row) was loaded into.
    private static readonly Guid BDTPlugin = new Guid("AE9F1FFA-FFEC-4971-93DA-C8A7DE2D3C06");

    private static string InPlugin(AppDomain Domain, CrossAppDomainDelegate Job, string Result, params object[] NamesAndValues)
    {
        for (int i = 0; i < NamesAndValues.Length; i += 2)
        {
            Domain.SetData((string)NamesAndValues[i], NamesAndValues[i + 1]);
        }
        Domain.DoCallBack(Job);
        return (string)Domain.GetData(Result);
    }

    // The files of the ECM's data store (CComTrainer opens the simulator database with saving to the user database off,
    // so SetBDTFile changes the store the host reads them from).
    private static string StoredFiles(CTormeNex ECM)
    {
        return string.Join(" | ", ECM.DataManager.GetBDTFiles().Select(F => F.BlockID.ToString("X") + "/" + F.Index + " " + Hex(F.File.ToArray())));
    }

    [Fact]
    public void TheBDTFileWindowAddsEditsAndDeletesFilesInTheECMsDataStore()
    {
        CTormeNex ECM = SimulatorProgram.ECMs(Trainer)[0];
        IPluginV1 Plugin = ECM.PluginManager[BDTPlugin];
        AppDomain Domain = SimulatorProgram.PluginDomain(ECM, BDTPlugin);

        Assert.True(Plugin.IsDialog());
        Plugin.ShowDialog(null);
        Assert.Equal("BlockID: C100      Index: 01 C100000100000001000411223344 | BlockID: C100      Index: 02 C10000030000000200025566 | " +
                     "BlockID: CF80      Index: 01 CF80000200000001001A000002CF90C100000300000000000000",
                     InPlugin(Domain, BDTWindow.ShownRows, "Rows"));

        // Add record 3 (version 2): refused under a block ID with no definition, taken under its own.
        Assert.Equal("BlockID: C100      Index: 01 C100000100000001000411223344 | BlockID: C100      Index: 02 C10000030000000200025566 | " +
                     "BlockID: C100      Index: 03 C1000002000000030001AA | BlockID: CF80      Index: 01 CF80000200000001001A000003CF90C100000300000000000000",
                     InPlugin(Domain, BDTWindow.Add, "Rows", "File", "C1000002000000030001AA"));
        Assert.Equal("Block ID not found... False", Domain.GetData("Unknown"));
        Assert.Equal("03 True", Domain.GetData("Known"));

        // Edit record 2 to version 4, then delete record 1: the data transport file follows each change.
        Assert.Equal("BlockID: C100      Index: 01 C100000100000001000411223344 | BlockID: C100      Index: 02 C10000040000000200025566 | " +
                     "BlockID: C100      Index: 03 C1000002000000030001AA | BlockID: CF80      Index: 01 CF80000200000001001A000003CF90C100000400000000000000",
                     InPlugin(Domain, BDTWindow.Edit, "Rows", "Row", 1, "File", "C10000040000000200025566"));
        Assert.Equal("BlockID: C100      Index: 02 C10000040000000200025566 | BlockID: C100      Index: 03 C1000002000000030001AA | " +
                     "BlockID: CF80      Index: 01 CF80000200000001001A000002CF90C100000400000000000000",
                     InPlugin(Domain, BDTWindow.Delete, "Rows", "Row", 0));
        Assert.Equal("Deletion Warning", Domain.GetData("Warning"));
        Assert.Equal("C100/2 C1 00 00 04 00 00 00 02 00 02 55 66 | C100/3 C1 00 00 02 00 00 00 03 00 01 AA", StoredFiles(ECM));

        Plugin.HideDialog();
        Assert.Equal("False", InPlugin(Domain, BDTWindow.Visible, "Visible"));
    }

    [Fact]
    public void TheExampleHostRunsTheWindowsMessageLoopUntilTheUserClosesIt()
    {
        CTormeNex ECM = SimulatorProgram.ECMs(Trainer)[0];
        Thread UI = new Thread(() => PluginWindow.Open(ECM, BDTPlugin)) { IsBackground = true };

        UI.SetApartmentState(ApartmentState.STA);
        UI.Start();
        Assert.False(UI.Join(1000));
        SimulatorProgram.PluginDomain(ECM, BDTPlugin).DoCallBack(BDTWindow.Close);
        Assert.True(UI.Join(TimeOut));
    }
}
