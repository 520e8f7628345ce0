/*
 * Holds one ECM tag together with a feature node and an item node number, exposed through
 * IECMTagAttributeV1 as plain read-write properties. It is marked Serializable, so an instance
 * serializes with its three fields.
 */
using System;

using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    [Serializable]
    public class CECMTagAttributeV1 : IECMTagAttributeV1
    {
        private UInt64 m_ECMTag;
        private UInt16 m_FeatureNode;
        private UInt16 m_ItemNode;

        /// <summary>
        /// Stores the three values exactly as given, with no range or consistency checks.
        /// </summary>
        public CECMTagAttributeV1(UInt64 ECMTag, UInt16 FeatureNode, UInt16 ItemNode)
        {
            m_ECMTag = ECMTag;
            m_FeatureNode = FeatureNode;
            m_ItemNode = ItemNode;
        }

        public UInt64 ECMTag
        {
            get { return m_ECMTag; }
            set { m_ECMTag = value; }
        }

        public UInt16 FeatureNode
        {
            get { return m_FeatureNode; }
            set { m_FeatureNode = value; }
        }

        public UInt16 ItemNode
        {
            get { return m_ItemNode; }
            set { m_ItemNode = value; }
        }
    }
}
