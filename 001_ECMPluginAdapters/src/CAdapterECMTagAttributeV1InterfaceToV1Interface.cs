/*
 * Wraps an IECMTagAttributeV1 object behind the same interface and forwards every property get and
 * set directly to it. The constructor unwraps any adapter of this class it receives through
 * ConvertAdapterViewToSourceView. As a result, the stored object is always the underlying one and
 * adapters never nest.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterECMTagAttributeV1InterfaceToV1Interface :
        IECMTagAttributeV1
    {
        #region member data
        private IECMTagAttributeV1 m_ECMTagAttribute;
        #endregion member data

        public CAdapterECMTagAttributeV1InterfaceToV1Interface(IECMTagAttributeV1 ECMTagAttribute)
        {
            m_ECMTagAttribute = ConvertAdapterViewToSourceView(ECMTagAttribute);
        }

        #region IECMTagAttributeV1 Members

        public ulong ECMTag
        {
            get { return m_ECMTagAttribute.ECMTag; }
            set { m_ECMTagAttribute.ECMTag = value; }
        }

        public ushort FeatureNode
        {
            get { return m_ECMTagAttribute.FeatureNode; }
            set { m_ECMTagAttribute.FeatureNode = value; }
        }

        public ushort ItemNode
        {
            get { return m_ECMTagAttribute.ItemNode; }
            set { m_ECMTagAttribute.ItemNode = value; }
        }
        #endregion

        /// <summary>
        /// Returns the inner object when given an adapter of this class, otherwise the argument
        /// itself. Null yields null, which makes later property access on the new adapter throw
        /// NullReferenceException.
        /// </summary>
        internal static IECMTagAttributeV1 ConvertAdapterViewToSourceView(IECMTagAttributeV1 ECMTagAttribute)
        {
            CAdapterECMTagAttributeV1InterfaceToV1Interface AdapterECMTagAttribute = ECMTagAttribute as CAdapterECMTagAttributeV1InterfaceToV1Interface;
            IECMTagAttributeV1 SourceECMTagAttribute = ECMTagAttribute;
            if (AdapterECMTagAttribute != null)
            {
                SourceECMTagAttribute = AdapterECMTagAttribute.m_ECMTagAttribute;
            }
            return SourceECMTagAttribute;
        }
    }
}
