using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to FeatureAttrs table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IFeatureAttrsV1
  {
    /// <summary>
    /// The string key used by GetFeatureAttr and GetFeatureGroupItems.
    /// </summary>
    string FeatureTag
    {
      get;
      set;
    }

    /// <summary>
    /// A UInt16 here, while IFeatureV1 and IFeatureGroupItemsV1 declare FeatureID as short, so
    /// values above 32767 do not convert between them.
    /// </summary>
    UInt16 FeatureID
    {
      get;
      set;
    }

    short CalDiagID
    {
      get;
      set;
    }

    short NumCalSteps
    {
      get;
      set;
    }
  }//End Interface

}//End Namespace
