namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to SPNDescriptions table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface ISPNDescriptionsV1
  {
    short AftermarketID
    {
      get;
      set;
    }

    /// <summary>
    /// Together with AftermarketID, this is the key of the description row.
    /// </summary>
    int SPN
    {
      get;
      set;
    }

    string SPNDescription
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
