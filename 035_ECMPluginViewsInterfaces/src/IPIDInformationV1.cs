using System.Collections.Generic;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Only one type is defined, so PIDType currently always names the J1939 proprietary
  /// acknowledgement.
  /// </summary>
  public enum PIDInformationTypes
  {
    J1939ProprietaryAck,
  }

  public interface IPIDInformationV1 : VersionedDataInterfaceV1<IPIDInformationV1>
  {
    /// <summary>
    /// Transmission protocol the PIDInformation is arriving as; with J1939 the PGN and data
    /// differ, it is not merely a different command code with the same PGN.
    /// </summary>
    PIDInformationTypes PIDType { get; }
    bool IsSuccess();
    List<byte> GetCode();
    int CodeDataLength
    {
      get;
    }
  }
}
