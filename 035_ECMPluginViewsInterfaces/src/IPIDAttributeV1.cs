using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to PIDAttributes table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IPIDAttributeV1
  {
    /// <summary>
    /// Scaling, security and range metadata for one PID, as returned by GetPIDAttributes.
    /// </summary>
    UInt32 PIDTag
    {
      get;
      set;
    }

    short MaxDataLength
    {
      get;
      set;
    }

    bool Signed
    {
      get;
      set;
    }

    bool Metric
    {
      get;
      set;
    }

    short UpdateRate
    {
      get;
      set;
    }

    short ReadSecurityLevel
    {
      get;
      set;
    }

    short WriteSecurityLevel
    {
      get;
      set;
    }

    /// <summary>
    /// The Unit scale factor and offset are kept alongside ScaleFactor and DataOffset; the latter
    /// two are the ones to use for either unit system.
    /// </summary>
    double UnitScaleFactor
    {
      get;
      set;
    }

    double UnitOffset
    {
      get;
      set;
    }

    /// <summary>
    /// Use this property to scale the data despite whether it is ECMPlugin.Views.Enums.UNITS.METRIC or ECMPlugin.Views.Enums.UNITS.ENGLISH
    /// </summary>
    double ScaleFactor
    {
      get;
      set;
    }

    /// <summary>
    /// Use this property get the offset despite whether it is ECMPlugin.Views.Enums.UNITS.METRIC or ECMPlugin.Views.Enums.UNITS.ENGLISH
    /// </summary>
    double DataOffset
    {
      get;
      set;
    }

    bool TattleTale
    {
      get;
      set;
    }

    bool Encryption
    {
      get;
      set;
    }

    int WriteMinValue
    {
      get;
      set;
    }

    int WriteMaxValue
    {
      get;
      set;
    }

    int GraphMinValue
    {
      get;
      set;
    }

    int GraphMaxValue
    {
      get;
      set;
    }

    int DefaultGraphMinValue
    {
      get;
      set;
    }

    int DefaultGraphMaxValue
    {
      get;
      set;
    }

    bool Override
    {
      get;
      set;
    }

    /// <summary>
    /// Byte order of the PID's raw data; pass it to the UpdateData and GetPIDList overloads that
    /// take LSBFirst.
    /// </summary>
    bool LSBFirst
    {
      get;
      set;
    }

    bool FaultIDFlag
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
