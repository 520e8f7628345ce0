using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to EventHistogramData table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IEventHistogramDataV1 : VersionedDataInterfaceV1<IEventHistogramDataV1>
  {
    /// <summary>
    /// Each row pairs a Range bucket with a byte Occurrence count, which limits the count to 255.
    /// </summary>
    UInt16 Range
    {
      get;
      set;
    }

    byte Occurrence
    {
      get;
      set;
    }
  }//End Interface


}//End NameSpace
