namespace ECMPlugin.Views.Interfaces
{

  /// <summary>
  /// Database interface to the applications table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the tables version number.
  /// </summary>
  public interface IApplicationV1 : VersionedDataInterfaceV1<IApplicationV1>
  {
    /// <summary>
    /// Identifier shared with IApplicationECMV1.ApplicationID.
    /// </summary>
    int ApplicationID
    {
      get;
      set;
    }

    string Name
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

}// End NameSpace
