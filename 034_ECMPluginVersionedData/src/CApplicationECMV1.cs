/*
 * Holds one application's ECM settings (an application ID, a 64-bit ECM tag, a DATALINK value and
 * a simulation node) as a mutable object exposed through IApplicationECMV1. All field copying
 * lives in Copy(IApplicationECMV1). The copy constructor calls it, and Copy(out ...) builds a new
 * instance through that constructor. A field added later must therefore be copied there to reach
 * both paths.
 */
using System;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
    public class CApplicationECMV1 : IApplicationECMV1, VersionedDataInterfaceV1<IApplicationECMV1>
    {
        private int m_ApplicationID;
        private UInt64 m_ECMTag;
        private DATALINK m_Datalink;
        private int m_SimulationNode;

        public CApplicationECMV1(int ApplicationID, ulong ECMTag, DATALINK Datalink, int SimulationNode)
        {
            m_ApplicationID = ApplicationID;
            m_ECMTag = ECMTag;
            m_Datalink = Datalink;
            m_SimulationNode = SimulationNode;
        }

        public CApplicationECMV1(CApplicationECMV1 ToCopy)
        {
            this.Copy(ToCopy);
        }

        #region VersionedDataInterfaceV1<IApplicationECMV1> Members

        /// <summary>
        /// Hands out a new instance rather than this one, so the caller can change it without
        /// touching this object.
        /// </summary>
        public void Copy(out IApplicationECMV1 ToCopy)
        {
            ToCopy = new CApplicationECMV1(this);
        }

        /// <summary>
        /// Overwrites every field from any IApplicationECMV1 implementation; a null argument throws
        /// NullReferenceException on the first read.
        /// </summary>
        public void Copy(IApplicationECMV1 ToCopy)
        {
            m_ApplicationID = ToCopy.ApplicationID;
            m_ECMTag = ToCopy.ECMTag;
            m_Datalink = ToCopy.Datalink;
            m_SimulationNode = ToCopy.SimulationNode;
        }

        #endregion VersionedDataInterfaceV1<IApplicationECMV1> Members

        #region IApplicationECMV1 Members

        public int ApplicationID
        {
            get
            {
                return m_ApplicationID;
            }
            set
            {
                m_ApplicationID = value;
            }
        }

        public ulong ECMTag
        {
            get
            {
                return m_ECMTag;
            }
            set
            {
                m_ECMTag = value;
            }
        }

        public DATALINK Datalink
        {
            get
            {
                return m_Datalink;
            }
            set
            {
                m_Datalink = value;
            }
        }

        public int SimulationNode
        {
            get
            {
                return m_SimulationNode;
            }
            set
            {
                m_SimulationNode = value;
            }
        }
        #endregion
    }
}
