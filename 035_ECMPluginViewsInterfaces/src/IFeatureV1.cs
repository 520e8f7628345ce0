namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Database interface to Features table this class should be used for all new software
  /// designs because this table often changes and each time it does the interface
  /// is updated with a new InterfaceClassVX where X is the table's version number.
  /// </summary>
  public interface IFeatureV1
  {
    /// <summary>
    /// Together with FeatureID, this is the only data kept for a feature.
    /// </summary>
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
  }//End Interface

}//End NameSpace
