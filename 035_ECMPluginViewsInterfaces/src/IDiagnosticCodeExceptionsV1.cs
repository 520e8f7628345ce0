namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to DiagnosticCodeExceptions table this class should be used for all new
  /// software designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IDiagnosticCodeExceptionsV1
  {
    /// <summary>
    /// The AftermarketID, CID and FMI fields together identify an exception row.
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

    byte FMI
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
