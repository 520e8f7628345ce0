using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to ECMTagAttributes table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IECMTagAttributeV1
  {
    /// <summary>
    /// 64-bit here, while GetECMTagAttributes takes a UInt32, so the full value cannot be used for
    /// lookup.
    /// </summary>
    UInt64 ECMTag
    {
      get;
      set;
    }

    UInt16 FeatureNode
    {
      get;
      set;
    }

    UInt16 ItemNode
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
