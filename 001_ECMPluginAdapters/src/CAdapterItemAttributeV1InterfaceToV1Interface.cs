/*
 * Wraps an IItemAttributeV1 behind the same interface and forwards the tag, ID, PID tag and custom
 * string straight to the wrapped object. The constructor first strips one adapter layer, so
 * wrapping an adapter does not nest a second wrapper.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter]
    public class CAdapterItemAttributeV1InterfaceToV1Interface : IItemAttributeV1
    {
        IItemAttributeV1 m_ItemAttribute;

        public CAdapterItemAttributeV1InterfaceToV1Interface(IItemAttributeV1 ItemAttribute)
        {
            m_ItemAttribute = ConvertAdapterViewToSourceView(ItemAttribute);
        }

        public UInt32 ItemTag { get { return m_ItemAttribute.ItemTag; } set { m_ItemAttribute.ItemTag = value; } }
        public UInt16 ItemID { get { return m_ItemAttribute.ItemID; } set { m_ItemAttribute.ItemID = value; } }
        public UInt32 PIDTag { get { return m_ItemAttribute.PIDTag; } set { m_ItemAttribute.PIDTag = value; } }
        public string CustomString { get { return m_ItemAttribute.CustomString; } set { m_ItemAttribute.CustomString = value; } }


        /// <summary>
        /// Returns the inner object when given this adapter type and the argument itself otherwise.
        /// For example, wrapping A and then wrapping that adapter gives an adapter whose field
        /// holds A.
        /// </summary>
        internal static IItemAttributeV1 ConvertAdapterViewToSourceView(IItemAttributeV1 ItemAttribute)
        {
            //Don't wrap if the interface is ours.
            CAdapterItemAttributeV1InterfaceToV1Interface Adapter;
            IItemAttributeV1 ConvertedView;

            ConvertedView = ItemAttribute;
            if ((Adapter = ItemAttribute as CAdapterItemAttributeV1InterfaceToV1Interface) != null)
            {
                ConvertedView = Adapter.m_ItemAttribute;
            }

            return ConvertedView;
        }
    }
}
