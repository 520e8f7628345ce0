using System;
using System.Collections.Generic;

namespace ECMPlugin.Views.Interfaces
{
  /// <summary>
  /// A byte list that also holds named variables, each covering an Index and Count range of the
  /// same bytes.
  /// </summary>
  public interface IByteDataV1 : IList<byte>, VersionedDataInterfaceV1<IByteDataV1>
  {
    void AddRange(byte[] Data);
    void AddRange(List<byte> Data);
    void AddRange(string Data);
    void RemoveRange(int Index, int Count);
    void InsertRange(int index, IEnumerable<byte> collection);
    void InsertRange(int index, string Data);
    string GetStringAt(int Index, int Count);
    List<byte> GetRange(int Index, int Count);
    List<byte> GetAllData();
    byte[] ToArray();

    //==== Added to support Variables ===
    IByteDataV1 this[string VariableName]
    {
      get;
    }

    byte GetByte(int Index);
    UInt16 GetWORD(int Index);
    UInt32 GetDWORD(int Index);
    UInt64 GetQWORD(int Index);
    /// <summary>
    /// The overloads without LSBFirst leave the byte order to the implementation, so pass it
    /// explicitly when the byte order matters.
    /// </summary>
    UInt16 GetWORD(int Index, bool LSBFirst);
    UInt32 GetDWORD(int Index, bool LSBFirst);
    UInt64 GetQWORD(int Index, bool LSBFirst);
    IByteDataV1 AddVariable(string VariableName, int Index, int Count);
    IByteDataV1 GetVariable(string VariableName, out int Index, out int Count);
    void RemoveVariable(string VariableName);
    void ClearVariables();
    bool ContainsVariable(string VariableName);
    List<string> GetVariableNames();
    //===================================

    /// <summary>
    /// Copies all bytes of this object into the array.
    /// </summary>
    /// <param name="array"></param>
    void CopyTo(byte[] array);

    /// <summary>
    /// Adding this variation for copying from and to buffers not starting at the front.
    /// Allows the plug-ins developer to copy from a middle point of this object into
    /// the array starting at the given array index.
    /// </summary>
    /// <param name="index">Index for this object to start copying from.</param>
    /// <param name="array">Byte array to fill.</param>
    /// <param name="arrayIndex">Starting index in byte array to start copy at.</param>
    /// <param name="count">Ammount of Bytes to copy starting at Index</param>
    void CopyTo(int index, byte[] array, int arrayIndex, int count);
  }//End Interface

}//End NameSpace
