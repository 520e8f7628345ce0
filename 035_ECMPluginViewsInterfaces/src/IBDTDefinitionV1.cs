namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to BDTDefinitions table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IBDTDefinitionV1 : VersionedDataInterfaceV1<IBDTDefinitionV1>
  {
    /// <summary>
    /// BDTID is a string key, while IBDTFileV1 uses an integer BlockID.
    /// </summary>
    string BDTID
    {
      get;
      set;
    }

    string Definition
    {
      get;
      set;
    }
  }//End Interface

}//End NameSpace
