using System;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to the software application's ECM Table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IApplicationECMV1 : VersionedDataInterfaceV1<IApplicationECMV1>
  {
    /// <summary>
    /// Together with ECMTag, this links an application to an ECM on a given data link.
    /// </summary>
    int ApplicationID
    {
      get;
      set;
    }

    /// <summary>
    /// 64-bit, while IPluginDatabaseInterfaceV1.GetECMTagAttributes takes a 32-bit ECMTag, so
    /// values above UInt32.MaxValue cannot be passed there without a narrowing cast.
    /// </summary>
    UInt64 ECMTag
    {
      get;
      set;
    }

    DATALINK Datalink
    {
      get;
      set;
    }

    int SimulationNode
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
