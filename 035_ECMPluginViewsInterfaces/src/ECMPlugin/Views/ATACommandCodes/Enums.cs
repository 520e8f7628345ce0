using System;

namespace ECMPlugin.Views.ATACommandCodes
{
  public enum CommandCodes
  {
    //These commands are public.  0xF0 Security Setup is used for diagnostics
    //special commands like Set Clock.  It is suggested that all commands supported
    //not use 0xF0 to reduce future command upgrade support.
    SEND_ID = 0xF0,

    //These commands are encrypted
    SELECTIVE_WRITE_ECHO = 0xA0,
    /// <summary>
    /// The encrypted codes sit 0x10 apart in the high nibble, from 0xA0 to 0xE0.
    /// </summary>
    QUALIFIED_WRITE_ECHO = 0xB0,
    READ = 0xC0,
    QUALIFIEDWRITE = 0xD0,
    ENCRYPTED_RESPONSE = 0xE0,

    //These commands are not encrypted and are quivalent to CDL Up_LOAD/
    //Up_REQ/UP-PIG commands.  Security is enforced.
    QUALIFIED_READ = 0x70,
    /// <summary>
    /// The plain read, write and response codes follow the same 0x10 step, from 0x70 to 0x90.
    /// </summary>
    SELECTIVE_WRITE = 0x80,
    ReadWriteResponse = 0x90,

    /// <summary>
    /// If the message is for the Protocol layer then its command code will be this one
    /// because it does not map it.  ATA was invented as a transport layer not a command
    /// layer, thus there are no ATA Protocol messages.
    /// </summary>
    NULL = 0x00
  };
}

namespace ECMPlugin.Views.CDLCommandCodes
{
  /// <summary>
  /// Underlying type int, so UNKNOWN must be cast with unchecked to hold 0xFFFF0001.
  /// </summary>
  public enum CommandCodes
  {
    /// <summary>
    /// Command to read unqualified data.
    /// </summary>
    SHORT_READ = 0x20,

    /// <summary>
    /// Command to read unqualified data and a segment of qualified data if requested.
    /// </summary>
    READ = 0x60,

    /// <summary>
    /// Command to read unqualifed data; works identically to Extended PID Read but with
    /// subindexing added.
    /// </summary>
    SUBLISTED_READ = 0xCF,

    /// <summary>
    /// Command to read only qualified data; is designed to read large segments of data
    /// that are normally requesting several times.
    /// </summary>
    QUALIFIED_READ = 0xBF,

    /// <summary>
    /// Command to write unqualified data.
    /// </summary>
    WRITE = 0xB2,

    /// <summary>
    /// Command sent to request destination exist.
    /// </summary>
    SLAVE_RESPONSE = 0xBC,

    /// <summary>
    /// Command sent in response to CDLCommandCodes.SLAVE_RESPONSE.
    /// </summary>
    BroadcastResponse = 0xBD,

    /// <summary>
    /// Command sent when enabled by the destination any time a source PID is different from
    /// its corresponding destination value.
    /// </summary>
    ADD_TATTLE_TALE = 0xBE,

    /// <summary>
    /// If the message is for the Protocol layer then its command code will be this one
    /// because it does not map it.  
    /// </summary>
    UNKNOWN = unchecked((int)0xFFFF0001)
  }
}

namespace ECMPlugin.Views.Enums
{
  /// <summary>
  /// Values 0x00 to 0x03 combine STATUS_ACTIVECODE (0x01) and STATUS_LOGGEDCODE (0x02) as bits, but 0x04 and above are
  /// separate states, so do not test them with bit masks.
  /// </summary>
  public enum CDLATAStatusCodes : int
  {
    /// <summary>
    /// Diagnostic is neither "Active" nor "Logged".
    /// </summary>
    STATUS_NOTACTIVECODE = 0x00,

    /// <summary>
    /// Conditions are currently met for a diagnostic or event.
    /// </summary>
    STATUS_ACTIVECODE = 0x01,

    /// <summary>
    /// Diagnostic or event has been "Active" but is currently inactive. "Active" has gone
    /// false and the MIL is Off.
    /// </summary>
    STATUS_LOGGEDCODE = 0x02,

    /// <summary>
    /// Diagnostic is both "Active" and "Logged"; this flag is applicable to regulated-
    /// emmissions-related diagnostic codes behaviour defined by CARB EMMEDS.
    /// </summary>
    STATUS_LOGGEDANDACTIVECODE = 0x03,

    /// <summary>
    /// An event for diagnostics support only is active.
    /// </summary>
    ActiveEvent = 0x04,

    /// <summary>
    /// Event is logged.
    /// </summary>
    PreviouslyActiveEvent = 0x05,

    /// <summary>
    /// Event is logged and currently active.
    /// </summary>
    ActiveLoggedEvent = 0x06,

    /// <summary>
    /// Event was detected and recognized and should be logged and inserted in queue
    /// immediately without a verify delay.
    /// </summary>
    Immediate = 0x07,

    /// <summary>
    /// Conditions are currently met for a diagnostic or event and the manufacturer has
    /// specified that the protection system should respond immediately.
    /// </summary>
    ImmediateActive = 0x08,

    /// <summary>
    /// Diagnostic or event has been "Active" but is currently inactive.
    /// </summary>
    ImmediateLogged = 0x09,

    /// <summary>
    /// Diagnostic is both "Active" and "Logged".
    /// </summary>
    ImmediateActiveLogged = 0x0A,

    previouslyActive = 0x0B,
    Pending = 0x0C,
    EvenNoLongerActive = 0x0D,
    STATUS_ANYCLEAREDCODE = 0x0E
  }//End Enum

  /// <summary>
  /// The explicit values are ints, so keep them unchanged when reordering.
  /// </summary>
  public enum DATALINK : int
  {
    /// <summary>
    /// CDL
    /// </summary>
    CDL = 0,

    /// <summary>
    /// ATA
    /// </summary>
    ATA = 1,

    /// <summary>
    /// J1939
    /// </summary>
    J1939 = 2,

    VDIAG = 3,
    ETHERNET = 4,
    CARB = 5,
    KWP2000 = 6,
    CDL2 = 7,
    NONE = 8
  }//End Enum

  public enum FPSMODE : int
  {
    /// <summary>
    /// The supporting system doesn't support FPS mode.
    /// </summary>
    NotSupported = 0,

    /// <summary>
    /// MANUAL mode with no errors. -> Operator property
    /// </summary>
    Manual = 1,

    /// <summary>
    /// AUTO mode with no errors. -> New feature activation, new cals issued
    /// </summary>
    Auto = 2,

    /// <summary>
    /// Error status; ErrorSeed == ErrorValidation == false. -> Communication fail, invalid state transition
    /// </summary>
    ErrorStatus = 5,

    /// <summary>
    /// Error seed; ErrorValidation == false. -> Incorrect seed length, invalid seed (Refer 4.8.4.2.6 of J1939-71)
    /// </summary>
    ErrorSeed = 3,

    /// <summary>
    /// Error validation. -> invalid exchanged seed/key value  and/or incorrect validation method (Refer 4.8.4.2.6 of J1939-71)
    /// </summary>
    ErrorValidation = 4,

    FPS = 6
  }//End Enum

  /// <summary>
  /// Unlike CDLATAStatusCodes, these values are bit combinations: Active 0x1, Logged 0x2, Pending
  /// 0x4 and Immediate 0x8. For example, 0xB is Active, Logged and Immediate.
  /// </summary>
  public enum J1939StatusCodes : int
  {
    /// <summary>
    /// Diagnostic is neither "Active" nor "Logged".
    /// </summary>
    None = 0x00000000,

    /// <summary>
    /// Lamp or event is turning on due to the condition for this diagnostic or
    /// event being met.
    /// </summary>
    Active = 0x00000001,

    /// <summary>
    /// Lamp was on due to this diagnostic or event having met the conditions for turning
    /// on and has turned off.
    /// </summary>
    Logged = 0x00000002,

    /// <summary>
    /// The MIL is "Active" and "Logged".
    /// </summary>
    ActiveLogged = 0x00000003,

    /// <summary>
    /// A diagnostic or event was detected and recognized and has been placed in a pending
    /// state for as long as that state holds the lamp would illuminate. (pending
    /// status occurs for qualified diagnostics support only.)
    /// </summary>
    Pending = 0x00000004,

    /// <summary>
    /// Lamp is currently on due to the diagnostic's present or ever having been in the
    /// "Pending" state for as long as the state holds the lamp illuminates.
    /// </summary>
    ActivePending = 0x00000005,

    /// <summary>
    /// Diagnostic or event was "Pending" and the lamp illuminated but has turned off.
    /// </summary>
    LoggedPending = 0x00000006,

    /// <summary>
    /// Diagnostic is "Active", "Logged" and went "Pending".
    /// </summary>
    ActiveLoggedPending = 0x00000007,

    /// <summary>
    /// Diagnostic or event was detected and recognized and should be logged and
    /// inserted in queue immediately without a verify delay.
    /// </summary>
    Immediate = 0x00000008,

    /// <summary>
    /// Diagnostic is currently active due to being in the "Immediate" state for as long
    /// as that state holds the lamp is on.
    /// </summary>
    ActiveImmediate = 0x00000009,

    /// <summary>
    /// Lamp was on due to this diagnostic or event being in the "Immediate" state and
    /// has turned off.
    /// </summary>
    LoggedImmediate = 0x0000000A,

    /// <summary>
    /// State is "Active", "Logged" and went "Immediate".
    /// </summary>
    ActiveLoggedImmediate = 0x0000000B,

    /// <summary>
    /// State is "Pending" and "Immediate"; it was "Immediate" first.
    /// </summary>
    PendingImmediate = 0x0000000C,

    /// <summary>
    /// State is "Active", "Pending" and "Immediate"; it was "Immediate" first.
    /// </summary>
    ActivePendingImmediate = 0x0000000D,

    /// <summary>
    /// State is "Logged", "Pending" and "Immediate"; it was "Immediate" first.
    /// </summary>
    LoggedPendingImmediate = 0x0000000E,

    /// <summary>
    /// State is "Active", "Logged", "Pending" and "Immediate"; it was "Immediate" first.
    /// </summary>
    ActiveLoggedPendingImmediate = 0x0000000F
  }//End Enum

  public enum LANGUAGE : int
  {
    English = 0,
    French = 1,
    Italian = 2,
    German = 3,
    Spanish = 4,
    Portuguese = 5,
    Japanese = 6,
    Danish = 7,
    ChineseS = 8,
    ChineseT = 9,
  }//End Enum

  /// <summary>
  /// The return value of ProcessMessage; ContinueProcessingMessage lets other views handle the same
  /// message.
  /// </summary>
  public enum MessageProcessingInstructions : int
  {
    ContinueProcessingMessage,
    StopProcessingThisMessage,
    MessageProcessingError,
    ReprocessMessage,
    None,
    PreventDefaultProcessing,
    SendResponse,
    DoNotSendResponse,
    Ignore
  }//End Enum

  /// <summary>
  /// None is 0; the data types start at 3.
  /// </summary>
  public enum QualifiedDataType : int
  {
    None = 0,
    MaximumPossibleValueCalibrations = 3,
    MinimumPossibleValueCalibrations = 4,
    NominalValue = 5,
    SetpointValue = 6,
    CalibrationValue = 7,
    MaximumActualValueMeasureCalculated = 8,
    MinimumActualValueMeasuredCalculated = 9,
    MinimumGraphValue = 10,
    MaximumGraphValue = 11
  }

  /// <summary>
  /// Implicit values from 0 (UNPRIVILAGED) up to 4 (SuperFactory), in increasing order, so inserting a
  /// member shifts the values that follow.
  /// </summary>
  public enum SECURITYLEVEL : int
  {
    UNPRIVILAGED,
    Level1,
    Level2,
    Level3,
    SuperFactory
  }//End Enum

  public enum SECURITYMODE : int
  {
    /// <summary>
    /// Prompt for security level thinking it will
    /// remain in that mode.
    /// </summary>
    LOCAL,

    /// <summary>
    /// Sends security code for customer always regardless of level setting.
    /// </summary>
    Level2_Only,

    /// <summary>
    /// Sends factory security code for all commands from CEF and better.
    /// </summary>
    Level3_Only,

    /// <summary>
    /// Tries factory and then customer for all commands from CEF and better.
    /// </summary>
    Level2_and_3
  }

  /// <summary>
  /// Starts at 1, so default(TESTCOMMAND) is 0, which is not a defined member.
  /// </summary>
  public enum TESTCOMMAND : int
  {
    TESTCOMMAND_PAUSE = 1,
    TESTCOMMAND_GOTOSTATE,
    TESTCOMMAND_COMMAND
  }//End Enum

  public enum UNITS : int
  {
    METRIC,
    ENGLISH,
    DEFAULT,
    UNFORMATTED_SIMULATION,
    COUNTS
  }//End Enum

}//End Namespace
