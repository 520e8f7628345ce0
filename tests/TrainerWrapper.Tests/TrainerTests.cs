/*
 * Checks CComTrainer end to end: reading the trainer applications, starting the three simulated
 * ECMs, answering read frames through the loopback adapter, plug-in ordering, unloading and
 * failure, and shutdown. Each test creates its own trainer on the shared program folder with a
 * fresh user folder; Dispose stops the application and closes the trainer unless the test already
 * closed it. Frames go in with CommunicationAdapterLoopback.Write and answers come back with Read;
 * a Write returns false when no ECM takes the frame within the wait.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using COMMUNICATIONADAPTERSERVERLib;
using ECM;
using ECMPlugin.Views.Enums;
using TrainerWrapper;
using Xunit;

// 032's and 014's jobs as the training program starts them: through CComTrainer on the shipped simulator database,
// with two test plug-ins (TestPlugins.cs) in its Plugins table, and frames through the loopback adapter stand-in.
// Only one simulator database may be open per process, so all tests are in this one class (run one at a time).
public class TrainerTests : IDisposable
{
    /// <summary>
    /// The GUIDs key the two Plugins rows below and let tests look a plug-in up or reload it by ID.
    /// </summary>
    private const string ReadAnswerID = "6D1B3A52-3C84-4A43-9E39-0E0C3B7C1A01", StopID = "6D1B3A52-3C84-4A43-9E39-0E0C3B7C1A02";
    private const int TimeOut = 20000;
    /// <summary>
    /// Built once for the class; StopPlugin gets priority 0 and ReadAnswerPlugin 5, so StopPlugin
    /// sees each message first and can stop it before ReadAnswerPlugin answers.
    /// </summary>
    private static readonly string ProgramDirectory = SimulatorProgram.Create(
        "INSERT INTO Plugins VALUES ('" + ReadAnswerID + "', 'TrainerWrapperTests.ReadAnswerPlugin', 'Test', 'TrainerWrapper.Tests.dll', 5, 'Y');\n" +
        "INSERT INTO Plugins VALUES ('" + StopID + "', 'TrainerWrapperTests.StopPlugin', 'Test', 'TrainerWrapper.Tests.dll', 0, 'Y');\n");
    private readonly string UserDirectory = Path.Combine(ProgramDirectory, "User-" + Guid.NewGuid().ToString("N"));
    private readonly CComTrainer Trainer = new CComTrainer();
    /// <summary>
    /// Set by tests that close the trainer themselves, so Dispose does not close it twice.
    /// </summary>
    private bool Closed;

    // CDL: tool 0x80 reads PID 0xF811 (serial number) from ECM 0x24; ATA: MID 172 reads PID 0xFB50 from MID 128;
    // J1939: PGN 0xEF00, priority 6, tool 0xF9 to address 2 (the J1939 ECM is instance 2), read of PID 0xF016.
    private static readonly byte[] CDLRead = { 0x80, 0x24, 0x60, 0xF8, 0x11 };
    private static readonly byte[] ATARead = { 0xAC, 0xFE, 0x80, 0x70, 0x50 };
    private static readonly byte[] J1939Read = { 0x00, 0xEF, 0x00, 0x06, 0xF9, 0x02, 0x80, 0xF0, 0x16 };
    /// <summary>
    /// The CDL answer swaps the ECM and tool bytes (0x24, 0x80), repeats PID F8 11, then gives the
    /// length 10 and the 10 ASCII bytes of "CDL0001001".
    /// </summary>
    private static readonly byte[] CDLAnswer = new byte[] { 0x24, 0x80, 0xF8, 0x11, 10 }.Concat(Encoding.ASCII.GetBytes("CDL0001001")).ToArray();

    public TrainerTests()
    {
        // Initialize alone reads the applications; ECMs start only when a test calls
        // StartApplication.
        Trainer.Initialize(1, (int)LANGUAGE.English, ProgramDirectory, UserDirectory);
    }

    public void Dispose()
    {
        Trainer.StopCurrentApplication();
        // StopCurrentApplication is called even after a close; only CloseTrainer is skipped.
        if (!Closed)
        {
            Trainer.CloseTrainer();
        }
    }

    private List<CTormeNex> ECMs
    {
        get { return SimulatorProgram.ECMs(Trainer); }
    }

    private static byte[] Ask(T_DATALINK DataLink, byte[] Request)
    {
        Assert.True(CommunicationAdapterLoopback.Write(DataLink, Request, TimeOut));
        return CommunicationAdapterLoopback.Read(DataLink, TimeOut);
    }

    [Fact]
    public void InitializeListsTheTrainerApplications()
    {
        ICollTrainerApplications Applications = Trainer.GetApplications();

        Assert.Equal(1, Applications.Count);
        Assert.Equal(1, Applications.At(0).ApplicationID);
        Assert.Equal("Engine Trainer", Applications.At(0).Name);
    }

    [Fact]
    public void EachSimulatedECMOfTheStartedApplicationAnswersOnItsDataLink()
    {
        Trainer.StartApplication(1);

        // One ECM per data link, in the order CDL, ATA, J1939, numbered 1001 to 1003 to match the
        // serial numbers in their answers.
        Assert.Equal(new[] { DATALINK.CDL, DATALINK.ATA, DATALINK.J1939 }, ECMs.Select(E => E.DataLink).ToArray());
        Assert.Equal(new ulong[] { 1001, 1002, 1003 }, ECMs.Select(E => E.ECM));
        Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));
        // The ATA answer swaps the two MIDs (0xAC and 0x80) and ends with "ATA0001002".
        Assert.Equal(new byte[] { 0x80, 0xFE, 0xAC, 0x90, 0x50 }.Concat(Encoding.ASCII.GetBytes("ATA0001002")),
                     Ask(T_DATALINK.T_DATALINK_TA, ATARead));
        Assert.Equal(new byte[] { 0x00, 0xEF, 0x00, 0x06, 0x02, 0xF9, 0xF0, 0x16, 0x00, 0x00, 0x00, 0x00, 0x00, 0x03, 0xEB },
                     Ask(T_DATALINK.T_DATALINK_J1939, J1939Read));

        // The plug-in factory emitted the adapter creator and the binding configuration for the plug-in assembly.
        // (in UserPath/<hash of the domain's application name>/PluginCreation, the domains' dynamic directory).
        string Creation = Path.GetDirectoryName(Directory.GetFiles(UserDirectory, "PluginCreator.dll", SearchOption.AllDirectories).Single());
        Assert.Equal("PluginCreation", Path.GetFileName(Creation));
        Assert.Contains("TrainerWrapper.Tests", File.ReadAllText(Path.Combine(Creation, "App.config")));
    }

    [Fact]
    public void APluginThatStopsAMessageKeepsItFromTheLaterPlugins()
    {
        Trainer.StartApplication(1);

        // PID 0xF80F is the one StopPlugin stops, and this request's answer is never read.
        Assert.True(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_CDL, new byte[] { 0x80, 0x24, 0x60, 0xF8, 0x0F }, TimeOut));
        // Frames are handled in order, so the first answer is that of the next request: the stopped one got none.
        Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));
    }

    [Fact]
    public void TheJ1939ECMClaimsItsAddressAndTakesOnlyFramesForItOrForAll()
    {
        Trainer.StartApplication(1);
        Assert.True(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_J1939, J1939Read, TimeOut));
        // The answer is read and dropped so the broadcast's answer is the next frame on the link.
        CommunicationAdapterLoopback.Read(T_DATALINK.T_DATALINK_J1939, TimeOut);

        Assert.Contains((byte)2, CommunicationAdapterLoopback.J1939Addresses);
        byte[] ToOther = (byte[])J1939Read.Clone(), ToAll = (byte[])J1939Read.Clone();
        // Byte 5 is the destination address: 5 has no ECM, so that Write fails; 0xFF is the
        // address for all, so that Write is taken.
        ToOther[5] = 0x05;
        ToAll[5] = 0xFF;
        Assert.False(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_J1939, ToOther, TimeOut));
        Assert.True(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_J1939, ToAll, TimeOut));
        // In the addressed answer, byte 4 held the ECM's address 0x02; in the broadcast answer it
        // holds 0xFF.
        Assert.Equal(0xFF, CommunicationAdapterLoopback.Read(T_DATALINK.T_DATALINK_J1939, TimeOut)[4]);
    }

    [Fact]
    public void PluginsAreUnloadedAndLoadedAgainByID()
    {
        Trainer.StartApplication(1);
        CTormeNex CDL = ECMs[0];
        Guid ReadAnswer = new Guid(ReadAnswerID);

        Assert.NotNull(CDL.PluginManager[ReadAnswer]);
        CDL.PluginManager.UnloadPlugin(ReadAnswer);
        // After unloading, the manager's indexer returns null for that ID.
        Assert.Null(CDL.PluginManager[ReadAnswer]);
        Assert.True(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_CDL, new byte[] { 0x80, 0x24, 0x60, 0xF8, 0x14 }, TimeOut));

        // LoadPlugin reloads the plug-in from its Plugins row by ID alone.
        Assert.True(CDL.LoadPlugin(ReadAnswer));
        // The read of PID 0xF814 sent while it was unloaded got no answer: the first one is that of the next read.
        Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));
    }

    [Fact]
    public void APluginWhoseAssemblyCannotBeLoadedIsLeftOutAndTheOthersLoad()
    {
        // Only one simulator database may be open per process, so the class's trainer is closed
        // before another program is started.
        Trainer.CloseTrainer();
        Closed = true;
        string Program = SimulatorProgram.Create(
            "INSERT INTO Plugins VALUES ('6D1B3A52-3C84-4A43-9E39-0E0C3B7C1A03', 'Broken.Plugin', 'Test', 'Broken.dll', 1, 'Y');\n" +
            "INSERT INTO Plugins VALUES ('" + ReadAnswerID + "', 'TrainerWrapperTests.ReadAnswerPlugin', 'Test', 'TrainerWrapper.Tests.dll', 5, 'Y');\n");
        // A text file named as the assembly makes the plug-in at priority 1 fail to load, while
        // ReadAnswerPlugin still answers.
        File.WriteAllText(Path.Combine(Program, "Broken.dll"), "not an assembly");

        CComTrainer Other = SimulatorProgram.Start(Program);
        try
        {
            Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));
        }
        finally
        {
            Other.StopCurrentApplication();
            Other.CloseTrainer();
        }
    }

    [Fact]
    public void AMessageWaitedForWithATimeOutReachesTheCaller()
    {
        Common.CMessageQueue Queue = new Common.CMessageQueue();
        ECMPlugin.Views.Interfaces.IDataLinkMessageV1 Sent = new ECMPlugin.VersionedData.Messages.CCDLMessageV1(CDLRead, CDLRead.Length), Received = null;

        Queue.Enqueue(Sent);
        // WaitForMessage returns the queue handle's index and hands back the very object that was
        // queued.
        Assert.Equal((int)Common.CMessageQueue.Handles.QueueHandle, Queue.WaitForMessage(TimeOut, ref Received));
        Assert.Same(Sent, Received);
    }

    [Fact]
    public void StopCurrentApplicationStopsTheECMs()
    {
        Trainer.StartApplication(1);
        Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));

        Trainer.StopCurrentApplication();

        Assert.Empty(ECMs);
        // With the ECMs stopped, nothing takes the frame within 100 ms, so Write returns false.
        Assert.False(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_CDL, CDLRead, 100));
    }

    [Fact]
    public void CloseTrainerUnloadsThePluginFactoryAndReleasesTheDatabase()
    {
        // Read before closing, because the test needs the domain object itself to check afterwards
        // that it was unloaded.
        AppDomain Factory = (AppDomain)typeof(CComTrainer).GetField("m_FactoryAppDomain", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(Trainer);

        Trainer.CloseTrainer();
        Closed = true;

        // Reading FriendlyName of an unloaded AppDomain throws, which shows the factory domain was
        // unloaded.
        Assert.Throws<AppDomainUnloadedException>(() => Factory.FriendlyName);
        CComTrainer Next = new CComTrainer();
        // A second trainer can open the same program's database only because CloseTrainer released
        // it; its user folder is kept apart.
        Next.Initialize(1, (int)LANGUAGE.English, ProgramDirectory, UserDirectory + "-next");
        Assert.Equal(1, Next.GetApplications().Count);
        Next.CloseTrainer();
    }

    [Fact]
    public void CloseTrainerStopsTheRunningApplication()
    {
        Trainer.StartApplication(1);
        Assert.Equal(CDLAnswer, Ask(T_DATALINK.T_DATALINK_CDL, CDLRead));

        Trainer.CloseTrainer();
        Closed = true;

        Assert.Empty(ECMs);
        Assert.False(CommunicationAdapterLoopback.Write(T_DATALINK.T_DATALINK_CDL, CDLRead, 100));
    }
}
