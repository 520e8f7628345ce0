using System;
using ECMPlugin.Views.Interfaces;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// Event that gets sent if a code has been updated.
    /// </summary>
    public class CDiagnosticsChanged : EventArgs
    {
        #region Internal Fields

        /// <summary>
        /// Immutable once constructed, with no setters, so handlers all see the same old and new
        /// values.
        /// </summary>
        private IDiagnosticCodesV1 m_NewDiagnostic;
        private IDiagnosticCodesV1 m_OldDiagnostic;
        private ChangeType m_TypeOfChange;

        #endregion

        /// <summary>
        /// Constructor.
        /// </summary>
        public CDiagnosticsChanged(IDiagnosticCodesV1 NewDiagnostic, IDiagnosticCodesV1 OldDiagnostic, ChangeType TypeOfChange)
        {
            m_NewDiagnostic = NewDiagnostic;
            m_TypeOfChange = TypeOfChange;
            m_OldDiagnostic = OldDiagnostic;
        }

        #region Interface

        /// <summary>
        /// New diagnostic code information.
        /// If this is not set, then all diagnostic codes might've been cleared.
        /// </summary>
        public IDiagnosticCodesV1 NewDiagnostic
        {
            // May be null, for example when the change is a clear of all codes, so handlers must
            // check before using it.
            get { return m_NewDiagnostic; }
        }

        /// <summary>
        /// Old diagnostic code information.
        /// </summary>
        public IDiagnosticCodesV1 OldDiagnostic
        {
            get { return m_OldDiagnostic; }
        }

        /// <summary>
        /// The type of change made to the diagnostics.
        /// </summary>
        public ChangeType TypeOfChange
        {
            get { return m_TypeOfChange; }
        }

        #endregion
    }
}
