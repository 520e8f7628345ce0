using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to DiagnosticCodes table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IDiagnosticCodesV1 : VersionedDataInterfaceV1<IDiagnosticCodesV1>
  {
    /// <summary>
    /// Holds description objects rather than raw numbers; SetDiagnosticCodes takes the raw CID and
    /// FMI values instead.
    /// </summary>
    ICIDDescriptionsV1 CID
    {
      get;
      set;
    }

    IFMIDescriptionsV1 FMI
    {
      get;
      set;
    }

    /// <summary>
    /// Status is stored as an int; the matching codes are in CDLATAStatusCodes or J1939StatusCodes,
    /// depending on the data link.
    /// </summary>
    int Status
    {
      get;
      set;
    }

    int Count
    {
      get;
      set;
    }

    int First
    {
      get;
      set;
    }

    int Last
    {
      get;
      set;
    }

    SECURITYLEVEL SecurityLevel
    {
      get;
      set;
    }

    DateTime RTCFirst
    {
      get;
      set;
    }

    DateTime RTCSecond
    {
      get;
      set;
    }

    int ActivationTime
    {
      get;
      set;
    }

    List<IEventHistogramDataV1> HistogramData
    {
      get;
      set;
    }

    /// <summary>
    /// Returns false instead of throwing when the XML cannot be used for HistogramData.
    /// </summary>
    bool TrySetHistogramData( string XMLData );
  }//End Interface

}//End NameSpace
