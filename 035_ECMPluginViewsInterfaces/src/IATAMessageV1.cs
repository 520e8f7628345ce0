using ECMPlugin.Views.ATACommandCodes;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Interface to ATA Message Class.
  /// </summary>
  public interface IATAMessageV1: IDataLinkMessageV1
  {
    /// <summary>
    /// This is the ATA command code enumeration, not the CDL or J1939 one with the same name.
    /// </summary>
    CommandCodes CommandCode
    {
      get;
    }

    byte Key
    {
      get;
    }

  }//End Interface

}//End InterFace
