using System;
using System.IO;
using System.Linq;
using COMMUNICATIONADAPTERSERVERLib;
using ECMPlugin.VersionedData.Messages;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using TrainerWrapper;
using Xunit;
using static Frames;

// 003's jobs as the simulator runs them: CComTrainer starts the trainer application of the shipped simulator database, whose
// Plugins table loads CalibrationManager.dll for each ECM (CDL 1001 at instance 0, ATA 1002 at 1, J1939 1003 at 2), and request
// frames go through the loopback adapter stand-in. CDL: tool 0x80 to ECM 0x24, the PID right after the addresses; ATA: selective
// write (0x80) from MID 172 to MID 128; J1939: PGN 0xEF00, priority 6, tool 0xF9 to address 2, the PID first.
// Calibration request data: byte count (not on J1939), identifier (2), handshake, control bits, command (2).
public class CalibrationManagerTests : IDisposable
{
    private const T_DATALINK CDL = T_DATALINK.T_DATALINK_CDL, ATA = T_DATALINK.T_DATALINK_TA, J1939 = T_DATALINK.T_DATALINK_J1939;
    private static readonly string Program = SimulatorProgram.Create("");
    private readonly CComTrainer Trainer = SimulatorProgram.Start(Program);

    public void Dispose()
    {
        Trainer.StopCurrentApplication();
        Trainer.CloseTrainer();
    }

    private static void NoAnswer(T_DATALINK DataLink, string Frame)
    {
        Send(DataLink, Frame);
        Assert.Null(Next(DataLink, 500));
    }

    private string Value(int Instance, ulong PID)
    {
        return SimulatorProgram.Value(Trainer, Instance, PID);
    }

    [Fact]
    public void EachECMStartsTheIdleStatesOfItsDataLink()
    {
        // CDL: the timing calibration state; ATA and J1939: the idle test state (an unknown identifier gets a zero reply).
        Assert.Equal("24 80 11 80", Ask(CDL, "80 24 20 11"));
        Assert.Equal("80 FE AC 90 FE 97 00 09 00 00 00 00 00", Ask(ATA, "AC FE 80 80 FE 96 07 00 09 00 80 F0 00"));
        Assert.Equal("00 EF 00 06 02 F9 94 00 07 00 00 00 00 00", Ask(J1939, "00 EF 00 06 F9 02 93 00 07 00 80 F0 00"));
    }

    [Fact]
    public void TheHostIsToldToStopOnlyForMessagesAStateTook()
    {
        IPluginV1 Plugin = SimulatorProgram.ECMs(Trainer)[0].PluginManager[new Guid("31E9C1D1-5845-4E48-9CE4-9C3149D94DAD")];

        Assert.Equal(MessageProcessingInstructions.StopProcessingThisMessage, Plugin.ProcessMessage(new CCDLMessageV1(Bytes("80 24 20 11"), 4)));
        Assert.Equal("24 80 11 80", Next(CDL));
        Assert.Equal(MessageProcessingInstructions.ContinueProcessingMessage, Plugin.ProcessMessage(new CCDLMessageV1(Bytes("80 24 60 F8 11"), 5)));
        Assert.Null(Next(CDL, 500));
    }

    [Fact]
    public void TimingCalibrationReadsAndWritesGetTheirFixedReplies()
    {
        Assert.Equal("24 80 11 80", Ask(CDL, "80 24 20 11"));
        Assert.Equal("24 80 11 80", Ask(CDL, "80 24 B2 03 11 08"));
        Assert.Equal("24 80 11 00", Ask(CDL, "80 24 B2 03 11 40"));
        Assert.Equal("24 80 11 55", Ask(CDL, "80 24 B2 03 11 55"));
    }

    [Fact]
    public void TheInjectorPressureTestStepsThePressureAndItsCurrentBetweenTheLimits()
    {
        Assert.Equal("24 80 F1 5B 01", Ask(CDL, "80 24 B2 03 F1 5B 01"));
        // 6000 at start; the current follows the cubic fit (12.9 at 6000, 50.9 at 23000). The actual pressure 0xF541 is
        // set to the desired one (0xF540), but is read through its simulation (10 more on each read, up to 3000).
        Assert.Equal(new[] { "17 70", "00 0D" }, new[] { Value(0, 0xF540), Value(0, 0xF542) });
        Assert.Equal("24 80 F1 5B 01", Ask(CDL, "80 24 60 F1 5B"));
        for (int Step = 0; Step < 4; Step++)
        {
            Assert.Equal("24 80 F1 5C 01", Ask(CDL, "80 24 B2 03 F1 5C 01"));
        }
        Assert.Equal("24 80 F1 5C 03", Ask(CDL, "80 24 B2 03 F1 5C 01"));
        Assert.Equal(new[] { "59 D8", "00 33" }, new[] { Value(0, 0xF540), Value(0, 0xF542) });
        Assert.Equal("24 80 F1 5B 00", Ask(CDL, "80 24 B2 03 F1 5B 00"));
        Assert.Equal("27 10", Value(0, 0xF540));
        Assert.Equal("24 80 F1 5C 04", Ask(CDL, "80 24 B2 03 F1 5C 02"));
        Assert.Equal("17 70", Value(0, 0xF540));
    }

    [Fact]
    public void InitializeStartsTheTestOfAKnownIdentifier()
    {
        // Reply: identifier, handshake, status (0x80 active), step, error count.
        Assert.Equal("24 80 F8 41 07 00 01 00 80 00 01 00", Ask(CDL, "80 24 F8 40 07 00 01 00 80 F0 00"));
        Assert.Equal("24 80 F8 48 07 00 02 00 80 00 01 00", Ask(CDL, "80 24 F8 47 07 00 02 00 80 F0 00"));
        Assert.Equal("24 80 F8 48 07 00 01 00 00 00 00 00", Ask(CDL, "80 24 F8 47 07 00 01 00 80 F0 00"));
        Assert.Equal("00 EF 00 06 02 F9 8B 00 01 00 80 00 01 00", Ask(J1939, "00 EF 00 06 F9 02 8A 00 01 00 80 F0 00"));
    }

    [Fact]
    public void ATestSessionRunsItsStepsToCompletionAndEndsOnAbort()
    {
        Ask(CDL, "80 24 F8 40 07 00 01 00 80 F0 00");
        Assert.Equal("24 80 F8 41 07 00 01 01 80 00 01 00", Ask(CDL, "80 24 F8 40 07 00 01 01 80 00 00"));
        // Start: executing, and one step on (the setting AutoIncrementStepAfterStartCommand); proceed at the last step completes it.
        Assert.Equal("24 80 F8 41 07 00 01 02 C0 00 02 00", Ask(CDL, "80 24 F8 40 07 00 01 02 80 00 01"));
        Assert.Equal("24 80 F8 41 07 00 01 03 C0 00 02 00", Ask(CDL, "80 24 F8 40 07 00 01 03 80 00 04"));
        Assert.Equal("24 80 F8 41 07 00 01 04 82 00 02 00", Ask(CDL, "80 24 F8 40 07 00 01 04 80 00 05"));
        Assert.Equal("24 80 F8 41 07 00 01 05 02 00 02 00", Ask(CDL, "80 24 F8 40 05 00 01 05 00"));
        NoAnswer(CDL, "80 24 F8 40 07 00 01 06 80 00 05");

        // ATA: the session goes on after initialize; an abort before completion reports AbortedByUser (6).
        Ask(ATA, "AC FE 80 80 FE 96 07 00 01 00 80 F0 00");
        Assert.Equal("80 FE AC 90 FE 97 00 01 01 80 00 01 00", Ask(ATA, "AC FE 80 80 FE 96 07 00 01 01 80 00 03"));
        Assert.Equal("80 FE AC 90 FE 97 00 01 02 01 00 01 01 00 06", Ask(ATA, "AC FE 80 80 FE 96 05 00 01 02 00"));
    }

    [Fact]
    public void SlidersChangeTheirPIDInEnglishUnits()
    {
        Ask(ATA, "AC FE 80 80 FE 96 07 00 01 00 80 F0 00");
        Assert.Equal("80 FE AC 90 FE 97 00 01 01 80 00 01 00", Ask(ATA, "AC FE 80 80 FE 96 07 00 01 01 80 00 12"));
        Assert.Equal("00 05", Value(1, 0xFBA0));
        Ask(ATA, "AC FE 80 80 FE 96 07 00 01 02 80 00 11");
        Assert.Equal("00 04", Value(1, 0xFBA0));
    }
}
