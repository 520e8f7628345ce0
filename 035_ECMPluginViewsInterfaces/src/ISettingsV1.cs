/*
 * Per-session settings given to a plug-in at Initialize. They cover the data link, device,
 * security level and mode, and which diagnostic, event, SPN, description and data-group features
 * are supported. They also hold sequence numbers, the update rate, and flags for heartbeat,
 * response splitting, dropped table messages and saving PID writes. Instance alone has no setter.
 * Three events report changes to the data link, device ID and security level, each carrying the
 * new value in CSettingsChangeEventArgsV1.
 */
using System;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Inteface to Settings class.
  /// </summary>
  public interface ISettingsV1
  {
    int Instance
    {
      get;
    }

    DATALINK DataLink
    {
      get;
      set;
    }

    UInt64 DeviceID
    {
      get;
      set;
    }

    /// <summary>
    /// SECURITYLEVEL values rise from UNPRIVILAGED (0) to SuperFactory (4), so a comparison such as
    /// &gt;= Level2 follows the declared order.
    /// </summary>
    SECURITYLEVEL SecurityLevel
    {
      get;
      set;
    }

    SECURITYMODE SecurityMode
    {
      get;
      set;
    }

    bool SupportCDLEventDiagProtocol
    {
      get;
      set;
    }

    int EventSystemVersionLevel
    {
      get;
      set;
    }

    bool DiagnosticCodesSupported
    {
      get;
      set;
    }

    bool EventCodesSupported
    {
      get;
      set;
    }

    bool J1939SPNCodesSupported
    {
      get;
      set;
    }

    int UpdateRate
    {
      get;
      set;
    }

    bool HeartbeatMessagesEnabled
    {
      get;
      set;
    }
    
    int DiagnosticSequenceNumber
    {
      get;
      set;
    }
    
    int EventSequenceNumber
    {
      get;
      set;
    }
    
    bool DropTableMessages
    {
      get;
      set;
    }
    
    bool DescriptionsSupported
    {
      get;
      set;
    }
    
    bool DataGroupsSupported
    {
      get;
      set;
    }

    bool OptionalDataGroupsSupported
    {
      get;
      set;
    }

    bool DataEventGroup1Supported
    {
      get;
      set;
    }
    
    bool ActiveDataGroupSupported
    {
      get;
      set;
    }
    
    bool RespondInMultipleMessages
    {
      get;
      set;
    }
    
    bool SavePIDWritesInDatabase
    {
      get;
      set;
    }
    
    bool AutoIncrementStepAfterStartCommand
    {
      get;
      set;
    }
    
    /// <summary>
    /// These are the only change events declared here; no event is declared for any other property.
    /// </summary>
    event EventHandler<CSettingsChangeEventArgsV1<DATALINK>> DataLinkChanged;
    event EventHandler<CSettingsChangeEventArgsV1<UInt64>> DeviceIDChanged;
    event EventHandler<CSettingsChangeEventArgsV1<SECURITYLEVEL>> SecurityLevelChanged;
  }//End Interface

}//End NameSpace
