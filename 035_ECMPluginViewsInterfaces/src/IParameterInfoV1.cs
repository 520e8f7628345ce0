using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to ParameterInfo table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IParameterInfoV1
  {
    UInt32 PIDTag
    {
      get;
      set;
    }

    UInt32 PGNTag
    {
      get;
      set;
    }

    short DataStartBit
    {
      get;
      set;
    }

    short DataBitLength
    {
      get;
      set;
    }

    /// <summary>
    /// DataStartBit and DataBitLength locate the parameter in bits within the PGN data.
    /// </summary>
    short SegmentNumber
    {
      get;
      set;
    }

    /// <summary>
    /// int == -1 : Invalid value
    /// </summary>
    Int32 ParameterNumber
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
