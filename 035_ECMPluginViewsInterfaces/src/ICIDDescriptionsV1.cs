namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to CIDDescriptions table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface ICIDDescriptionsV1 : VersionedDataInterfaceV1<ICIDDescriptionsV1>
  {
    /// <summary>
    /// Together with CID, this forms the key of a description row.
    /// </summary>
    short AftermarketID
    {
      get;
      set;
    }

    int CID
    {
      get;
      set;
    }

    string CIDDescription
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
