using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;
using COMMUNICATIONADAPTERSERVERLib;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;
using Xunit;
using Xunit.Abstractions;

// DiagnosticCodesManager.dll as the simulator loads it from its Plugins row, for the trainer application's ECMs:
// CDL 0x24 (instance 0), ATA MID 128 (instance 1), J1939 address 2 (instance 2). Requests come from tool 0x80 (CDL),
// MID 172 (ATA) and 0xF9 (J1939); the codes are those of the shipped database script. One database per process: one class.
public class DiagnosticCodesManagerTests : IDisposable
{
    private const T_DATALINK CDL = T_DATALINK.T_DATALINK_CDL, ATA = T_DATALINK.T_DATALINK_TA, J1939 = T_DATALINK.T_DATALINK_J1939;
    private static readonly Guid PluginID = new Guid("A007B722-FFF8-4817-B128-4A21AC1CAF3D");
    private static readonly string Program = SimulatorProgram.Create("");
    private readonly string User = Path.Combine(Program, "User-" + Guid.NewGuid().ToString("N"));
    private readonly CComTrainer Trainer = new CComTrainer();
    private readonly ITestOutputHelper Out;

    public DiagnosticCodesManagerTests(ITestOutputHelper Output)
    {
        Out = Output;
        Trainer.Initialize(1, (int)LANGUAGE.English, Program, User);
        foreach (T_DATALINK D in new[] { CDL, ATA, J1939 })
            while (CommunicationAdapterLoopback.Read(D, 200) != null) { }
        Trainer.StartApplication(1);
    }

    public void Dispose()
    {
        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
    }

    private static string Hex(byte[] Frame) { return Frame == null ? "none" : BitConverter.ToString(Frame).Replace('-', ' '); }

    /// <summary>The next frame on the link that Match takes (others, like broadcasts, are skipped), as hex.</summary>
    private string Next(T_DATALINK D, Func<byte[], bool> Match)
    {
        for (byte[] A; (A = CommunicationAdapterLoopback.Read(D, 3000)) != null;)
        {
            Out.WriteLine("  <- " + Hex(A));
            if (Match(A))
                return Hex(A);
        }
        return "none";
    }

    private void Send(T_DATALINK D, string Request)
    {
        Out.WriteLine(D + ": " + Request);
        Frames.Send(D, Request);
    }

    /// <summary>Sends a request and returns the ECM's answer to the tool.</summary>
    private string Ask(T_DATALINK D, string Request)
    {
        Send(D, Request);
        return Next(D, A => D == CDL ? A[1] == 0x80 : D == ATA ? A[1] == 0xFE && A[2] == 0xAC : A[5] == 0xF9);
    }

    /// <summary>The Status of a code in the simulator database layer of an ECM (null: no such code).</summary>
    private int? SavedStatus(int ECM, DATALINK DataLink, int CID, int FMI)
    {
        IDiagnosticCodesV1 Code = SimulatorProgram.ECMs(Trainer)[ECM].DataManager.GetDiagnosticCodes(DataLink).FirstOrDefault(C => C.CID.CID == CID && C.FMI.FMI == FMI);
        return Code == null ? (int?)null : Code.Status;
    }

    [Fact]
    public void EachECMLoadsTheCodesOfItsLinkAndStartsThatLinksDecoders()
    {
        // CDL: logged-code list (190-3 active, 91-8 logged); ATA: logged count (its own 190-3); J1939: event system version.
        Assert.Equal("24 80 82 06 00 BE 23 00 5B 48", Ask(CDL, "80 24 20 82"));
        Assert.Equal("80 FE AC 90 34 01", Ask(ATA, "AC FE 80 70 34"));
        Assert.Equal("00 EF 00 06 02 F9 F0 10 02 C3 FF FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 80 F0 10"));
    }

    [Fact]
    public void TheATAECMBroadcastsItsActiveAndLoggedCodesEverySecond()
    {
        // PID 194: length, then CID, 0xB0 | logged bit 0x40 | FMI, count for each code.
        // Nothing asks for it: the state's timer sends it again and again.
        Assert.Equal("80 C2 06 BE F3 03 5B B8 02", Next(ATA, A => A[1] == 0xC2));
        Assert.Equal("80 C2 06 BE F3 03 5B B8 02", Next(ATA, A => A[1] == 0xC2));
    }

    [Fact]
    public void TheATAECMAnswersTheDiagnosticPIDs()
    {
        Assert.Equal("80 FE AC 90 2E 01 5B 08", Ask(ATA, "AC FE 80 70 2E"));   // active codes
        Assert.Equal("80 FE AC 90 34 01", Ask(ATA, "AC FE 80 70 34"));         // number of logged codes
        Assert.Equal("80 FE AC 90 36 BE 03", Ask(ATA, "AC FE 80 70 36"));      // next logged code and its count
        Assert.Equal("80 FE AC 90 36 00", Ask(ATA, "AC FE 80 70 36"));         // no more
    }

    [Fact]
    public void TheATAECMClearsTheSelectedLoggedCodeAndSavesIt()
    {
        Assert.Equal("80 FE AC 90 34 01", Ask(ATA, "AC FE 80 70 34"));
        Assert.Equal("80 FE AC 90 35 01", Ask(ATA, "AC FE 80 80 35 01"));      // select from code 1: echoed
        Assert.Equal("80 FE AC 90 93 00", Ask(ATA, "AC FE 80 80 93 80"));      // confirm: all from there
        Assert.Equal(0, SavedStatus(1, DATALINK.ATA, 190, 3));
        Assert.Equal("80 FE AC 90 34 00", Ask(ATA, "AC FE 80 70 34"));
    }

    [Fact]
    public void TheCDLECMListsItsCodesAndAnswersPerCodeRequests()
    {
        Assert.Equal("24 80 8B 03 00 64 01", Ask(CDL, "80 24 20 8B"));         // previously active (ECM invented) codes
        // 0x83 information on 190-3: count 1, first 5, last 6, security level 0.
        Assert.Equal("24 80 84 09 00 BE E3 01 00 05 00 06 00", Ask(CDL, "80 24 83 03 00 BE C3"));
        Assert.Equal("24 80 84 12 00 BE 23 " + Hex(System.Text.Encoding.ASCII.GetBytes("Code Name BE-03")), Ask(CDL, "80 24 83 03 00 BE 03"));
        Assert.Equal("24 80 8D 09 00 64 01 05 00 02 00 08 00", Ask(CDL, "80 24 8C 03 00 64 01"));
    }

    [Fact]
    public void ACDLClearOfALoggedCodeIsSavedAndTheCodeLeavesTheList()
    {
        Assert.Equal("24 80 84 03 00 5B 48", Ask(CDL, "80 24 83 03 00 5B 48"));   // clear 91-8: bit 5 clear = done
        Assert.Equal(0, SavedStatus(0, DATALINK.CDL, 91, 8));
        Assert.Equal("24 80 82 03 00 BE 23", Ask(CDL, "80 24 20 82"));
        Assert.Equal("24 80 84 00", Ask(CDL, "80 24 83 03 00 5B 48"));   // no longer logged: not found
    }

    [Fact]
    public void TheCDLEventDiagnosticProtocolSendsABaselineThenHeartbeatsAndChangesOnItsTimers()
    {
        Func<byte[], bool> DiagList = A => A[1] == 0x08 && A[2] == 0xFA && A[3] == 0x0D;
        Assert.Equal("24 80 F5 DF 02 03", Ask(CDL, "80 24 60 F5 DF"));           // version 2, events and diagnostics
        Assert.Equal("24 80 F6 2A 2C 01", Ask(CDL, "80 24 B2 00 F6 2A 2C 01"));  // update rate 300 ms
        // Diagnostic request: the baseline (first and last frame 0x70) of 190-3 active (0xFE) and 100-1 previously active (0xFD).
        Send(CDL, "80 24 60 FA 0D");
        Assert.Equal("24 08 FA 0D 0A 00 70 00 BE 03 FE 00 64 01 FD", Next(CDL, DiagList));
        Assert.Equal("24 08 FA 0D 02 01 80", Next(CDL, DiagList));               // heartbeat (within 3 s: at the new rate)
        // Clearing the active 190-3 answers at once, then the change list (no longer active) follows on the timer.
        Assert.Equal("24 80 FC 79 04 80 00 BE 03", Ask(CDL, "80 24 B2 00 FC 78 04 80 00 BE 03"));
        Assert.EndsWith(" 00 00 BE 03 FF", Next(CDL, A => DiagList(A) && A[6] == 0));
        Assert.Equal(0, SavedStatus(0, DATALINK.CDL, 190, 3));
    }

    [Fact]
    public void TheJ1939EventDiagnosticProtocolSendsOneCodePerFrameToAll()
    {
        Assert.Equal("00 EF 00 06 02 F9 83 F0 11 2C 01 FF FF FF", Ask(J1939, "00 EF 00 06 F9 02 81 F0 11 2C 01"));   // update rate 300 ms
        Send(J1939, "00 EF 00 06 F9 02 80 F0 12");
        Assert.Equal("00 EF 00 06 02 FF F0 12 00 70 00 BE 04 FE", Next(J1939, A => A[5] == 0xFF));
        Assert.Equal("00 EF 00 06 02 FF F0 12 01 80 FF FF FF FF", Next(J1939, A => A[5] == 0xFF));             // heartbeat
    }

    [Fact]
    public void TheAdditionalInformationProtocolsAnswerTheGroupsOfACode()
    {
        // CDL: select diagnostics, the supported groups (1, 2, 5), then groups 2 and 5 of 91-8, one group a frame:
        // count 2, security level 0, first and last hour in seconds (10800, 32400) and activation time 4 h in seconds.
        Assert.Equal("24 80 D0 01 07 00 01", Ask(CDL, "80 24 B2 00 D0 01 07 00 01"));
        Assert.Equal("24 80 FA 0C 06 01 01 01 01 02 05", Ask(CDL, "80 24 60 FA 0C"));
        Assert.Equal("24 80 FA 12 0E 00 5B 08 02 02 00 30 2A 00 00 90 7E 00 00", Ask(CDL, "80 24 B2 00 FA 11 06 80 00 5B 08 02 05"));
        Assert.Equal("24 80 FA 12 08 00 5B 08 05 40 38 00 00", Next(CDL, A => A[1] == 0x80));
        // Group 1 is the code's description, at most 21 characters (as the database layer fills it, empty here).
        string Description = Ask(CDL, "80 24 B2 00 FA 11 05 80 00 5B 08 01");
        Assert.StartsWith("24 80 FA 12 ", Description);
        Assert.Contains(" 00 5B 08 01", Description);
        // J1939: the groups (for diagnostics, 0), then groups 2 and 3 of event 190-4 in one frame, each with its length (group 3 unsupported).
        Assert.Equal("00 EF 00 06 02 F9 F0 31 00 03 01 02 05 FF", Ask(J1939, "00 EF 00 06 F9 02 80 F0 31"));
        Assert.Equal("00 EF 00 06 02 F9 83 F0 2F 00 00 BE 80 02 0A 01 00 50 46 00 00 60 54 00 00 03 00",
                     Ask(J1939, "00 EF 00 06 F9 02 81 F0 2E 00 00 BE 80 02 02 03"));
    }

    /// <summary>Opens the CDL ECM's code window through the plug-in's ShowDialog on a host UI thread with its message loop.</summary>
    private GridDriver OpenWindow(out IPluginV1 Plugin)
    {
        var Plugins = SimulatorProgram.ECMs(Trainer)[0].PluginManager;
        var Driver = (GridDriver)SimulatorProgram.PluginDomain(SimulatorProgram.ECMs(Trainer)[0], PluginID).CreateInstanceAndUnwrap(typeof(GridDriver).Assembly.FullName, typeof(GridDriver).FullName);
        IPluginV1 Shown = Plugin = Plugins[PluginID];
        Assert.True(Plugin.IsDialog());
        Thread UI = new Thread(() => { Shown.ShowDialog(null); Driver.RunMessageLoop(); });
        UI.SetApartmentState(ApartmentState.STA);
        UI.Start();
        return Driver;
    }

    [Fact]
    public void ShowDialogOpensOneCodeGridWindowWithACIDFMITab()
    {
        IPluginV1 Plugin;
        GridDriver Driver = OpenWindow(out Plugin);
        try
        {
            // The CDL status column (not the J1939 one), and the ECM's rows: CID, FMI, count ... status.
            Assert.Equal("CID,FMI,Count,First,Last,ActivationTime,SecurityLevel,RTCFirst,RTCLast,CDLATAStatus,HistogramData", string.Join(",", Driver.Columns("dgvCodes")));
            Assert.Equal(new[] { "190|3|1|STATUS_ACTIVECODE", "91|8|2|STATUS_LOGGEDCODE", "111|2|1|ActiveEvent", "100|1|5|previouslyActive" },
                         Driver.Rows("dgvCodes").Select(R => R.Split('|')).Select(C => C[0] + "|" + C[1] + "|" + C[2] + "|" + C[9]));
            Assert.Equal(new[] { "(190) Engine Speed Sensor", "(91) Throttle Position Sensor", "(100) Engine Oil Pressure Sensor", "(111) Engine Coolant Level" }, Driver.Rows("dgvCIDs"));
            Assert.Equal(new[] { "(3) Voltage Above Normal", "(4) Voltage Below Normal", "(8) Abnormal Frequency" }, Driver.Rows("dgvFMIs"));
            // A second click only brings the window forward; HideDialog hides it.
            Assert.Equal("1 True", Driver.Windows());
            Driver.Show(Plugin, true);
            Assert.Equal("1 True", Driver.Windows());
            Driver.Show(Plugin, false);
            Assert.Equal("1 False", Driver.Windows());
        }
        finally
        {
            Driver.ExitMessageLoop();
        }
    }

    [Fact]
    public void AGridEditIsSavedAndSentByTheRunningProtocol()
    {
        Assert.Equal("24 80 F6 2A 2C 01", Ask(CDL, "80 24 B2 00 F6 2A 2C 01"));
        Send(CDL, "80 24 60 FA 0D");
        Assert.Equal("24 08 FA 0D 0A 00 70 00 BE 03 FE 00 64 01 FD", Next(CDL, A => A[1] == 0x08));
        IPluginV1 Plugin;
        GridDriver Driver = OpenWindow(out Plugin);
        try
        {
            // 91-8 from logged to active: saved, and the diagnostic protocol sends it in its next change list.
            Driver.Edit(1, "CDLATAStatus", "STATUS_ACTIVECODE");
        }
        finally
        {
            Driver.ExitMessageLoop();
        }
        Assert.Equal(1, SavedStatus(0, DATALINK.CDL, 91, 8));
        Assert.EndsWith(" 00 00 5B 08 FE", Next(CDL, A => A[1] == 0x08 && A[6] == 0));
    }
}
