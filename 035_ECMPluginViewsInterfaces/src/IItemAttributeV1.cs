using System;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to ItemAttributes table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IItemAttributeV1
  {
    /// <summary>
    /// ItemTag and ItemID together identify an item; the pair is the lookup in
    /// GetItemAttributesFromItemAndID.
    /// </summary>
    UInt32 ItemTag
    {
      get;
      set;
    }

    UInt16 ItemID
    {
      get;
      set;
    }

    /// <summary>
    /// UInt32, while the database lookups take a UInt64 PIDTag.
    /// </summary>
    UInt32 PIDTag
    {
      get;
      set;
    }

    string CustomString
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
