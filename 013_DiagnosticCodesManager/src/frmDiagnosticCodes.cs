using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// The diagnostic-code grid window (written from its callers in CDiagnosticCodesPlugin): shows the shared code rows,
    /// saves each add, edit and delete to the database and reports it through CDiagnosticCodesPlugin.GridChanged.
    /// The CID/FMI tab lists the CID and FMI descriptions of the data link. Closing the window only hides it.
    /// </summary>
    public partial class frmDiagnosticCodes : Form
    {
        private DATALINK m_DataLink;
        /// <summary>The code as it was when the current cell edit began.</summary>
        private IDiagnosticCodesV1 m_OldCode;
        /// <summary>Rows the user added in the grid that are not saved yet.</summary>
        private List<CDiagnosticRow> m_NewRows = new List<CDiagnosticRow>();

        public frmDiagnosticCodes(BindingList<CDiagnosticRow> DiagnosticRows)
        {
            InitializeComponent();

            DiagnosticRows.AddingNew += (sender, e) => { e.NewObject = new CDiagnosticRow(); m_NewRows.Add((CDiagnosticRow)e.NewObject); };
            dgvCodes.DataSource = DiagnosticRows;
            dgvCodes.DataBindingComplete += (sender, e) => ShowStatusColumn();
            dgvCodes.CellBeginEdit += new DataGridViewCellCancelEventHandler(dgvCodes_CellBeginEdit);
            dgvCodes.CellValueChanged += new DataGridViewCellEventHandler(dgvCodes_CellValueChanged);
            dgvCodes.RowValidated += new DataGridViewCellEventHandler(dgvCodes_RowValidated);
            dgvCodes.UserDeletingRow += new DataGridViewRowCancelEventHandler(dgvCodes_UserDeletingRow);
            // A value that does not parse leaves the cell as it was.
            dgvCodes.DataError += (sender, e) => e.ThrowException = false;

            this.FormClosing += new FormClosingEventHandler(frmDiagnosticCodes_FormClosing);
        }

        /// <summary>
        /// Sets the grid up for a data link: the status column of that link and its CID and FMI descriptions.
        /// </summary>
        public void InitializeGrid(DATALINK DataLink)
        {
            m_DataLink = DataLink;
            m_NewRows.Clear();
            ShowStatusColumn();

            IPluginDatabaseInterfaceV1 Database = Manager<IPluginDatabaseInterfaceV1, CDiagnosticCodesPlugin>.ManagedObject;
            BindingList<CCIDRow> CIDs = new BindingList<CCIDRow>();
            foreach (ICIDDescriptionsV1 CID in Database.GetCIDDescriptions(DataLink))
            {
                CIDs.Add(new CCIDRow(CID));
            }
            BindingList<CFMIRow> FMIs = new BindingList<CFMIRow>();
            foreach (IFMIDescriptionsV1 FMI in Database.GetFMIDescriptions())
            {
                FMIs.Add(new CFMIRow(FMI));
            }
            dgvCIDs.DataSource = CIDs;
            dgvFMIs.DataSource = FMIs;
        }

        /// <summary>
        /// Repaints the grid after a code changed outside it.
        /// </summary>
        public void InvalidateGrid()
        {
            if (dgvCodes.InvokeRequired)
            {
                dgvCodes.BeginInvoke(new MethodInvoker(InvalidateGrid));
                return;
            }
            dgvCodes.Invalidate();
        }

        private void ShowStatusColumn()
        {
            foreach (DataGridViewColumn Column in dgvCodes.Columns)
            {
                switch (Column.DataPropertyName)
                {
                    case "DiagnosticCode":
                    case "Status":
                        Column.Visible = false;
                        break;
                    case "J1939Status":
                        Column.Visible = (m_DataLink == DATALINK.J1939);
                        break;
                    case "CDLATAStatus":
                        Column.Visible = (m_DataLink != DATALINK.J1939);
                        break;
                }
            }
        }

        private CDiagnosticRow RowAt(int RowIndex)
        {
            return (RowIndex >= 0 && RowIndex < dgvCodes.Rows.Count) ? dgvCodes.Rows[RowIndex].DataBoundItem as CDiagnosticRow : null;
        }

        /// <summary>
        /// Writes a copy of the row's code to the database under the given CID and FMI, and returns the copy.
        /// </summary>
        private IDiagnosticCodesV1 Save(CDiagnosticRow Row, int CID, byte FMI, bool DeleteRow)
        {
            IDiagnosticCodesV1 Code;
            Row.DiagnosticCode.Copy(out Code);
            Manager<IPluginDatabaseInterfaceV1, CDiagnosticCodesPlugin>.ManagedObject.SetDiagnosticCodes(m_DataLink, CID, FMI, Code, DeleteRow);
            return Code;
        }

        void dgvCodes_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            CDiagnosticRow Row = RowAt(e.RowIndex);
            m_OldCode = null;
            if (Row != null && !m_NewRows.Contains(Row))
            {
                Row.DiagnosticCode.Copy(out m_OldCode);
            }
        }

        void dgvCodes_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            CDiagnosticRow Row = RowAt(e.RowIndex);
            if (Row != null && m_OldCode != null && !m_NewRows.Contains(Row))
            {
                // The database row is found under the CID and FMI the code had before the edit.
                IDiagnosticCodesV1 NewCode = Save(Row, m_OldCode.CID.CID, m_OldCode.FMI.FMI, false);
                CDiagnosticCodesPlugin.GridChanged(this, ChangeType.Update, NewCode, m_OldCode);
                m_OldCode = null;
            }
        }

        void dgvCodes_RowValidated(object sender, DataGridViewCellEventArgs e)
        {
            CDiagnosticRow Row = RowAt(e.RowIndex);
            if (Row != null && m_NewRows.Contains(Row) && !dgvCodes.Rows[e.RowIndex].IsNewRow)
            {
                m_NewRows.Remove(Row);
                CDiagnosticCodesPlugin.GridChanged(this, ChangeType.Add, Save(Row, Row.CID, Row.FMI, false), null);
            }
        }

        void dgvCodes_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
        {
            CDiagnosticRow Row = e.Row.DataBoundItem as CDiagnosticRow;
            if (Row != null && !m_NewRows.Remove(Row))
            {
                CDiagnosticCodesPlugin.GridChanged(this, ChangeType.Delete, Save(Row, Row.CID, Row.FMI, true), null);
            }
        }

        private void frmDiagnosticCodes_FormClosing(object sender, FormClosingEventArgs e)
        {
            // The plug-in keeps this window and shows it again, so a user's close only hides it.
            if (e.CloseReason == CloseReason.UserClosing)
            {
                this.Hide();
                e.Cancel = true;
            }
        }
    }
}
