using ECMPlugin.Views.CDLCommandCodes;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Interface to CDL Message Class.
  /// </summary>
  public interface ICDLMessageV1 : IDataLinkMessageV1
  {
    /// <summary>
    /// This is the CDL command code enumeration, not the ATA or J1939 one with the same name.
    /// </summary>
    CommandCodes CommandCode
    {
      get;
    }

    /// <summary>
    /// An int here, while IPIDAttributeV1.TattleTale is a bool flag.
    /// </summary>
    int TattleTale
    {
      get;
      set;
    }
  }//End Interface

}//End Namespace
