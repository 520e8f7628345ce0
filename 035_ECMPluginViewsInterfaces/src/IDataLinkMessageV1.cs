using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// Interface to the data link message classes.
  /// </summary>
  public interface IDataLinkMessageV1 : VersionedDataInterfaceV1<IDataLinkMessageV1>
  {
    /// <summary>
    /// The IsRead, IsWrite and IsEncrypted flags are read-only and come from the message's command
    /// code.
    /// </summary>
    bool IsReadRequest
    {
      get;
    }

    bool IsWriteRequest
    {
      get;
    }

    bool IsEncryptedRequest
    {
      get;
    }

    /// <summary>
    /// Returns the 8-bit source address from the message.
    /// </summary>
    byte SourceAddress
    {
      get;
      set;
    }

    /// <summary>
    /// Returns the 8-bit destination address from the message.
    /// </summary>
    byte DestinationAddress
    {
      get;
      set;
    }

    /// <summary>
    /// Where the source iformation is in the message index0 based; it can be -1 If the source
    /// information is only contained in the class.
    /// </summary>
    int SourceIndex
    {
      get;
    }

    /// <summary>
    /// Where destination information is stored in the message index0 based; it can be -1
    /// If the destination information is not in the message.
    /// </summary>
    int DestinationIndex
    {
      get;
    }

    /// <summary>
    /// Specifically an indicator that returns true if it is a J1939 proprietary message.
    /// </summary>
    bool IsProprietary
    {
      get;
    }

    /// <summary>
    /// Returns the list of PIDs contained in the message.
    /// </summary>
    List<IPIDBaseV1> GetPIDDataList();

    /// <summary>
    /// Replaces the PID list that GetPIDDataList returns.
    /// </summary>
    void SetPIDDataList(List<IPIDBaseV1> PIDList);

    /// <summary>
    /// This member function is not always needed but is there if it is desired to have a class
    /// register a new message with a boolean so it will not reprocess it already processed.
    /// </summary>
    bool HasBeenProcessed
    {
      get;
      set;
    }

    /// <summary>
    /// Creates the response message for this message.
    /// </summary>
    IDataLinkMessageV1 CreateResponseMessage();

    /// <summary>
    /// Returns the message as a byte array.
    /// </summary>
    byte[] ToArray();

    /// <summary>
    /// Returns the total length of the message.
    /// </summary>
    int Count
    {
      get;
    }

    /// <summary>
    /// This is the data link that decides which command code enumeration applies to the message.
    /// </summary>
    DATALINK DataLink
    {
      get;
    }

    /// <summary>
    /// This is the byte data for the message and allows the caller to directly inspect and
    /// extract data from the message.
    /// </summary>
    IByteDataV1 RawData
    {
      get;
    }

    //Read Only! -> Please use PIDData[n] wirte funtion
    IPIDBaseV1 PIDData
    {
      get;
    }

    //Set PID Value! -> Please use PIDData[n] for PID value
    UInt64 PID
    {
      get;
      set;
    }

  }//End Interface

}//End NameSpace
