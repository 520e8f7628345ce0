/*
 * Contract for one PID value: its identifier, its bytes as IByteDataV1, override and
 * qualified-data parts, and methods to convert those bytes to or from a double. The double
 * conversions take an IPIDAttributeV1 and a UNITS choice; other overloads replace the bytes from
 * an array, list or string with a byte-order flag. Messages expose these through GetPIDDataList,
 * and the database stores them and raises change events by PID tag.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Enums;

namespace ECMPlugin.Views.Interfaces
{
  public interface IPIDBaseV1 : VersionedDataInterfaceV1<IPIDBaseV1>
  {
    UInt64 PID
    {
      get;
    }

    IByteDataV1 PIDData
    {
      get;
      set;
    }

    void CopyDataOnly( IPIDBaseV1 ToCopy );

    bool DefaultData
    {
      get;
      set;
    }

    bool Overridden
    {
      get;
      set;
    }

    List<IQualifiedDataV1> QualifiedData
    {
      get;
      set;
    }

    IByteDataV1 OverriddenData
    {
      get;
    }

    int PIDSize
    {
      get;
    }

    /// <summary>
    /// The converted value comes back through an out parameter; the attribute supplies ScaleFactor
    /// and DataOffset alongside the LSBFirst flag.
    /// </summary>
    void ExtractData( IPIDAttributeV1 PIDAttribute, UNITS UnitsToConvert, out double ExtractedValue );

    void UpdateData( double Data, IPIDAttributeV1 PIDAttribute, UNITS ValueInUnits );

    void UpdateData( byte[] Data, bool LSBFirst );

    void UpdateData( List<byte> Data, bool LSBFirst );

    void UpdateData( string Data, bool LSBFirst );

    byte this[int Index]
    {
      get;
      set;
    }

    List<byte> GetAt( uint Index, uint Count );

    string GetStringAt( uint Index, uint Count );

    List<byte> GetPIDList( bool LSBFirst );

    int DataLength
    {
      get;
    }

    IPIDInformationV1 PIDInformation
    {
      get;
      set;
    }

    int TattleTale
    {
      get;
      set;
    }

    List<byte> GetAllData();

    void ClearData();

    void Insert( int Index, byte Data );

    void Add( byte Data );

    void AddRange( byte[] Data );

    void AddRange( List<byte> Data );

    void RemoveAt( int Index );

    void RemoveRange( int Index, int Count );
  }//End Interface

}//End NameSpace
