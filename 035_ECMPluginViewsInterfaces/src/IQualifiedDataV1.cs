using System;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// One block of qualified data, tagged with its QualifiedDataType.
  /// </summary>
  public interface IQualifiedDataV1 : VersionedDataInterfaceV1<IQualifiedDataV1>
  {
    /// <summary>
    /// Peice of qualified data which is an actual byte array.
    /// </summary>
    IByteDataV1 Data
    {
      get;
      set;
    }

    /// <summary>
    /// Type of qualified data this class encapsulates.
    /// </summary>
    QualifiedDataType DataType
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
