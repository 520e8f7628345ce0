/*
 * Each test works on a fresh open of the simulator database, made from the SQL script copied into
 * a temporary program folder. WithDatabase opens a CEDbSimulatorDatabase on that folder, with a
 * User subfolder for the user database, runs the test body and disposes the database even when the
 * body throws. Most tests then create a CPluginDatabaseV1 for one datalink and read PIDs, features
 * or test commands through it. The message tests parse a raw request frame, fill its PID data from
 * the stored value and compare the bytes of the built response. The settings, CSV, byte-data,
 * factory and datalink-number tests need no database.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;
using System.Threading;
using ECMPlugin.VersionedData;
using ECMPlugin.VersionedData.Messages;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Xunit;

// 034's jobs on the shipped simulator database (ECMSimulatorDB.sql). Only one CEDbSimulatorDatabase may be
// open per process, so each test opens and disposes its own, one test at a time (one class).
public class SimulatorDatabaseTests
{
    /// <summary>
    /// Application 1 and the three ECM tags are passed to every CreatePluginDatabase call; the
    /// first test checks that the trainer application's ECMs carry exactly these tags, in CDL, ATA,
    /// J1939 order.
    /// </summary>
    private const int Application = 1;
    private const ulong CDLECM = 1001, ATAECM = 1002, J1939ECM = 1003;

    /// <summary>
    /// As a static readonly field it is built once, when the class is first used, and every test
    /// opens the same folder, so files left by Open stay there for later tests.
    /// </summary>
    private static readonly string ProgramDirectory = CreateProgramDirectory();

    private static string CreateProgramDirectory()
    {
        // The "N" format gives 32 hex digits without hyphens, so each run gets a new, valid folder
        // name.
        string Directory = Path.Combine(Path.GetTempPath(), "ECMSimulatorTests-" + Guid.NewGuid().ToString("N"));
        string Data = Path.Combine(Directory, "Trainer", "Data");

        System.IO.Directory.CreateDirectory(Data);
        // The script comes from Trainer\Data under the test output folder; if it is not there,
        // File.Copy throws inside the static initializer and every test of the class fails.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Trainer", "Data", "ECMSimulatorDB.sql"),
                  Path.Combine(Data, "ECMSimulatorDB.sql"));
        return Directory;
    }

    /// <summary>
    /// Dispose sits in finally, so a failed Open or a failed assertion still closes the database
    /// before the next test opens its own.
    /// </summary>
    private static void WithDatabase(Action<CEDbSimulatorDatabase> Job)
    {
        CEDbSimulatorDatabase Database = new CEDbSimulatorDatabase(LANGUAGE.English, false);

        try
        {
            Database.Open(ProgramDirectory, Path.Combine(ProgramDirectory, "User"));
            Job(Database);
        }
        finally
        {
            Database.Dispose();
        }
    }

    /// <summary>
    /// Reads every data byte of the PID as ASCII, so the serial-number PIDs compare as plain
    /// strings; a byte above 0x7F would come out as '?'.
    /// </summary>
    private static string Ascii(IPIDBaseV1 PID)
    {
        return Encoding.ASCII.GetString(PID.GetAllData().ToArray());
    }

    [Fact]
    public void OpenBuildsTheDatabasesAndListsTheTrainerApplicationAndPlugins()
    {
        WithDatabase(Database =>
        {
            // After Open, both compiled databases exist: the main one beside the script and the
            // user one under the user directory, which has its own Trainer\Data path.
            Assert.True(File.Exists(Path.Combine(ProgramDirectory, "Trainer", "Data", "ECMSimulatorDB.ocd")));
            Assert.True(File.Exists(Path.Combine(ProgramDirectory, "User", "Trainer", "Data", "ECMSimulatorUserDB.ocd")));

            IApplicationV1 Trainer = Database.GetApplications(1).Single();
            Assert.Equal("Engine Trainer", Trainer.Name);

            List<IApplicationECMV1> ECMs = Database.GetApplicationECMs(Trainer.ApplicationID);
            // SequenceEqual also checks order, so GetApplicationECMs must return the ECMs as CDL,
            // ATA, J1939.
            Assert.True(ECMs.Select(E => E.Datalink).SequenceEqual(new[] { DATALINK.CDL, DATALINK.ATA, DATALINK.J1939 }));
            Assert.Equal(new[] { CDLECM, ATAECM, J1939ECM }, ECMs.Select(E => E.ECMTag));

            List<IPluginDataV1> Plugins = Database.GetAllAvailablePlugins();
            // Five plug-in rows are expected in all; only the read/write manager is then checked
            // by name, path and loaded flag.
            Assert.Equal(5, Plugins.Count);
            IPluginDataV1 ReadWrite = Plugins.Single(P => P.PluginName == "ReadWriteManager.ReadWritePluginManager");
            Assert.Equal("ReadWriteManager.dll", ReadWrite.PluginPath);
            Assert.True(ReadWrite.IsLoaded);
        });
    }

    [Fact]
    public void OpenWithoutDatabaseOrScriptFails()
    {
        // The path is never created, so it holds neither a compiled database nor a script, and
        // Open must refuse it.
        string Empty = Path.Combine(Path.GetTempPath(), "ECMSimulatorTests-" + Guid.NewGuid().ToString("N"));
        CEDbSimulatorDatabase Database = new CEDbSimulatorDatabase(LANGUAGE.English, false);

        try
        {
            Assert.Throws<DatabaseException>(() => Database.Open(Empty, Empty));
        }
        finally
        {
            // Dispose is still called on an instance whose Open failed, and must not throw.
            Database.Dispose();
        }
    }

    [Fact]
    public void LooksUpPIDsOfTheSimulatedECMOnEachDatalink()
    {
        WithDatabase(Database =>
        {
            // The same instance, application, ECM tag and trailing number are used for each
            // datalink in every test that follows: CDL 1001 with 1, ATA 1002 with 2, J1939 1003
            // with 3.
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            CPluginDatabaseV1 ATA = Database.CreatePluginDatabase(1, DATALINK.ATA, Application, ATAECM, 2);
            CPluginDatabaseV1 J1939 = Database.CreatePluginDatabase(2, DATALINK.J1939, Application, J1939ECM, 3);
            IPIDBaseV1 Value;
            IPIDAttributeV1 Attributes;
            IPIDDescriptionV1 Description;

            Assert.True(CDL.GetPIDAttributes(DATALINK.CDL, 0xF811, out Attributes));
            // A maximum length of 10 matches the ten ASCII characters of the serial value read
            // just below.
            Assert.Equal(10, Attributes.MaxDataLength);
            Assert.True(CDL.GetPIDDescription(DATALINK.CDL, 0xF811, out Description));
            Assert.Equal("ECM Serial Number", Description.Description);
            CDL.GetPIDValue(DATALINK.CDL, 0xF811, out Value);
            Assert.Equal("CDL0001001", Ascii(Value));

            // On ATA the serial value is stored under PID 0xFB50 rather than under the CDL PID
            // 0xF811.
            ATA.GetPIDValue(DATALINK.ATA, 0xFB50, out Value);
            Assert.Equal("ATA0001002", Ascii(Value));

            // J1939 PIDs are 32-bit tags; this one holds twelve characters, which is more than the
            // CDL and ATA serial values.
            Assert.True(J1939.GetPIDAttributes(DATALINK.J1939, 0xFFFFFFF2, out Attributes));
            J1939.GetPIDValue(DATALINK.J1939, 0xFFFFFFF2, out Value);
            Assert.Equal("J19390001003", Ascii(Value));
        });
    }

    [Fact]
    public void LooksUpFeaturesOfTheSimulatedECM()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            List<IFeatureGroupItemsV1> Items;

            List<IFeatureAttrsV1> Features = CDL.GetFeatureAttrs(DATALINK.CDL);
            // OrderBy makes the check independent of the row order in which the features come
            // back.
            Assert.Equal(new[] { "CAL:Injection Actuation Pressure", "TST:Cylinder Cutout" }, Features.Select(F => F.FeatureTag).OrderBy(T => T));
            Assert.Equal(2, Features.Single(F => F.FeatureTag.StartsWith("TST:")).CalDiagID);

            Assert.True(CDL.GetFeatureGroupItems(DATALINK.CDL, "CAL:Injection Actuation Pressure", out Items));
            // Both group items carry tag 100, so duplicate item tags are kept rather than merged.
            Assert.Equal(new uint[] { 100, 100 }, Items.Select(I => I.ItemTag));
        });
    }

    [Fact]
    public void RunsTheTestCommandStepsOfTheSimulatedECM()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            ITestCommandV1 Calibration, CylinderCutout;
            IByteDataV1 Data;

            Assert.True(CDL.GetTestCommand(DATALINK.CDL, "CAL:Injection Actuation Pressure", out Calibration));
            // The first argument selects the step; step 2 of the start state answers 01 02 and, as
            // noted below, moves the command to state 300.
            Assert.True(Calibration.PerformCommandSync(2, 0, out Data));
            Assert.Equal(new byte[] { 0x01, 0x02 }, Data.ToArray());
            // Step 2 went to state 300, whose step 1 has its own command.
            Assert.True(Calibration.PerformCommandSync(1, 0, out Data));
            Assert.Equal(new byte[] { 0x01, 0x03 }, Data.ToArray());
            // The same command object stays in state 300, which has no working step 2, so the call
            // returns false.
            Assert.False(Calibration.PerformCommandSync(2, 0, out Data));

            // Rows for any datalink and application apply to this ECM too.
            Assert.True(CDL.GetTestCommand(DATALINK.CDL, "TST:Cylinder Cutout", out CylinderCutout));
        });
    }

    [Fact]
    public void KeepsSettingsPerInstanceAndReportsChanges()
    {
        // Both settings objects share one manager and differ only by their index, 0 or 1.
        CSettingsDataManagerV1 Manager = new CSettingsDataManagerV1();
        CSettingsV1 ECM = new CSettingsV1(Manager, 0);
        CSettingsV1 OtherECM = new CSettingsV1(Manager, 1);
        List<DATALINK> Changes = new List<DATALINK>();

        Assert.Equal(SECURITYLEVEL.UNPRIVILAGED, ECM.SecurityLevel);
        Assert.Equal(SECURITYMODE.LOCAL, ECM.SecurityMode);

        ECM.DataLinkChanged += (Sender, E) => Changes.Add(E.Setting);
        ECM.DataLink = DATALINK.J1939;
        ECM.DeviceID = J1939ECM;

        // Single proves that setting DeviceID raised no DataLinkChanged event and that the one
        // event carried the new datalink.
        Assert.Equal(DATALINK.J1939, Changes.Single());
        // A new CSettingsV1 on index 0 sees the device ID, so the values live in the manager under
        // the index and not in the settings object.
        Assert.Equal(J1939ECM, new CSettingsV1(Manager, 0).DeviceID);
        // Index 1 keeps its default of 0 after index 0 changes.
        Assert.Equal(0UL, OtherECM.DeviceID);
    }

    [Fact]
    public void AnswersACDLReadWithTheStoredValue()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            byte[] Request = { 0x80, 0x24, 0x60, 0xF8, 0x11 };   // tool 0x80 reads PID 0xF811 from ECM 0x24
            CCDLMessageV1 Message = new CCDLMessageV1(Request, Request.Length);
            IPIDBaseV1 Value;

            // The parser takes the PID from the two bytes after the 0x60 byte, so F8 11 becomes
            // 0xF811.
            Assert.True(Message.IsReadRequest);
            Assert.Equal(0xF811UL, Message.PID);
            CDL.GetPIDValue(DATALINK.CDL, Message.PID, out Value);
            Message.PIDData.UpdateData(Value.GetAllData(), false);

            // The serial number PID carries a count byte before its data.
            byte[] Expected = new byte[] { 0x24, 0x80, 0xF8, 0x11, 10 }.Concat(Encoding.ASCII.GetBytes("CDL0001001")).ToArray();
            // The response swaps the two addresses (ECM 0x24 first), drops the 0x60 byte, keeps
            // the PID, then adds the count 10 and the ten characters.
            Assert.Equal(Expected, Message.CreateResponseMessage().ToArray());
        });
    }

    [Fact]
    public void AnswersAnATAReadWithTheStoredValue()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 ATA = Database.CreatePluginDatabase(0, DATALINK.ATA, Application, ATAECM, 2);
            byte[] Request = { 0xAC, 0xFE, 0x80, 0x70, 0x50 };   // MID 172 reads proprietary PID 0x50 from MID 128
            CATAMessageV1 Message = new CATAMessageV1(Request, Request.Length);
            IPIDBaseV1 Value;

            Assert.Equal(DATALINK.ATA, Message.DataLink);
            Assert.True(Message.IsReadRequest);
            // The proprietary PID byte 0x50 that follows 0x70 is read as 0xFB50, the PID the ATA
            // serial is stored under.
            Assert.Equal(0xFB50UL, Message.PID);
            ATA.GetPIDValue(DATALINK.ATA, Message.PID, out Value);
            Message.PIDData.UpdateData(Value.GetAllData(), false);

            byte[] Expected = new byte[] { 0x80, 0xFE, 0xAC, 0x90, 0x50 }.Concat(Encoding.ASCII.GetBytes("ATA0001002")).ToArray();
            // The response swaps the MIDs, keeps 0xFE, turns 0x70 into 0x90 and follows the PID
            // byte directly with the ten characters, with no count byte.
            Assert.Equal(Expected, Message.CreateResponseMessage().ToArray());
        });
    }

    [Fact]
    public void AnswersAJ1939ProprietaryReadWithTheStoredValue()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 J1939 = Database.CreatePluginDatabase(0, DATALINK.J1939, Application, J1939ECM, 3);
            // PGN 0xEF00, priority 6, tool 0xF9 to ECM 0x00, proprietary read of CatExt PID 0xF016.
            byte[] Request = { 0x00, 0xEF, 0x00, 0x06, 0xF9, 0x00, 0x80, 0xF0, 0x16 };
            CJ1939MessageV1 Message = new CJ1939MessageV1(Request, Request.Length);
            IPIDBaseV1 Value;

            Assert.Equal(DATALINK.J1939, Message.DataLink);
            Assert.True(Message.IsReadRequest);
            J1939.GetPIDValue(DATALINK.J1939, Message.PID, out Value);
            Message.PIDData.UpdateData(Value.GetAllData(), false);

            byte[] Expected = { 0x00, 0xEF, 0x00, 0x06, 0x00, 0xF9, 0xF0, 0x16, 0x00, 0x00, 0x00, 0x00, 0x00, 0x03, 0xEB };
            // Source and destination are swapped (0x00 then 0xF9), the 0x80 read command is
            // dropped, and the stored data follows the PID 0xF016, for 15 bytes in all.
            Assert.Equal(Expected, Message.CreateResponseMessage().ToArray());
        });
    }

    [Fact]
    public void SimulatesTheInjectionPressureRisingOnEachReadAlsoAfterAWrite()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            // Written is made from the tag alone by CPIDBaseV1.GetPID, so it is a PID object
            // separate from the stored one.
            IPIDBaseV1 Value, Written = CPIDBaseV1.GetPID(0xF541);

            CDL.GetPIDValue(DATALINK.CDL, 0xF541, out Value);
            // The first read returns 110.
            Assert.Equal(110, Value.PIDData.GetWORD(0));
            // A plug-in writes a PID object of its own, which takes the place of the stored one.
            Written.UpdateData("00C8", false);
            CDL.SetPIDValue(DATALINK.CDL, 0xF541, Written, false);
            CDL.GetPIDValue(DATALINK.CDL, 0xF541, out Value);
            // 0x00C8 is 200, and the next read returns 210, so the rise of 10 is applied on each
            // read, also to the object written by the plug-in.
            Assert.Equal(210, Value.PIDData.GetWORD(0));
        });
    }

    [Fact]
    public void APIDWithFiveSignificantBytesIsAQualifiedPIDOfTheSameValue()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 CDL = Database.CreatePluginDatabase(0, DATALINK.CDL, Application, CDLECM, 1);
            IPIDBaseV1 Value;

            // Qualifier parameter 0, sublist 3, reference PID 0xF541: no value stored, so the PID object is made from the tag.
            CDL.GetPIDValue(DATALINK.CDL, 0x30000F541, out Value);
            // 0x30000F541 needs five bytes, so the object is a CQualifiedPIDV1 and keeps the full
            // tag instead of cutting it to 32 bits.
            Assert.IsType<CQualifiedPIDV1>(Value);
            Assert.Equal(0x30000F541ul, Value.PID);
        });
    }

    [Fact]
    public void SimulatesTheJ1939EngineSpeedRisingEachSecond()
    {
        WithDatabase(Database =>
        {
            CPluginDatabaseV1 J1939 = Database.CreatePluginDatabase(0, DATALINK.J1939, Application, J1939ECM, 3);
            IPIDBaseV1 Value;

            // 600 rpm at 0.125 rpm a bit, least significant byte first, then 8 rpm more after its first period.
            J1939.GetPIDValue(DATALINK.J1939, 0xBE, out Value);
            // 600 rpm divided by 0.125 rpm a bit is 4800; the true argument reads the word least
            // significant byte first.
            Assert.Equal(4800, Value.PIDData.GetWORD(0, true));
            // Polls every 100 ms, up to 50 times (about 5 s), until the value changes, so the test
            // does not depend on when the period ends.
            for (int i = 0; i < 50 && Value.PIDData.GetWORD(0, true) == 4800; i++)
            {
                Thread.Sleep(100);
                J1939.GetPIDValue(DATALINK.J1939, 0xBE, out Value);
            }
            // The loop stops at the first change, which must be exactly one step: 4800 + 8 / 0.125
            // = 4864.
            Assert.Equal(4864, Value.PIDData.GetWORD(0, true));
        });
    }

    [Fact]
    public void SPNDescriptionsCrossAnAppDomainBoundary()
    {
        WithDatabase(Database =>
        {
            List<ISPNDescriptionsV1> Descriptions = Database.GetSPNDescriptions();
            MemoryStream Stream = new MemoryStream();

            // The round trip through BinaryFormatter is the same serialization a by-value call
            // across AppDomains performs, so the list and its elements must be serializable;
            // Single expects one description.
            new BinaryFormatter().Serialize(Stream, Descriptions);
            Stream.Position = 0;
            ISPNDescriptionsV1 Copy = ((List<ISPNDescriptionsV1>)new BinaryFormatter().Deserialize(Stream)).Single();
            Assert.Equal("Engine Speed", Copy.SPNDescription);
        });
    }

    [Fact]
    public void DatalinksWithoutDatabaseNumbersAreRefused()
    {
        // CDL maps to database number 3 and ATA to 2; NONE has no number and must throw rather
        // than return one.
        Assert.Equal(3, CEDbSimulatorDatabase.GetDatabaseDatalink(DATALINK.CDL));
        Assert.Equal(2, CEDbSimulatorDatabase.GetDatabaseDatalink(DATALINK.ATA));
        Assert.Throws<ArgumentOutOfRangeException>(() => CEDbSimulatorDatabase.GetDatabaseDatalink(DATALINK.NONE));
    }

    [Fact]
    public void ReadsEachFieldOfAResultLineOnce()
    {
        CCSVReader Reader = new CCSVReader();
        List<string> Fields = new List<string>();
        string Field;

        // A quoted field with a comma in it, then a number, then an empty last field.
        Reader.SetCSV("\"Engine, rear\",12,");
        // The loop stops after 10 fields, so a reader that never returns false cannot hang the
        // test; exactly 3 are expected.
        for (int i = 0; i < 10 && Reader.GetNextString(out Field); i++)
        {
            Fields.Add(Field);
        }
        Assert.Equal(3, Fields.Count);
        Assert.Equal("12", Fields[1]);
        // The trailing comma yields a third, empty field, and the quoted comma did not split the
        // first field, or the count would be 4.
        Assert.Equal("", Fields[2]);
    }

    [Fact]
    public void VariablesFollowRedefinitionAndInsertedBytes()
    {
        CByteDataV1 Packet = new CByteDataV1(new byte[] { 1, 2, 3, 4, 5, 6 });
        // AddVariable takes a name, a start index and a length, and returns a live view of the
        // packet: here bytes 2 and 3.
        IByteDataV1 Variable = Packet.AddVariable("Value", 1, 2);

        Packet.AddVariable("Value", 3, 2);
        // Adding "Value" again at index 3 moves the view returned before, which now shows the
        // bytes at indexes 3 and 4.
        Assert.Equal(new byte[] { 4, 5 }, Variable.GetAllData());
        // A byte inserted inside the variable becomes part of it.
        Packet.Insert(4, 9);
        // Insert(4, 9) puts 9 at index 4, between 4 and 5, and the view grows from two bytes to
        // three.
        Assert.Equal(new byte[] { 4, 9, 5 }, Variable.GetAllData());
        // A variable past the end of an empty packet is empty.
        Assert.Equal(0, new CByteDataV1().AddVariable("Tail", 2, 1).Count);
    }

    [Fact]
    public void CreatesObjectsForArgumentsDeclaredAsABaseType()
    {
        CObjectFactoryV1 Factory = new CObjectFactoryV1();

        // The second type argument is the declared argument type, so a List<byte> passed as
        // IEnumerable<byte> must still find a constructor.
        Assert.Equal(new byte[] { 1, 2 }, Factory.CreateObject<IByteDataV1, IEnumerable<byte>>(new List<byte> { 1, 2 }).GetAllData());
        Assert.Equal(new byte[] { 3 }, Factory.CreateObject<IByteDataV1, List<byte>>(new List<byte> { 3 }).GetAllData());
        // The IEnumerable<byte> form is asked for again after the List<byte> form, so a lookup for
        // one declared type must not disturb the other.
        Assert.Equal(new byte[] { 4 }, Factory.CreateObject<IByteDataV1, IEnumerable<byte>>(new List<byte> { 4 }).GetAllData());
    }
}
