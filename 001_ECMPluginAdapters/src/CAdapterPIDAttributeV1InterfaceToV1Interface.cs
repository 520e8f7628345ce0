/*
 * Presents an IPIDAttributeV1 through the same interface by forwarding every property get and set
 * to a wrapped instance. The constructor passes its argument through
 * ConvertAdapterViewToSourceView, so handing in another adapter of this type stores that adapter's
 * inner object instead of nesting a second layer. The adapter keeps no state beyond that one
 * reference, so all values live in the wrapped object.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter]
    public class CAdapterPIDAttributeV1InterfaceToV1Interface : IPIDAttributeV1
    {
        /// <summary>
        /// The source object that all properties forward to; only the constructor sets it.
        /// </summary>
        IPIDAttributeV1 m_PIDAttribute;

        public CAdapterPIDAttributeV1InterfaceToV1Interface(IPIDAttributeV1 PIDAttribute)
        {
            // A null argument is stored as null, and any later property access then throws
            // NullReferenceException.
            m_PIDAttribute = ConvertAdapterViewToSourceView(PIDAttribute);
        }

        /// <summary>
        /// No value is cached here: each get and set goes to the wrapped object, so changes made
        /// directly on the source are seen at once through the adapter.
        /// </summary>
        public UInt32 PIDTag { get { return m_PIDAttribute.PIDTag; } set { m_PIDAttribute.PIDTag = value; } }
        public Int16 MaxDataLength { get { return m_PIDAttribute.MaxDataLength; } set { m_PIDAttribute.MaxDataLength = value; } }
        public Boolean Signed { get { return m_PIDAttribute.Signed; } set { m_PIDAttribute.Signed = value; } }
        public bool Metric { get { return m_PIDAttribute.Metric; } set { m_PIDAttribute.Metric = value; } }
        public Int16 UpdateRate { get { return m_PIDAttribute.UpdateRate; } set { m_PIDAttribute.UpdateRate = value; } }
        public Int16 ReadSecurityLevel { get { return m_PIDAttribute.ReadSecurityLevel; } set { m_PIDAttribute.ReadSecurityLevel = value; } }
        public Int16 WriteSecurityLevel { get { return m_PIDAttribute.WriteSecurityLevel; } set { m_PIDAttribute.WriteSecurityLevel = value; } }
        public double UnitScaleFactor { get { return m_PIDAttribute.UnitScaleFactor; } set { m_PIDAttribute.UnitScaleFactor = value; } }
        public double UnitOffset { get { return m_PIDAttribute.UnitOffset; } set { m_PIDAttribute.UnitOffset = value; } }

        public Double ScaleFactor { get { return m_PIDAttribute.ScaleFactor; } set { m_PIDAttribute.ScaleFactor = value; } }
        public Double DataOffset { get { return m_PIDAttribute.DataOffset; } set { m_PIDAttribute.DataOffset = value; } }
        public bool TattleTale { get { return m_PIDAttribute.TattleTale; } set { m_PIDAttribute.TattleTale = value; } }
        public bool Encryption { get { return m_PIDAttribute.Encryption; } set { m_PIDAttribute.Encryption = value; } }
        public int WriteMinValue { get { return m_PIDAttribute.WriteMinValue; } set { m_PIDAttribute.WriteMinValue = value; } }
        public int WriteMaxValue { get { return m_PIDAttribute.WriteMaxValue; } set { m_PIDAttribute.WriteMaxValue = value; } }
        public int GraphMinValue { get { return m_PIDAttribute.GraphMinValue; } set { m_PIDAttribute.GraphMinValue = value; } }
        public int GraphMaxValue { get { return m_PIDAttribute.GraphMaxValue; } set { m_PIDAttribute.GraphMaxValue = value; } }
        public int DefaultGraphMinValue { get { return m_PIDAttribute.DefaultGraphMinValue; } set { m_PIDAttribute.DefaultGraphMinValue = value; } }
        public int DefaultGraphMaxValue { get { return m_PIDAttribute.DefaultGraphMaxValue; } set { m_PIDAttribute.DefaultGraphMaxValue = value; } }
        public Boolean Override { get { return m_PIDAttribute.Override; } set { m_PIDAttribute.Override = value; } }
        public Boolean LSBFirst { get { return m_PIDAttribute.LSBFirst; } set { m_PIDAttribute.LSBFirst = value; } }
        public Boolean FaultIDFlag { get { return m_PIDAttribute.FaultIDFlag; } set { m_PIDAttribute.FaultIDFlag = value; } }
        
         /// <summary>
         /// Unwraps exactly one level: if PID is an instance of this adapter, its inner source is
         /// returned, otherwise PID itself, including null. The PID adapter's ExtractData and
         /// UpdateData build a new instance of this class around their attribute argument, so an
         /// attribute that is already wrapped is not wrapped twice.
         /// </summary>
         internal static IPIDAttributeV1 ConvertAdapterViewToSourceView(IPIDAttributeV1 PID)
        {
            //Don't wrap if the interface is ours.
            CAdapterPIDAttributeV1InterfaceToV1Interface Adapter;
            IPIDAttributeV1 ConvertedView;

            ConvertedView = PID;
            if ((Adapter = PID as CAdapterPIDAttributeV1InterfaceToV1Interface) != null)
            {
                ConvertedView = Adapter.m_PIDAttribute;
            }

            return ConvertedView;
        }
    }
}
