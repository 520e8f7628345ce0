/*
 * Extends a sublisted PID with a qualifier parameter and a qualifier sublist, and packs them into
 * one 64-bit PID, which is why PIDSize reports 8 bytes. QualifierPID builds the PID with the
 * qualifier parameter in bits 48-63 and the qualifier sublist in bits 32-47, then ORs
 * SublistBasePID into the low bits.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
	/// <summary>
	/// Summary description for CQualifiedPIDV1.
	/// </summary>

	[Serializable()]
	public class CQualifiedPIDV1 : CSublistedPIDV1
	{
        private ushort m_QualifierParam;
        private ushort m_QualifierSublist;

		public CQualifiedPIDV1(ushort QualifierParam, ushort QualifierSublist, ushort ReferenceParam, ushort ReferenceSublist) : base(ReferenceParam, ReferenceSublist)
		{
            m_QualifierParam = QualifierParam;
            m_QualifierSublist = QualifierSublist;
		}

        public CQualifiedPIDV1(CQualifiedPIDV1 ToCopy) : base(ToCopy)
        {}

        override public void Copy(out IPIDBaseV1 ToCopy)
        {
            ToCopy = new CQualifiedPIDV1(this);
        }

        override public void Copy(IPIDBaseV1 ToCopy)
        {
            base.Copy (ToCopy);
            // The ushort casts keep only bits 48-63 and bits 32-47 of the source PID.
            m_QualifierParam = (ushort)(ToCopy.PID >> 48);
            m_QualifierSublist = (ushort)(ToCopy.PID >> 32);
        }

        override public UInt64  PID
        {
            get { return QualifierPID; }
        }

        override public int PIDSize
        {
            get { return 8;}
        }

        protected UInt64 QualifierPID
        {
            get
            {
                UInt64 ID;

                // Example: parameter 0x0001, sublist 0x0002 and base 0x00030004 give
                // 0x0001000200030004.
                ID = m_QualifierParam;
                ID = ID << 16 | m_QualifierSublist;
                ID = (ID << 32) | SublistBasePID;
                return ID;
            }
        }

    }
}
