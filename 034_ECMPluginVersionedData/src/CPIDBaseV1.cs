/*
 * Holds a one-byte identifier with its data bytes and converts between raw bytes and scaled
 * values. The GetPID factories choose a subclass by byte count, and the extended and sublisted
 * subclasses stack more identifier bytes above BasePID. ExtractData and UpdateData(double) are
 * inverses: one reads up to MaxDataLength bytes and applies sign, offset, scale and units, and the
 * other undoes those steps and writes the bytes back. Copying goes through the virtual Copy, so
 * subclass copy constructors reach their own overrides. The Overridden flag keeps a snapshot of
 * the data while it is set.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Globalization;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
  [Serializable()]
  public class CPIDBaseV1 : IPIDBaseV1, VersionedDataInterfaceV1<IPIDBaseV1>
  {
    private byte m_BasePID;
    /// <summary>
    /// Starts empty so Add, UpdateData and ToString work before any data is set; copying replaces
    /// it with a copy of the source's data.
    /// </summary>
    private IByteDataV1 m_Data = new CByteDataV1();
    /// <summary>
    /// True until a caller or a copy sets it otherwise; nothing here derives it from the data.
    /// </summary>
    private bool m_DefaultData = true;
    private List<IQualifiedDataV1> m_QualifiedData = new List<IQualifiedDataV1>();
    private IByteDataV1 m_OverriddenData;
    private IPIDInformationV1 m_PIDInformation;
    private int m_TattleTale;
    private bool m_Overridden;

    public CPIDBaseV1(byte PID)
    {
      m_BasePID = PID;
    }

    public CPIDBaseV1(byte PID, byte Data)
    {
      m_BasePID = PID;
      m_Data.Add(Data);
    }

    /// <summary>
    /// Field initialisers run before this body, and the virtual Copy then dispatches to the most
    /// derived override, which also fills the higher identifier bytes; that is why subclass copy
    /// constructors have empty bodies.
    /// </summary>
    public CPIDBaseV1(CPIDBaseV1 ToCopy)
    {
      Copy(ToCopy);
    }

    public CPIDBaseV1(IPIDBaseV1 ToCopy)
    {
      Copy(ToCopy);
    }

    public virtual void Copy(out IPIDBaseV1 ToCopy)
    {
      ToCopy = new CPIDBaseV1(this);
    }

    /// <summary>
    /// Copies everything but the identifier. Each nested object is duplicated through its own
    /// Copy(out), and PIDInformation and OverriddenData are cleared first so a source without them
    /// leaves this instance without them too.
    /// </summary>
    public void CopyDataOnly(IPIDBaseV1 ToCopy)
    {
      IQualifiedDataV1 fAux;

      ToCopy.PIDData.Copy(out m_Data);
      m_TattleTale = ToCopy.TattleTale;

      m_DefaultData = ToCopy.DefaultData;
      
      m_Overridden = ToCopy.Overridden;
      m_QualifiedData = new List<IQualifiedDataV1>(ToCopy.QualifiedData.Count);

      PIDInformation = null;
      m_OverriddenData = null;

      if (ToCopy.OverriddenData != null)
        ToCopy.OverriddenData.Copy(out m_OverriddenData);

      foreach (IQualifiedDataV1 stAux in ToCopy.QualifiedData)
      {
        stAux.Copy(out fAux);
        m_QualifiedData.Add(fAux);
      }

      if (ToCopy.PIDInformation != null)
        ToCopy.PIDInformation.Copy(out m_PIDInformation);
    }

    public virtual void Copy(IPIDBaseV1 ToCopy)
    {
      // Only the lowest byte of the source's full identifier is kept here, e.g. 0xF541 gives 0x41;
      // subclass overrides take the higher bytes.
      m_BasePID = (byte)ToCopy.PID;
      CopyDataOnly(ToCopy);
    }

    public bool DefaultData
    {
      get
      {
        return m_DefaultData;
      }
      set
      {
        m_DefaultData = value;
      }
    }

    /// <summary>
    /// Setting true stores a copy of the current data in OverriddenData, replacing any earlier
    /// copy; setting false hands that copy to m_Data.Copy and drops it, and does nothing further if
    /// none was stored.
    /// </summary>
    public bool Overridden 
    { 
      get 
      { 
        return m_Overridden; 
      }
      set
      {
        m_Overridden = value;

        if (value)
        {
          m_Data.Copy(out m_OverriddenData);
        }
        else
        {
          if (m_OverriddenData != null)
          {
            m_Data.Copy(m_OverriddenData);
            m_OverriddenData = null;
          }
        }
      }
    }

    public IByteDataV1 OverriddenData 
    { 
      get 
      { 
        return m_OverriddenData; 
      }
    }

    public List<IQualifiedDataV1> QualifiedData 
    { 
      get 
      {
        return m_QualifiedData;
      }
      set
      {
        m_QualifiedData = value;
      }
    }


    public IByteDataV1 PIDData
    {
      get
      {
        return m_Data;
      }
      set
      {
        m_Data = value;
      }
    }

    /// <summary>
    /// Walks the eight bytes from most significant down, skipping leading zero bytes, so fSize
    /// counts the significant bytes. E.g. 0xF541 gives {F5, 41}, fSize 2 and an extended identifier
    /// 0xF541; 0x01F541 gives three bytes, padded to {00, 01, F5, 41}, and a sublisted identifier
    /// with base 0x0001 and PID 0xF541.
    /// </summary>
    public static IPIDBaseV1 GetPID(ulong PID)
    {
      List<byte> fPIDAttribute = new List<byte>();
      byte fVal = 0;
      IPIDBaseV1 fRetVal = null;
      int fSize = 0;
      int fNewSize = 0;

      for (int i = 7; i >= 0; i--)
      {
        fVal = (byte)(PID >> 8 * i);
        if (fSize > 0 || fVal > 0)
        {
          fPIDAttribute.Add(fVal);
          fSize++;
        }
      }

      // Padding to fNewSize goes in front of the significant bytes, so the value is kept; for
      // example 0x30000F541 becomes {00, 00, 00, 03, 00, 00, F5, 41}, a qualified identifier.
      if (fSize >= 5)   // Qualified
        fNewSize = 8;
      else if (fSize >= 3) // Sublisted 2-byte
        fNewSize = 4;
      else if (fSize >= 2)  // Extended
        fNewSize = 2;
      else    // Base
        fNewSize = 1;

      for (int i = fSize; i < fNewSize; i++)
        fPIDAttribute.Insert(0, 0);

      // A count of 0 is padded to one zero byte and gives base identifier 0.
      switch (fNewSize)
      {
        case 8:
          fRetVal = new CQualifiedPIDV1((ushort)((fPIDAttribute[0] << 8) | fPIDAttribute[1]),
                  (ushort)((fPIDAttribute[2] << 8) | fPIDAttribute[3]),
                  (ushort)((fPIDAttribute[4] << 8) | fPIDAttribute[5]),
                  (ushort)((fPIDAttribute[6] << 8) | fPIDAttribute[7]));
          break;
        case 4:
          fRetVal = new CSublistedPIDV1((ushort)((fPIDAttribute[0] << 8) | fPIDAttribute[1]),
                  (ushort)((fPIDAttribute[2] << 8) | fPIDAttribute[3]));
          break;
        case 3:
          fRetVal = new CSublistedPIDV1((ushort)(fPIDAttribute[0]), (ushort)((fPIDAttribute[1] << 8) | fPIDAttribute[2]));
          break;
        case 2:
          fRetVal = new CExtendedPIDV1((ushort)((fPIDAttribute[0] << 8) | fPIDAttribute[1]));
          break;
        default:
          fRetVal = new CPIDBaseV1((byte)fPIDAttribute[0]);
          break;
      }

      return fRetVal;
    }

    /// <summary>
    /// Accepts an optional 0x or 0X prefix and pads an odd digit count with a leading zero, then
    /// parses two hex digits per byte; a pair that is not hex stops parsing and the method returns
    /// null. E.g. "0x1F541" becomes "01F541", three bytes, and a sublisted identifier with base
    /// 0x01 and PID 0xF541.
    /// </summary>
    public static IPIDBaseV1 GetPID(string PID)
    {
      if (PID.ToLower().StartsWith("0x"))
        PID = PID.Substring(2);

      if (PID.Trim().Length % 2 == 1)
        PID = "0" + PID.Trim();

      int fSize = PID.Length / 2;
      List<byte> fPIDAttribute = new List<byte>(fSize);
      byte fVal = 0;
      IPIDBaseV1 fRetVal = null;
      bool fIsValid = true;

      for (int i = 0; i < PID.Length && fIsValid != false; i += 2)
      {
        if (Byte.TryParse(PID.Substring(i, 2), System.Globalization.NumberStyles.HexNumber, null, out fVal))
          fPIDAttribute.Add(fVal);
        else
          fIsValid = false;
      }

      if (fIsValid && fPIDAttribute.Count == fSize)
      {
        switch (fSize)
        {
          case 8:
            fRetVal = new CQualifiedPIDV1((ushort)((fPIDAttribute[0] << 8) | fPIDAttribute[1]),
                    (ushort)((fPIDAttribute[2] << 8) | fPIDAttribute[3]),
                    (ushort)((fPIDAttribute[4] << 8) | fPIDAttribute[5]),
                    (ushort)((fPIDAttribute[6] << 8) | fPIDAttribute[7]));
            break;
          case 4:
            fRetVal = new CSublistedPIDV1((ushort)((fPIDAttribute[0]<<8) | fPIDAttribute[1]),
                    (ushort)((fPIDAttribute[2] << 8) | fPIDAttribute[3]));
            break;
          case 3:
            fRetVal = new CSublistedPIDV1((ushort)fPIDAttribute[0], (ushort)((fPIDAttribute[1] << 8) | fPIDAttribute[2]));
            break;
          case 2:
            fRetVal = new CExtendedPIDV1((ushort)((fPIDAttribute[0] << 8) | fPIDAttribute[1]));
            break;
          default:
            fRetVal = new CPIDBaseV1((byte)fPIDAttribute[0]);
            break;
        }
      }

      return fRetVal;
    }

    /// <summary>
    /// Uses the bytes exactly as given, most significant first, with no removal of leading zeros,
    /// so {00, 41} yields an extended identifier 0x0041 rather than a base one.
    /// </summary>
    public static IPIDBaseV1 GetPID(List<byte> PIDVal)
    {
      int fSize = PIDVal.Count;
      IPIDBaseV1 fRetVal = null;

      switch (fSize)
      {
        case 8:
          fRetVal = new CQualifiedPIDV1((ushort)((PIDVal[0] << 8) | PIDVal[1]),
                  (ushort)((PIDVal[2] << 8) | PIDVal[3]),
                  (ushort)((PIDVal[4] << 8) | PIDVal[5]),
                  (ushort)((PIDVal[6] << 8) | PIDVal[7]));
          break;
        case 4:
          fRetVal = new CSublistedPIDV1((ushort)((PIDVal[0] << 8) | PIDVal[1]),
                  (ushort)((PIDVal[2] << 8) | PIDVal[3]));
          break;
        case 3:
          fRetVal = new CSublistedPIDV1((ushort)(PIDVal[0]), (ushort)((PIDVal[1] << 8) | PIDVal[2]));
          break;
        case 2:
          fRetVal = new CExtendedPIDV1((ushort)((PIDVal[0] << 8) | PIDVal[1]));
          break;
        default:
          fRetVal = new CPIDBaseV1((byte)PIDVal[0]);
          break;
      }

      return fRetVal;
    }

    /// <summary>
    /// One byte here; subclasses override it to place their extra bytes above BasePID, and
    /// GetPIDList relies on it together with PIDSize.
    /// </summary>
    public virtual UInt64 PID
    {
      get
      {
        return BasePID;
      }
    }

    public virtual int PIDSize
    {
      get
      {
        return 1;
      }
    }

    public override string ToString()
    {
      return this.GetStringAt(0, (uint)m_Data.Count);
    }

    public void ClearData()
    {
      m_Data.Clear();
    }

    /// <summary>
    /// Clamps the index: at or past the end it becomes DataLength-1, so with three bytes Insert(10,
    /// x) puts x before the last byte, and on empty data -1 is raised to 0. Add is the way to
    /// append.
    /// </summary>
    public void Insert(int Index, byte Data)
    {
      if (Index >= this.DataLength)
      {
        Index = this.DataLength-1;
      }

      if (Index < 0)
      {
        Index = 0;
      }
      m_Data.Insert(Index, Data);
    }

    public void Add(byte Data)
    {
      m_Data.Add(Data);
    }

    public void AddRange(byte[] Data)
    {
      m_Data.AddRange(Data);
    }

    public void AddRange(List<byte> Data)
    {
      m_Data.AddRange(Data);
    }

    public void RemoveAt(int Index)
    {
      if (Index < 0 || Index >= this.DataLength)
      {
        throw new System.ArgumentOutOfRangeException("CPIDBaseV1::RemoveAt - Index out of range");
      }

      m_Data.RemoveAt(Index);
    }

    public void RemoveRange(int Index, int Count)
    {
      m_Data.RemoveRange(Index, Count);
    }

    public byte this[int Index]
    {
      get
      {
        return m_Data[Index];
      }
      set
      {
        m_Data[Index] = value;
      }
    }


    /// <summary>
    /// Works on a copy of the data, so m_Data keeps its stored order.
    /// </summary>
    public void ExtractData(IPIDAttributeV1 PIDAttribute, UNITS UnitsToConvert, out double ExtractedValue)
    {
      // First we grab the information from the PIDAttribute:
      // - Start Byte
      // - Start Bit
      // - Length in Bits
      // - Length in Bytes
      // - Signed
      // - MSB first
      // - Scale Factor
      // - Offsets
      List<byte> fByteList = new List<byte>(m_Data);
      int fIdx = 0;
      byte fTempVal = 0;
      
      ulong fData = 0;
      long fSLong = 0;
      int fSInt = 0;
      short fSShort = 0;
      sbyte fSByte = 0;
      double fSigned = 0;
      // First we swap the array if we need to
      if (PIDAttribute.LSBFirst)
      {
        // Reversing puts the most significant byte first for the fold below; with an odd count the
        // middle byte stays put.
        fIdx = fByteList.Count - 1;
        for (int i = 0; i < Math.Floor((double)fByteList.Count / 2); i++)
        {
          fTempVal = fByteList[i];
          fByteList[i] = fByteList[fIdx];
          fByteList[fIdx] = fTempVal;
          fIdx--;
        }
      }

      // Then we convert it to decimal
      for (int i = 0; i < fByteList.Count && i < PIDAttribute.MaxDataLength; i++)
      {
        // Folds at most MaxDataLength bytes, most significant first, e.g. {03, E8} gives 0x3E8 =
        // 1000; any further bytes are ignored.
        fData <<= 8;
        fData |= fByteList[i];
      }

      // Casting down to the attribute's width reads the top bit as a sign: at width 2, 0xFF38 is
      // 65336 unsigned but -200 as a short.
      switch (PIDAttribute.MaxDataLength)
      {
        case (8):
          fSLong = (long)fData;
          fSigned = (double)fSLong;
          break;
        case (4):
          fSInt = (int)fData;
          fSigned = (double)fSInt;
          break;
        case (2):
          fSShort = (short)fData;
          fSigned = (double)fSShort;
          break;
        case (1):
          fSByte = (sbyte)fData;
          fSigned = (double)fSByte;
          break;
      }

      if (PIDAttribute.Signed)
        ExtractedValue = fSigned;
      else
        ExtractedValue = (double)fData;

      // Then we scale it
      if (PIDAttribute.ScaleFactor != 0)
      {
        // The offset is added before scaling, and a zero scale factor means no scaling: raw 1000
        // with offset -40 and scale 0.1 gives 96.
        ExtractedValue = ((ExtractedValue + PIDAttribute.DataOffset) * PIDAttribute.ScaleFactor);
      }
      
      // Then we convert it units
      if (UnitsToConvert == UNITS.METRIC && PIDAttribute.Metric && PIDAttribute.UnitScaleFactor != 0)
      {
        // At most one branch runs: a metric request on a metric attribute applies scale then
        // offset, an English request on a non-metric attribute applies the inverse, and any other
        // pairing or a zero unit factor leaves the value unchanged.
        ExtractedValue = ExtractedValue * PIDAttribute.UnitScaleFactor + PIDAttribute.UnitOffset;
      }
      else if (UnitsToConvert == UNITS.ENGLISH && !PIDAttribute.Metric && PIDAttribute.UnitScaleFactor != 0)
      {
        ExtractedValue = (ExtractedValue - PIDAttribute.UnitOffset) / PIDAttribute.UnitScaleFactor;
      }
    }

    /// <summary>
    /// Undoes ExtractData in reverse order: units first, then division by ScaleFactor, then
    /// subtraction of DataOffset, so 96 with offset -40 and scale 0.1 returns raw 1000.
    /// </summary>
    public void UpdateData(double Data, IPIDAttributeV1 PIDAttribute, UNITS ValueInUnits)
    {
      ulong fTempByte = 0;
      List<byte> fData = new List<byte>(PIDAttribute.MaxDataLength);

      if (ValueInUnits == UNITS.METRIC && PIDAttribute.Metric && PIDAttribute.UnitScaleFactor != 0)
      {
        Data = (Data - PIDAttribute.UnitOffset) / PIDAttribute.UnitScaleFactor;
      }
      else if (ValueInUnits == UNITS.ENGLISH && !PIDAttribute.Metric && PIDAttribute.UnitScaleFactor != 0)
      {
        Data = (Data * PIDAttribute.UnitScaleFactor + PIDAttribute.UnitOffset);
      }

      if (PIDAttribute.ScaleFactor != 0)
      {
        Data = Data / PIDAttribute.ScaleFactor;
      }

      Data -= PIDAttribute.DataOffset;

      // Rounds half away from zero; negatives pass through long so their two's complement bits
      // survive, e.g. -2.6 gives -3 and, at width 2, the bytes FF FD.
      if (Data >= 0)
        fTempByte = (ulong)(Data + 0.5);
      else
        fTempByte = (ulong)(long)(Data - 0.5);

      // Cuts the value to MaxDataLength bytes, lowest first when LSBFirst: 1000 at width 2 is {03,
      // E8} or {E8, 03}. The list is stored with no further swap, so the stored order is the one
      // ExtractData expects for this attribute.
      for (int i = 0; i < PIDAttribute.MaxDataLength && i < 8; i++)
      {
        if (PIDAttribute.LSBFirst)
          fData.Add((byte)(fTempByte >> (8 * i)));
        else
          fData.Add((byte)(fTempByte >> (8 * (PIDAttribute.MaxDataLength - i - 1))));
      }

      UpdateData(fData, false);
    }

    public void UpdateData (Byte[] Data, bool LSBFirst)
    {
      if (Data != null)
      {
        List<byte> fData = new List<byte>(Data.Length);
        fData.AddRange(Data);

        UpdateData(fData, LSBFirst);
      }
    }

    /// <summary>
    /// Replaces all data, and null leaves it empty. With LSBFirst the given bytes are stored in
    /// reverse, e.g. {01, 02, 03} becomes {03, 02, 01}.
    /// </summary>
    public void UpdateData(List<Byte> Data, bool LSBFirst)
    {
      byte fTempByte = 0;
      int fIdx = 0;

      m_Data.Clear();
      if (Data != null)
      {
        m_Data.AddRange(Data);
      }

      if (LSBFirst)
      {
        fIdx = m_Data.Count - 1;
        for (int i = 0; i < Math.Floor((double)m_Data.Count / 2); i++)
        {
          fTempByte = m_Data[i];
          m_Data[i] = m_Data[fIdx];
          m_Data[fIdx] = fTempByte;
          fIdx--;
        }
      }
    }

    /// <summary>
    /// Prefix handling and padding match GetPID(string): "ABC" becomes "0ABC" and bytes {0A, BC}.
    /// Unlike GetPID, a non-hex pair throws FormatException before anything is stored, so the
    /// existing data stays as it was.
    /// </summary>
    public void UpdateData(string Data, bool LSBFirst)
    {
      byte fTempByte;
      
      if (Data.ToLower().StartsWith("0x"))
        Data = Data.Substring(2);

      if (Data.Length % 2 != 0)
        Data = "0" + Data;

      List<byte> fData = new List<byte>(Data.Length / 2);
      for (int i = 0; i < Data.Length; i += 2)
      {
        if (!Byte.TryParse(Data.Substring(i, 2), NumberStyles.HexNumber, null, out fTempByte))
          throw new FormatException("Strings passed into CPIDBaseV1::UpdateData must be valid hex strings.");

        fData.Add(fTempByte);
      }

      UpdateData(fData, LSBFirst);
    }

    /// <summary>
    /// Both arguments are unsigned, so only the upper end is checked; Index + Count may equal the
    /// length, e.g. GetAt(1, 2) on three bytes returns bytes 1 and 2 as a new list.
    /// </summary>
    public List<byte> GetAt(uint Index, uint Count)
    {
      List<byte> fRetVal;
      if ((Index > m_Data.Count) ||
            ((Count + Index) > m_Data.Count))
      {
        throw new System.ArgumentOutOfRangeException("PIDData.GetAt - Index and Count must be within the bounds of the array.","");
      }

      fRetVal = new List<byte>((int)Count);
      for (int i = (int)Index, j = (int)(Index + Count); i < j; i++)
      {
        fRetVal.Add(m_Data[i]);
      }

      return fRetVal;
    }

    /// <summary>
    /// Always a new list, empty when there is no data, so callers may change it without touching
    /// m_Data.
    /// </summary>
    public List<byte> GetAllData()
    {
      List<byte> fRetVal;

      if (this.DataLength > 0)
        fRetVal = this.GetAt(0, (uint)this.DataLength);
      else
        fRetVal = new List<byte>();

      return fRetVal;
    }

    /// <summary>
    /// Returns a list<byte> containing the pid data in desired order (MSB or LSB First)
    /// </summary>
    /// <param name="LSBFirst">
    /// True indicates desired order is LSB First
    /// False indicates desired order is MSB First
    /// </param>
    /// <returns>List<byte> containing the pid data in the desired order</returns>
    public List<byte> GetPIDList(bool LSBFirst)
    {
      // Uses the virtual PID and PIDSize, so subclasses yield their full width: an extended 0xF541
      // gives {F5, 41}, or {41, F5} with LSBFirst.
      int fSize = this.PIDSize;
      List<byte> fRetVal = new List<byte>(fSize);

      if (LSBFirst)
      {
        for (int i = fSize - 1; i >= 0; i--)
          fRetVal.Add((byte)(this.PID >> (8 * (fSize - i - 1))));
      }
      else
      {
        for (int i = 0; i < fSize; i++)
          fRetVal.Add((byte)(this.PID >> (8 * (fSize - i - 1))));
      }

      return fRetVal;
    }

    /// <summary>
    /// Returns the PID data in a string format
    /// </summary>
    /// <returns>PID data as hex in a string format without any separators</returns>
    public string GetStringAt(uint Index, uint Count)
    {
      // Formats every data byte as two uppercase hex digits with no separators, e.g. {03, E8}
      // gives "03E8".
      StringBuilder fStr = new StringBuilder();

      foreach (byte stByte in m_Data)
      {
        fStr.Append(stByte.ToString("X2"));
      }

      return fStr.ToString();
    }

    public int DataLength
    {
      get
      {
        return m_Data.Count;
      }
    }

    public IPIDInformationV1 PIDInformation
    {
      get
      {
        return m_PIDInformation;
      }
      set
      {
        m_PIDInformation = value;
      }
    }

    public int TattleTale
    {
      get
      {
        return m_TattleTale;
      }
      set
      {
        m_TattleTale = value;
      }
    }

    /// <summary>
    /// Lowest identifier byte; subclasses combine it with their higher bytes when building PID.
    /// </summary>
    protected byte BasePID
    {
      get
      {
        return m_BasePID;
      }
    }
  }
}
