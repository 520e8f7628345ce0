using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to PIDDescriptions table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IPIDDescriptionV1
  {
    UInt32 PIDTag
    {
      get;
      set;
    }

    string Description
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
