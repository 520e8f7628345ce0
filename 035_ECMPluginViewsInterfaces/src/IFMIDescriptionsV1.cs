namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to FMIDescriptions table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IFMIDescriptionsV1 : VersionedDataInterfaceV1<IFMIDescriptionsV1>
  {
    /// <summary>
    /// Together with FMI, this is the key of the description row.
    /// </summary>
    short AftermarketID
    {
      get;
      set;
    }

    byte FMI
    {
      get;
      set;
    }

    string FMIDescription
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
