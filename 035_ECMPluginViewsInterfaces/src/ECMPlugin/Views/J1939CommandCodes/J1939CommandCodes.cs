using System;

namespace ECMPlugin.Views.J1939CommandCodes
{
  /// <summary>
  /// Values must fit an int, so UNDEFINED uses an unchecked cast.
  /// </summary>
  public enum CommandCodes
  {
    READ = 0x01,
    READ_EXTENDED = 0x80,
    WRITE_EXTENDED = 0x81,
    RELAY_EXTENDED = 0x82,
    ProprietaryWriteResponse = 0x83,
    READ_EXTENDED_FULL_LENGTH = 0x96,
    QualifiedReadDataResponse = 0x97,
    /// <summary>
    /// Larger than one byte, unlike the other command codes.
    /// </summary>
    ProprietaryAck = 0xF004,

    /// <summary>
    /// If the message is for the Protocol layer then its command code will be this one
    /// because it does not map it.  It has the same value as the CDL UNKNOWN command code.
    /// </summary>
    UNDEFINED = unchecked((int)0xFFFF0001)
  }//End Enum
}

namespace ECMPlugin.Views.J1939PGNs
{
  /// <summary>
  /// Each PGN value is written in hexadecimal; the comment gives the decimal form, for example
  /// 0xEF00 = 61184.
  /// </summary>
  public enum PGN : UInt32
  {
    /// <summary>
    /// J1939 proprietary data structure (PGN 61184);contains proprietary read and
    /// write commands as per J1939 specifications
    /// </summary>
    PDU1UnKnown = 0x00EF00u,

    /// <summary>
    /// J1939 name (PGN 60928)
    /// </summary>
    J1939_PGN_NAME = 0x00EE00u,

    /// <summary>
    /// J1939 read request (PGN 59904)
    /// </summary>
    J1939_PGN_READ_REQUEST = 0x00EA00u,

    /// <summary>
    /// J1939 transport protocol connection management message (PGN 60416)
    /// </summary>
    J1939_PGN_TRANSPORT_MANAGE = 0x00EC00u,

    /// <summary>
    /// J1939 transport protocol data transfer message (PGN 60160)
    /// </summary>
    J1939_PGN_TRANSPORT_DATA = 0x00EB00u,

    /// <summary>
    /// J1939 acknowledgment message (PGN 59392)
    /// </summary>
    J1939_PGN_ACKNOWLEDGE = 0x00E800u,

    /// <summary>
    /// J1939 active diagnostic trouble codes (PGN 65226)
    /// </summary>
    J1939_PGN_DM1 = 0x00FECAU,

    /// <summary>
    /// J1939 memory access request (PGN 55552)
    /// </summary>
    J1939_PGN_DM14_MAP_REQUEST = 0x00D900u,

    /// <summary>
    /// J1939 memory access response (PGN 55296)
    /// </summary>
    J1939_PGN_DM15_MAP_RESPONSE = 0x00D800u,

    /// <summary>
    /// J1939 memory access data (PGN 55040)
    /// </summary>
    J1939_PGN_DM16_MAP_DATA_TRANSFER = 0x00D700u,

    /// <summary>
    /// J1939 stop broadcast message and start broadcast message (PGN 57088)
    /// </summary>
    J1939_PGN_DM13 = 0x00DF00u,
  }//end enum
}

namespace ECMPlugin.Views.J1939Codes
{
  /// <summary>
  /// A ushort enum, so values are limited to 16 bits.
  /// </summary>
  public enum J1939ProprietaryAckCodes : ushort
  {
    /// <summary>
    /// Success message successfully written.
    /// </summary>
    SuccessfulWrite = 0x0001,

    /// <summary>
    /// Failure message was unable to be written into memory.
    /// </summary>
    UnsuccessfulWrite = 0x0002,

    /// <summary>
    /// Read not supported for IndexID block requested.
    /// </summary>
    ReadNotSupportedforCatExtID = 0x0003,

    /// <summary>
    /// Write not supported for IndexID block requested.
    /// </summary>
    WriteNotSupportedforCatExtID = 0x0004,

    /// <summary>
    /// Cannot respond, retry.
    /// </summary>
    CannotRespondRetryLater = 0x0005,

    /// <summary>
    /// Cannot respond, do not retry.
    /// </summary>
    CannotRespondDoNotRetry = 0x0006,

    /// <summary>
    /// Inufficient secrity access not available.
    /// </summary>
    InsufficientSecurity = 0x0007,

    /// <summary>
    /// IndexID block not supported.
    /// </summary>
    UnsupportedCatExtID = 0x0008,

    /// <summary>
    /// Write was successful but server had to modify the data.
    /// </summary>
    AdjustedWrite = 0x0009,

    /// <summary>
    /// Conflicting settings for input/output block.
    /// </summary>
    IOConfigurationConflict = 0x000A
  }//End Enum

  /// <summary>
  /// Fixed top two bits of the second byte of the event-diagnostic version reply.
  /// </summary>
  public enum J1939CodesVersionBits : byte
  {
    J1939CodesVersionSecondByteFirst2Bits = 0xC0
  }

  /// <summary>
  /// J1939 event-diagnostic PIDs (Common.PIDDefinitions J1939_PID_EVENT_DIAG_*).
  /// </summary>
  public enum J1939PIDs : ushort
  {
    Version = 0xF010,
    UpdateRate = 0xF011,
    DiagRequest = 0xF012,
    EventRequest = 0xF013,
    ClearRequest = 0xF014,
    ClearResponse = 0xF015
  }
}

namespace ECMPlugin.Views.CDLCodes
{
  /// <summary>
  /// CDL event-diagnostic PIDs (Common.PIDDefinitions CDL_PID_EVENT_DIAG_*).
  /// </summary>
  public enum DMPIDs : ushort
  {
    DM_PID_Version = 0xF5DF,
    DM_PID_SetUpdateRate = 0xF62A,
    DM_PID_DiagRequest = 0xFA0D,
    DM_PID_EventRequest = 0xFA0E,
    DM_PID_ClearRequest = 0xFC78,
    DM_PID_ClearResponse = 0xFC79
  }
}
