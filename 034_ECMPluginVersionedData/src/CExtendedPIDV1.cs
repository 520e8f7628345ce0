/*
 * Represents a two-byte identifier: the base class keeps the low byte and m_Extended the high
 * byte, and PID joins them again, so 0xF541 is stored as 0x41 and 0xF5.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
  [Serializable()]
  public class CExtendedPIDV1 : CPIDBaseV1
  {
    private byte m_Extended;

    public CExtendedPIDV1(ushort PID) : base((byte)PID)
    {
      m_Extended = (byte)(PID >> 8);
    }

    /// <summary>
    /// Empty body because the base copy constructor calls the virtual Copy, which runs the override
    /// below and sets m_Extended.
    /// </summary>
    public CExtendedPIDV1(CExtendedPIDV1 ToCopy) :base (ToCopy)
    {
    }

    public override void Copy(out IPIDBaseV1 ToCopy)
    {
      ToCopy = new CExtendedPIDV1(this);
    }

    public override void Copy(IPIDBaseV1 ToCopy)
    {
      base.Copy(ToCopy);
      m_Extended = (byte)(ToCopy.PID >> 8);
    }

    public override UInt64 PID
    {
      get
      {
        return Extended;
      }
    }

    public override int PIDSize
    {
      get
      {
        return 2;
      }
    }
    
    protected ushort Extended
    {
      get
      {
        ushort fVal = (ushort)m_Extended;
        return (ushort)((fVal << 8) | BasePID);
      }
    }
  }
}
