using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using COMMUNICATIONADAPTERSERVERLib;
using ECM;
using ECMPlugin.VersionedData;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;
using Xunit;
using static Frames;

// 024's jobs as the simulator runs them: CComTrainer starts the trainer application of the shipped simulator database,
// whose Plugins table loads ReadWriteManager.dll for each ECM (CDL 1001 at instance 0, ATA 1002 at 1, J1939 1003 at 2),
// and request frames go through the loopback adapter stand-in. Frames: CDL tool 0x80 to ECM 0x24; ATA MID 172 to MID 128;
// J1939 PGN (3 bytes), priority, tool 0xF9, ECM address 2, data. One simulator database per process: one test class.
public class ReadWriteManagerTests : IDisposable
{
    private const T_DATALINK CDL = T_DATALINK.T_DATALINK_CDL, ATA = T_DATALINK.T_DATALINK_TA, J1939 = T_DATALINK.T_DATALINK_J1939;
    private static readonly Guid ReadWrite = new Guid("2B6E8F96-B111-4E57-89BF-934EF26BF6E7");
    // Added to the shipped database: an overridable PID kept least significant byte first (0xF543), linked through
    // the custom string of its item to item 103 (0xF544).
    private static readonly string ProgramDirectory = SimulatorProgram.Create(
        "INSERT INTO PIDAttributes VALUES (3, 0, 0xF543, 2, 'N', 'N', 0, 0, 0, 1, 1, 'N', 'N', 0, 4000, 0, 4000, 0, 4000, 'N', 'Y', 0, 'Y');\n" +
        "INSERT INTO PIDAttributes VALUES (3, 0, 0xF544, 2, 'N', 'N', 0, 0, 0, 1, 1, 'N', 'N', 0, 4000, 0, 4000, 0, 4000, 'N', 'N', 0, 'Y');\n" +
        "INSERT INTO PIDValues VALUES (3, 1001, 0xF543, 'B80B');\nINSERT INTO PIDValues VALUES (3, 1001, 0xF544, '6400');\n" +
        "INSERT INTO Items VALUES (3, 1, 103, 1);\nINSERT INTO Items VALUES (3, 1, 104, 1);\n" +
        "INSERT INTO ItemAttributes VALUES (3, 0, 103, 1, 0xF544, '', 2);\nINSERT INTO ItemAttributes VALUES (3, 0, 104, 1, 0xF543, '103', 2);");
    private readonly CComTrainer Trainer = SimulatorProgram.Start(ProgramDirectory);
    private WindowDriver Driver;
    private Thread UI;

    public void Dispose()
    {
        if (UI != null && UI.IsAlive)
        {
            Driver.ExitMessageLoop();
            UI.Join(TimeOut);
        }
        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
    }

    private List<CTormeNex> ECMs
    {
        get { return SimulatorProgram.ECMs(Trainer); }
    }

    /// <summary>The settings of an ECM instance, as the host keeps them.</summary>
    private CSettingsV1 Settings(int Instance)
    {
        return new CSettingsV1((CSettingsDataManagerV1)typeof(CComTrainer).GetField("m_SettingsManager", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Trainer), Instance);
    }

    private static string Hex(string Text)
    {
        return BitConverter.ToString(Encoding.ASCII.GetBytes(Text)).Replace('-', ' ');
    }

    /// <summary>Opens the CDL ECM's Data window as the example host does, on a UI thread that then runs its message loop.</summary>
    private void OpenWindow()
    {
        AppDomain Domain = SimulatorProgram.PluginDomain(ECMs[0], ReadWrite);

        Assert.True(ECMs[0].PluginManager[ReadWrite].IsDialog());
        Driver = (WindowDriver)Domain.CreateInstanceAndUnwrap(typeof(WindowDriver).Assembly.FullName, typeof(WindowDriver).FullName);
        UI = new Thread(() => PluginWindow.Open(ECMs[0], ReadWrite));
        UI.SetApartmentState(ApartmentState.STA);
        UI.Start();
        Driver.Rows();
    }

    [Fact]
    public void EachECMStartsTheStatesOfItsDataLink()
    {
        Assert.Equal("24 80 80 07 00 00 00 00 00 03 E9", Ask(CDL, "80 24 20 80"));
        Assert.Equal("80 FE AC 90 0F 00 00 00 00 03 EA", Ask(ATA, "AC FE 80 70 0F"));
        Assert.Equal("00 EF 00 07 02 F9 F0 16 00 00 00 00 00 03 EB", Ask(J1939, "00 EF 00 06 F9 02 80 F0 16"));
    }

    [Fact]
    public void TheDataWindowListsThePIDsAndWritesEditsAndSecurity()
    {
        OpenWindow();
        Assert.Equal("24 80 F8 11 0A " + Hex("CDL0001001"), Ask(CDL, "80 24 60 F8 11"));
        Assert.Equal(new[] { "0xF811|ECM Serial Number|43444C30303031303031" }, Driver.Rows());

        Driver.EditByteValue(0, "4142");
        Assert.Equal("24 80 F8 11 02 41 42", Ask(CDL, "80 24 60 F8 11"));
        Driver.Select("cmbSecLevel", "Level3");
        Assert.Equal("24 80 F0 12 03", Ask(CDL, "80 24 60 F0 12"));
        Driver.Select("cmbSecMode", "Level2_Only");
        Assert.Equal(SECURITYMODE.Level2_Only, Settings(0).SecurityMode);
    }

    [Fact]
    public void TheExampleHostKeepsTheWindowOpenUntilTheUserClosesIt()
    {
        OpenWindow();
        Assert.False(UI.Join(500));

        Driver.Close();
        Assert.True(UI.Join(TimeOut));
    }

    [Fact]
    public void TheGridMenuEditsQualifiedDataAndAddsAPIDRow()
    {
        OpenWindow();
        Ask(CDL, "80 24 60 F5 41");

        Driver.ContextMenu(0, "qualifiedDataToolStripMenuItem");
        Driver.QualifiedData(0, "0FFF");
        Assert.Equal("24 80 F8 42 08 00 03 00 00 F5 41 0F FF", Ask(CDL, "80 24 BF 00 F8 42 00 03 00 00 F5 41"));
        Driver.ContextMenu(0, "addPIDToolStripMenuItem");
        Driver.EnterPID("0xF80E");
        Assert.Equal("0xF80E|Software File ID|", Driver.Rows()[1]);
    }

    [Fact]
    public void ATAReadsAndWritesPIDsLocksAndTattletales()
    {
        Assert.Equal("80 FE AC 90 42 00", Ask(ATA, "AC FE 80 70 42"));
        Assert.Equal("80 FE AC 90 50 31 32", Ask(ATA, "AC FE 80 80 50 31 32"));
        Assert.Equal("80 FE AC 90 50 31 32", Ask(ATA, "AC FE 80 70 50"));
        // 0xFB2C keeps a tattletale: it follows the value and counts in the total 0xFB41.
        Assert.Equal("80 FE AC 90 2C 07 01", Ask(ATA, "AC FE 80 80 2C 07"));
        Assert.Equal("80 FE AC 90 41 00 01", Ask(ATA, "AC FE 80 70 41"));

        Ask(ATA, "AC FE 80 80 FC 06 00 BE");
        Ask(ATA, "AC FE 80 80 FC 06 FA A2");
        Ask(ATA, "AC FE 80 80 FC 07 00 BE");
        Assert.Equal("80 FE AC 90 FC 05 FA A2", Ask(ATA, "AC FE 80 70 FC 05"));
        Assert.StartsWith("80 FE AC F0 ", Ask(ATA, "AC FE 80 F0 05"));
    }

    [Fact]
    public void ATASupportedPacketsGoOutOnClearToSendUntilTheEndAcknowledgement()
    {
        // Request to send: 90 packets. A packet asked for the first time is sent only if its row says so (the second is not).
        Assert.Equal("80 C5 05 AC 01 5A 39 05", Ask(ATA, "AC FE 80 70 FC 74"));
        Send(ATA, "AC C5 05 80 02 03 01");
        Assert.Equal("AC C6 11 AC 01 FE 90 FC 74 2C FD 75 08 02 00 1E 00 12 00 02", Next(ATA));
        Assert.Equal("AC C6 11 AC 03 02 00 1E 00 03 00 FD 76 08 37 00 37 00 90 00", Next(ATA));
        Assert.Equal("AC C6 11 AC 02 00 FD 33 06 02 00 20 00 02 00 FD 4B 08 1E 00", Ask(ATA, "AC C5 05 80 02 01 02"));

        Send(ATA, "AC C5 05 80 03 5A 00");
        Send(ATA, "AC C5 05 80 02 01 01");
        Assert.Null(Next(ATA, 500));
    }

    [Fact]
    public void PasswordsSetTheSecurityLevelOnEachDataLinkAsTheModeAllows()
    {
        string Password1 = Hex("CUSTPW01"), Password2 = Hex("CUSTPW02");

        // The default mode (LOCAL) takes no level from passwords.
        Ask(ATA, "AC FE 80 80 43 " + Password1);
        Ask(ATA, "AC FE 80 80 44 " + Password2);
        Assert.Equal("80 FE AC 90 42 00", Ask(ATA, "AC FE 80 70 42"));

        for (int Instance = 0; Instance < 3; Instance++)
        {
            Settings(Instance).SecurityMode = SECURITYMODE.Level2_and_3;
        }
        Ask(ATA, "AC FE 80 80 43 " + Password1);
        Ask(ATA, "AC FE 80 80 44 " + Password2);
        Assert.Equal("80 FE AC 90 42 02", Ask(ATA, "AC FE 80 70 42"));
        Ask(CDL, "80 24 B2 00 87 08 " + Password1);
        Ask(CDL, "80 24 B2 00 88 08 " + Password2);
        Assert.Equal("24 80 F0 12 02", Ask(CDL, "80 24 60 F0 12"));
        // J1939: DM14 writes to the password addresses, each followed by its DM16 data.
        Assert.Equal("00 D8 00 06 02 F9 01 11 FF FF FF FF FF FF", Ask(J1939, "00 D9 00 06 F9 02 08 04 A6 FF FF 80 FF FF"));
        Assert.Equal("00 D8 00 06 02 F9 00 19 FF FF FF FF 00 00", Ask(J1939, "00 D7 00 06 F9 02 08 " + Password1));
        Ask(J1939, "00 D9 00 06 F9 02 08 04 A5 FF FF 80 FF FF");
        Ask(J1939, "00 D7 00 06 F9 02 08 " + Password2);
        Assert.Equal(SECURITYLEVEL.Level2, Settings(2).SecurityLevel);
    }

    [Fact]
    public void CDLReadsAndWritesPIDsLocksTattletalesAndQualifiedData()
    {
        Assert.Equal("24 80 F0 12 00", Ask(CDL, "80 24 60 F0 12"));
        // A PID without value or attributes gets a default of its range's length.
        Assert.Equal("24 80 F8 01 0A " + Hex("ABCDEFGHIJ"), Ask(CDL, "80 24 60 F8 01"));

        Ask(CDL, "80 24 B2 00 FC 7D 03 00 F5 41");
        Ask(CDL, "80 24 B2 00 FC 7D 02 F5 40");
        Ask(CDL, "80 24 B2 00 FC 7E 02 F5 41");
        Assert.Equal("24 80 F8 59 04 01 01 F5 40", Ask(CDL, "80 24 60 F8 59"));
        // 0x12 keeps a tattletale: the answer adds it (0xBE) and the total 0x59 counts it.
        Assert.Equal("24 80 12 07 BE 02 12 01", Ask(CDL, "80 24 B2 00 12 07"));
        Assert.Equal("24 80 59 00 01", Ask(CDL, "80 24 20 59"));
        Assert.Equal("24 80 F8 42 08 00 03 00 00 F5 41 0F A0", Ask(CDL, "80 24 BF 00 F8 42 00 03 00 00 F5 41"));
    }

    [Fact]
    public void ACDLOverrideSessionOverridesPIDsAndReleasesThemWhenItEnds()
    {
        IPIDBaseV1 Desired, Linked;

        Assert.Equal("24 80 F0 11 AA", Ask(CDL, "80 24 B2 00 F0 11 AA"));
        Assert.Equal("24 80 F5 40 87 D0", Ask(CDL, "80 24 B2 00 F5 40 87 D0"));
        Assert.Equal("24 80 F5 40 87 D0", Ask(CDL, "80 24 60 F5 40"));
        // The item of 0xF540 names item 100, whose PID 0xF541 takes the value without the override bit (2000),
        // read as the shipped simulation of 0xF541 has it: 10 more on each read.
        Assert.Equal("24 80 F5 41 07 DA", Ask(CDL, "80 24 60 F5 41"));
        ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xF540, out Desired);
        ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xF541, out Linked);
        Assert.True(Desired.Overridden && Linked.Overridden);

        Assert.Equal("24 80 F0 11 00", Ask(CDL, "80 24 B2 00 F0 11 00"));
        ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xF540, out Desired);
        ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xF541, out Linked);
        Assert.False(Desired.Overridden || Linked.Overridden);
        // Released, 0xF540 has its value from before the session again.
        Assert.Equal("24 80 F5 40 0B B8", Ask(CDL, "80 24 60 F5 40"));
    }

    [Fact]
    public void AnOverrideOfAPIDKeptLeastSignificantByteFirstFindsItsFlagInTheLastByte()
    {
        IPIDBaseV1 Linked;

        Ask(CDL, "80 24 B2 00 F0 11 AA");
        // 50 87 is 0x8750: 0x0750 with the override bit.
        Assert.Equal("24 80 F5 43 50 87", Ask(CDL, "80 24 B2 00 F5 43 50 87"));
        ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xF544, out Linked);
        Assert.True(Linked.Overridden);
        Assert.Equal("50 07", SimulatorProgram.Value(Trainer, 0, 0xF544));
    }

    [Fact]
    public void J1939ReadsAndWritesParameterGroupsAndPIDs()
    {
        Assert.Equal("00 EE 00 06 02 F9 EB 03 00 00 00 00 00 00", Ask(J1939, "00 EA 00 06 F9 02 00 EE 00"));
        Assert.Equal("EE FE 00 06 02 F9 5A 46 23 26 00 00 00 00", Ask(J1939, "00 EA 00 06 F9 02 EE FE 00"));
        Assert.Equal("EB FE 00 06 02 F9 " + Hex("MAKE*MODEL*SERIAL*"), Ask(J1939, "00 EA 00 06 F9 02 EB FE 00"));

        // A write of PID 0xF0A0 is split into SPN 110 and 175 and answered with what was stored.
        Assert.Equal("00 EF 00 06 02 F9 83 F0 A0 11 22 33 FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 F0 A0 11 22 33"));
        Assert.Equal("EE FE 00 06 02 F9 11 46 22 33 00 00 00 00", Ask(J1939, "00 EA 00 06 F9 02 EE FE 00"));
        Assert.Equal("00 EF 00 06 02 F9 F0 04 F0 A9 00 08 FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 F0 A9 11"));

        // Flash information: identifier, length, data for each mapped PID; 0xFFFFFFF6 has no value and gets its default.
        Assert.Equal("00 EF 00 06 02 F9 F0 03 40 01 00 81 01 00 44 01 00 45 01 00 80 0C " + Hex("J19390001003") + " 82 0A " +
                     Hex("3456789-01") + " 84 0D 02 " + Hex("123456789-00"), Ask(J1939, "00 EF 00 06 F9 02 80 F0 03"));
        Assert.Equal("00 EF 00 06 02 F9 97 05 96 FF FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 96 05 03 00 00 00 6E 03"));
        // A write of the flash information that also carries a read-only entry (serial number, 3 bytes) stores the
        // writable ECM location (0x40) that follows it; the answer is the stored flash information.
        Assert.StartsWith("00 EF 00 06 02 F9 83 F0 03 40 01 07 81 ", Ask(J1939, "00 EF 00 06 F9 02 81 F0 03 80 03 41 42 43 40 01 07"));
    }

    [Fact]
    public void J1939MemoryAccessReadsAndWritesThroughDM14AndDM16()
    {
        const string Proceed = "00 D8 00 06 02 F9 01 11 FF FF FF FF FF FF", Completed = "00 D8 00 06 02 F9 00 19 FF FF FF FF 00 00";

        // CDL area (0x80) address 0xFFFFA3: the security level.
        Assert.Equal(Proceed, Ask(J1939, "00 D9 00 06 F9 02 01 02 A3 FF FF 80 FF FF"));
        Assert.Equal("00 D7 00 06 02 F9 01 00 FF FF FF FF FF FF", Next(J1939));
        Assert.Equal(Completed, Next(J1939));
        // J1939 area (0): SPN 110.
        Assert.Equal(Proceed, Ask(J1939, "00 D9 00 06 F9 02 01 02 6E 00 00 00 FF FF"));
        Assert.Equal("00 D7 00 06 02 F9 01 5A FF FF FF FF FF FF", Next(J1939));
        Assert.Equal(Completed, Next(J1939));

        Assert.Equal(Proceed, Ask(J1939, "00 D9 00 06 F9 02 01 04 11 00 00 80 FF FF"));
        Assert.Equal(Completed, Ask(J1939, "00 D7 00 06 F9 02 01 44 FF FF FF FF FF FF"));
        Assert.Equal(Proceed, Ask(J1939, "00 D9 00 06 F9 02 01 02 11 00 00 80 FF FF"));
        Assert.Equal("00 D7 00 06 02 F9 01 44 FF FF FF FF FF FF", Next(J1939));
        Assert.Equal(Completed, Next(J1939));
    }

    [Fact]
    public void TheClockTicksFollowsWrittenTimeAndIsLoadedAgainOnRestart()
    {
        IPIDBaseV1 Stored = null;
        DateTime Now = DateTime.UtcNow, Written = new DateTime(2001, 11, 24, 20, 16, 0, DateTimeKind.Utc);

        // The CDL clock is seconds since 1970, least significant byte first.
        string Answer = Ask(CDL, "80 24 60 F8 50");
        Assert.InRange(new DateTime(1970, 1, 1).AddSeconds(Convert.ToUInt32(string.Concat(Answer.Split(' ').Skip(5).Reverse()), 16)), Now.AddSeconds(-5), Now.AddSeconds(5));
        Assert.Equal("24 80 F8 50 04 00 00 00 3C", Ask(CDL, "80 24 B2 00 F8 50 04 00 00 00 3C"));
        Assert.Equal("24 80 F8 50 04 00 00 00 3C", Ask(CDL, "80 24 60 F8 50"));

        // Each second the clock is stored under TRAINER_INTERNAL_DATETIME; a restart of the ECM (DataLinkChanged) loads it.
        for (int i = 0; i < 100; i++)
        {
            ECMs[0].DataManager.GetPIDValue(DATALINK.CDL, 0xFFFFF031, out Stored);
            if (Stored.DataLength == 8 && DateTime.FromFileTimeUtc((long)Stored.PIDData.GetQWORD(0)) > Written)
                break;
            Thread.Sleep(50);
        }
        Assert.InRange(DateTime.FromFileTimeUtc((long)Stored.PIDData.GetQWORD(0)), Written, Written.AddSeconds(5));
        ECMs[0].StopECM();
        ECMs[0].StartECM(1001, DATALINK.CDL, Common.Enums.COMPORT.COM1, false);
        Assert.Matches("^24 80 F8 50 04 0[0-5] 00 00 3C$", Ask(CDL, "80 24 60 F8 50"));
    }
}
