/*
 * Represents a three-byte identifier stacked on the extended one: m_SublistBasePID sits above the
 * two bytes the base classes keep, so PID is (sublist base << 16) | Extended, e.g. base 0x0001
 * with PID 0xF541 gives 0x1F541.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
  [Serializable()]
  public class CSublistedPIDV1 : CExtendedPIDV1
  {
    private ushort m_SublistBasePID;

    public CSublistedPIDV1(ushort BasePID, ushort PID) : base(PID)
    {
      m_SublistBasePID = BasePID;
    }

    public CSublistedPIDV1(CSublistedPIDV1 ToCopy) : base(ToCopy)
    {
    }

    public override void Copy(out IPIDBaseV1 ToCopy)
    {
      ToCopy = new CSublistedPIDV1(this);
    }

    public override void Copy(IPIDBaseV1 ToCopy)
    {
      base.Copy(ToCopy);
      // Runs after the base overrides have filled the two lower bytes.
      m_SublistBasePID = (ushort)(ToCopy.PID >> 16);
    }

    public override UInt64 PID
    {
      get
      {
        return SublistBasePID;
      }
    }

    public override int PIDSize
    {
      get
      {
        return 3;
      }
    }
    
    protected uint SublistBasePID
    {
      get
      {
        uint fVal = (uint)m_SublistBasePID;
        return ((fVal << 16) | this.Extended);
      }
    }
  }
}
