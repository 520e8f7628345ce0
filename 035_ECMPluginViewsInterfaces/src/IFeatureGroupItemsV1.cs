using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to FeatureGroupItems table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IFeatureGroupItemsV1
  {
    string FeatureTag
    {
      get;
      set;
    }

    short FeatureID
    {
      get;
      set;
    }

    /// <summary>
    /// Step numbers match the StepNumber argument of ITestCommandV1.
    /// </summary>
    short StepNumber
    {
      get;
      set;
    }

    UInt32 ItemTag
    {
      get;
      set;
    }

    short ECMType
    {
      get;
      set;
    }

    short OrderTag
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
