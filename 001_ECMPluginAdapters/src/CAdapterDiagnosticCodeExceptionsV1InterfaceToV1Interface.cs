/*
 * Wraps an IDiagnosticCodeExceptionsV1 object behind the same interface and forwards every
 * property get and set straight to it, so writes through the adapter change the wrapped object.
 * The constructor first passes its argument through ConvertAdapterViewToSourceView. Wrapping an
 * existing adapter therefore stores that adapter's inner object, and no chain of adapters is
 * built.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter()]
    public class CAdapterDiagnosticCodeExceptionsV1InterfaceToV1Interface :
        IDiagnosticCodeExceptionsV1
    {
        #region member data
        /// <summary>
        /// Holds the wrapped object. The constructor never stores an instance of this adapter class
        /// here. A null argument is kept as null, and then every property access throws
        /// NullReferenceException.
        /// </summary>
        private IDiagnosticCodeExceptionsV1 m_DiagnosticCodeExceptions;
        #endregion member data

        public CAdapterDiagnosticCodeExceptionsV1InterfaceToV1Interface(IDiagnosticCodeExceptionsV1 DiagnosticCodeExceptions)
        {
            m_DiagnosticCodeExceptions = ConvertAdapterViewToSourceView(DiagnosticCodeExceptions);
        }

        public short AftermarketID
        {
            get { return m_DiagnosticCodeExceptions.AftermarketID; }
            set { m_DiagnosticCodeExceptions.AftermarketID = value; }
        }

        public int CID
        {
            get { return m_DiagnosticCodeExceptions.CID; }
            set { m_DiagnosticCodeExceptions.CID = value; }
        }

        public byte FMI
        {
            get { return m_DiagnosticCodeExceptions.FMI; }
            set { m_DiagnosticCodeExceptions.FMI = value; }
        }

        public string Description
        {
            get { return m_DiagnosticCodeExceptions.Description; }
            set { m_DiagnosticCodeExceptions.Description = value; }
        }

        /// <summary>
        /// Returns the inner object when given an adapter of this class (or a subclass), and
        /// otherwise returns the argument itself; null maps to null. One step is enough because an
        /// adapter's inner object was already unwrapped when that adapter was built.
        /// </summary>
        internal static IDiagnosticCodeExceptionsV1 ConvertAdapterViewToSourceView(IDiagnosticCodeExceptionsV1 DiagnosticCodeExceptions)
        {
            CAdapterDiagnosticCodeExceptionsV1InterfaceToV1Interface AdapterDiagnosticCodeExceptions = DiagnosticCodeExceptions as CAdapterDiagnosticCodeExceptionsV1InterfaceToV1Interface;
            IDiagnosticCodeExceptionsV1 SourceDiagnosticCodeExceptions = DiagnosticCodeExceptions;
            if (AdapterDiagnosticCodeExceptions != null)
            {
                SourceDiagnosticCodeExceptions = AdapterDiagnosticCodeExceptions.m_DiagnosticCodeExceptions;
            }
            return SourceDiagnosticCodeExceptions;
        }
    }
}
