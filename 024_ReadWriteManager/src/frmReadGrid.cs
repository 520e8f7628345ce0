using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using Common;
using Common.Static.Managers;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.ComponentModel;
using System.Runtime.Remoting.Lifetime;
using System.Globalization;
namespace ReadWriteManager
{
    public partial class frmReadGrid : Form
    {
        //Sim Settings
        BindingList<CPIDRow> m_PIDs;
        ECMPlugin.Views.Enums.SECURITYLEVEL m_SecurityLevel;
        ECMPlugin.Views.Enums.SECURITYMODE m_SecurityMode;
        /// <summary>
        /// Set only by Initialize; all database reads and writes from this form use it.
        /// </summary>
        ECMPlugin.Views.Enums.DATALINK m_CurrentDataLink;
        /// <summary>
        /// Constructor
        /// </summary>
        public frmReadGrid()
        {
            InitializeComponent();

            //Sim Settings
            m_PIDs = new BindingList<CPIDRow>();
            // Replaces the designer's binding source, so the grid shows m_PIDs directly.
            dgvPIDs.DataSource = m_PIDs;

            dgvPIDs.CellValidating += new DataGridViewCellValidatingEventHandler(dgvPIDs_CellValidating);

            this.FormClosing += new FormClosingEventHandler(frmDiagnosticCodes_FormClosing);
        }

        /// <summary>
        /// Unsubscribes so the shared settings object stops calling into this form.
        /// </summary>
        public void PluginClosing()
        {
            //Sim Settings
            Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevelChanged -= ManagedObject_SecurityLevelChanged;
        }

        public override object InitializeLifetimeService()
        {
            // A null lease never expires, so a remoting proxy to this form is not dropped by the
            // lifetime service.
            return null;
        }

        private void frmDiagnosticCodes_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.Hide();
            // Closing only hides the form and cancels the close, so the same instance and its
            // handlers stay alive and can be shown again.
            e.Cancel = true;
        }

        delegate void SetSecurityLevelDelegate(ECMPlugin.Views.Enums.SECURITYLEVEL SecurityLevel);
         delegate void SetPIDDelegate(ECMPlugin.Views.Enums.DATALINK DataLink, ulong PID, uint PGNTag, List<byte> PIDValue);
        
         /// <summary>
         /// Initializes the form with the current data link, security level and security mode
         /// </summary>
         /// <param name="DataLink">Current data link</param>
         public void Initialize(ECMPlugin.Views.Enums.DATALINK DataLink)
         {
             // Handlers are detached first so repeated calls don't stack them, and so filling the
             // combo boxes here doesn't write back to the shared settings.
             cmbSecMode.SelectedIndexChanged -= new EventHandler(cmbSecMode_SelectedIndexChanged);
             cmbSecLevel.SelectedIndexChanged -= new EventHandler(cmbSecLevel_SelectedIndexChanged);
             Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevelChanged -= new EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL>>(ManagedObject_SecurityLevelChanged);

             m_CurrentDataLink = DataLink;

             //Clear the old PIDs
             m_PIDs.Clear();

             m_SecurityLevel = Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel;
             m_SecurityMode = Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityMode;

             //Init the values in the combo boxes
             cmbSecLevel.DataSource = Enum.GetValues(typeof(ECMPlugin.Views.Enums.SECURITYLEVEL));
             cmbSecMode.DataSource = Enum.GetValues(typeof(ECMPlugin.Views.Enums.SECURITYMODE));
             cmbFPSMode.DataSource = Enum.GetValues(typeof(ECMPlugin.Views.Enums.FPSMODE));
             cmbFPSReason.Items.Clear();
             // Reasons are 1 to 150, so SelectedIndex 0 below selects reason 1.
             for (int i = 1; i <= 150; i++)
             {
                 cmbFPSReason.Items.Add(i);
             }

             // These run while the handlers are detached, so they only change the display and are
             // not written back to the settings.
             cmbSecLevel.SelectedItem = m_SecurityLevel;
             cmbFPSMode.SelectedItem = ECMPlugin.Views.Enums.FPSMODE.FPS;
             cmbFPSReason.SelectedIndex = 0;

             cmbSecMode.SelectedIndexChanged += new EventHandler(cmbSecMode_SelectedIndexChanged);
             cmbSecLevel.SelectedIndexChanged += new EventHandler(cmbSecLevel_SelectedIndexChanged);
             Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevelChanged += new EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL>>(ManagedObject_SecurityLevelChanged);
             // Set after the handler is attached, so a change of selection runs
             // cmbSecMode_SelectedIndexChanged, which sets cmbSecLevel's enabled state and stores
             // the mode.
             cmbSecMode.SelectedItem = m_SecurityMode;
         }
         /// <summary>
         /// Sets the security level
         /// </summary>
         /// <param name="SecurityLevel">New security level</param>
        public void SetSecurityLevel(ECMPlugin.Views.Enums.SECURITYLEVEL SecurityLevel)
         {
             // Calls from other threads are marshalled to the UI thread; Invoke blocks until the
             // selection is set.
             if (InvokeRequired)
             {
                 SetSecurityLevelDelegate del = new SetSecurityLevelDelegate(SetSecurityLevel);
                 Invoke(del, SecurityLevel);
             }
             else
             {
                 cmbSecLevel.SelectedItem = SecurityLevel;
             }
         }

        /// <summary>
        /// Gets or sets the current security level
        /// </summary>
        public ECMPlugin.Views.Enums.SECURITYLEVEL SecurityLevel
        {
            get { return m_SecurityLevel; }
            // The setter only moves the combo box selection; m_SecurityLevel and the shared
            // setting follow through cmbSecLevel_SelectedIndexChanged while it is attached.
            set { SetSecurityLevel(value); }
        }

        /// <summary>
        /// Gets the current security mode
        /// </summary>
        public ECMPlugin.Views.Enums.SECURITYMODE SecurityMode
        {
            get { return m_SecurityMode; }
        }
        /// <summary>
        /// Adds a PID to the grid or updates its value if it is already listed
        /// </summary>
        /// <param name="DataLink">Data link</param>
        /// <param name="PID">PID</param>
        /// <param name="PGNTag">PGN tag, shown when greater than zero</param>
        /// <param name="PIDValue">PID data</param>
        public void SetPID(ECMPlugin.Views.Enums.DATALINK DataLink, ulong PID, uint PGNTag, List<byte> PIDValue)
        {
            if (InvokeRequired)
            {
                SetPIDDelegate del = new SetPIDDelegate(SetPID);
                Invoke(del, DataLink, PID, PGNTag, PIDValue);
            }
            else
            {
                try
                {
                    dgvPIDs.SuspendLayout();
                    ulong InternalPID = 0;
                    string InternalPIDString = string.Empty;
                    // A throwaway PID object with ID 0, used only to turn the bytes into the
                    // ByteValue text.
                    ECMPlugin.Views.Interfaces.IPIDBaseV1 tmpValue = Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<ECMPlugin.Views.Interfaces.IPIDBaseV1, ulong>(0UL);
                    tmpValue.UpdateData(PIDValue, false);
                    //Find the PID in the list
                    int i = 0;
                    for (; i < m_PIDs.Count; i++)
                    {
                        InternalPIDString = m_PIDs[i].PID;
                        // Row PIDs are stored as "0x" text, and HexNumber parsing takes no prefix;
                        // "0x1A2" becomes "1A2", which is 418. Rows that fail to parse never
                        // match.
                        if (InternalPIDString.StartsWith("0x")) { InternalPIDString = InternalPIDString.Substring(2); }
                        if ((ulong.TryParse(InternalPIDString, NumberStyles.HexNumber, null, out InternalPID)) && (InternalPID == PID))
                        {
                            break;
                        }
                    }
                    //See if we are looking at a new row or not
                    if (i == m_PIDs.Count)
                    {
                        //New row, add it and display the info
                        CPIDRow tmpPID = new CPIDRow();
                        // X2 pads to at least two digits: PID 5 gives "0x05", PID 418 gives
                        // "0x1A2".
                        tmpPID.PID = string.Format("0x{0:X2}", PID);
                        // A PGN tag of 0 leaves the PGNTag column unset.
                        if (PGNTag > 0)
                        {
                            tmpPID.PGNTag = string.Format("0x{0:X2}", PGNTag);
                        }
                        ECMPlugin.Views.Interfaces.IPIDDescriptionV1 tmpFPSReason;
                        if (Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDDescription(DataLink, PID, out tmpFPSReason))
                        {
                            tmpPID.Description = tmpFPSReason.Description;                                    
                        }
                        else
                        {
                            tmpPID.Description = "Unknown";
                        }
                        tmpPID.ByteValue = tmpValue.ToString();
                        m_PIDs.Add(tmpPID);                        
                    }
                    else
                    {
                        //Update the fields of the used row
                        CPIDRow tmpRow = m_PIDs[i];
                        // An existing row keeps its description and PGN tag; the PGNTag argument
                        // is not used here.
                        tmpRow.ByteValue = tmpValue.ToString();
                    }
                    dgvPIDs.Invalidate();
                }
                finally
                {
                    // Runs even if the factory or database call throws, so the grid layout is
                    // always resumed.
                    dgvPIDs.ResumeLayout();
                }
            }
        }


        /// <summary>
        /// Event handler for the CellValidating event of the dgvPIDs DataGridView object
        /// </summary>
        /// <param name="sender">Object that raised the event</param>
        /// <param name="e">Data related to event</param>
        void dgvPIDs_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            ECMPlugin.Views.Interfaces.IPIDBaseV1 tmpPID;
            // Only ByteValue cells of real rows are checked; the header row has index -1.
            if ((e.ColumnIndex == byteValueDataGridViewTextBoxColumn.Index) &&
                (e.RowIndex >= 0) && (e.RowIndex < m_PIDs.Count))
            {
                    // The text must be whole hex byte pairs: "0A1F" passes, while "A1F" (odd
                    // length) and "0G" fail. Empty text has even length and passes.
                    string tmpData = e.FormattedValue.ToString().Trim();
                    bool IsGood = true;
                    byte x = 0;
                    //Check validity of the data in the cell -- don't let them put in anything that isn't a byte
                    //Must be divisible by 2 because they are byte datatypes
                    if (tmpData.Length % 2 == 1) { IsGood = false; e.Cancel = true; }
                    else
                    {
                        //Make sure they are all bytes in the data
                        for (int i = 0; (i < tmpData.Length) && (IsGood != false); i += 2)
                        {
                            // Each two-character pair is parsed as one hex byte.
                            if (!(Byte.TryParse(tmpData.Substring(i, 2), NumberStyles.HexNumber, null, out x)))
                            {
                                // Cancelling keeps the editor open with the rejected text.
                                IsGood = false;
                                e.Cancel = true;
                            }
                        }
                    }

                    if (IsGood)
                    {
                        if (GetPIDFromRow(m_PIDs[e.RowIndex], out tmpPID))
                        {
                            tmpPID.UpdateData(tmpData,false);
                            // The value is stored in the database during validation, before the
                            // cell commits.
                            Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(m_CurrentDataLink, tmpPID.PID, tmpPID, true);
                        }
                        else
                        {
                            // The edit is rejected when the row's PID has no stored value.
                            e.Cancel = true;
                        }
                    }
                }
         }

        /// <summary>
        /// Converts the PID Grid Row to a PID
        /// </summary>
        /// <param name="PID">PID Grid Row to convert to a PID</param>
        /// <param name="PIDValue">PID Value of the row converted to a PID</param>
        /// <returns>True if the PID and PID Value exist, false otherwise</returns>
        private bool GetPIDFromRow(CPIDRow PID, out ECMPlugin.Views.Interfaces.IPIDBaseV1 PIDValue)
        {
            bool Result = false;
            PIDValue = null;           
            ECMPlugin.Views.Interfaces.IPIDBaseV1 tmpPID;
            ulong InternalPID;
            // The parse only gates the lookup; the factory gets the PID text itself.
            if (CConversions.TryStringToUInt64(PID.PID, out InternalPID))
            {
                tmpPID = Manager<ECMPlugin.Views.Interfaces.IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<ECMPlugin.Views.Interfaces.IPIDBaseV1, string>(PID.PID);
                Result = Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(m_CurrentDataLink, tmpPID.PID, out PIDValue);
            }

            return Result;
        }

        /// <summary>
         /// Event handler for the SelectedIndexChanged event of the cmbSecLevel ComboBox object
         /// </summary>
         /// <param name="sender">Object that raised the event</param>
         /// <param name="e">Data related to event</param>
        void cmbSecLevel_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Get the new security level from the combo box
            m_SecurityLevel = (ECMPlugin.Views.Enums.SECURITYLEVEL)cmbSecLevel.SelectedItem;
            Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel = m_SecurityLevel;
        }

        /// <summary>
        /// Event handler for the SelectedIndexChange event of the cmbSecMode ComboBox object
        /// </summary>
        /// <param name="sender">Object that raised the event</param>
        /// <param name="e">Data related to event</param>
        void cmbSecMode_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Get the new security mode from the combo box
            m_SecurityMode = (ECMPlugin.Views.Enums.SECURITYMODE)cmbSecMode.SelectedItem;

            // LEVEL enables the level box and the three read modes disable it. Any other mode
            // leaves its enabled state unchanged.
            switch (m_SecurityMode)
            {
                case ECMPlugin.Views.Enums.SECURITYMODE.LOCAL:
                    // Enable the security level combo box
                    cmbSecLevel.Enabled = true;
                    break;

                case ECMPlugin.Views.Enums.SECURITYMODE.Level3_Only:
                case ECMPlugin.Views.Enums.SECURITYMODE.Level2_Only:
                case ECMPlugin.Views.Enums.SECURITYMODE.Level2_and_3:
                    // Disable the security level combo box
                    cmbSecLevel.Enabled = false;
                    break;
            }
            Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityMode = m_SecurityMode;
        }

        /// <summary>
        /// Event handler for the SecurityLevelChanged event of the Managed Object
        /// </summary>
        /// <param name="sender">Object that raised the event</param>
        /// <param name="e">Data related to event</param>
        void ManagedObject_SecurityLevelChanged(object sender, CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL> e)
        {
            // Detached so a level that came from the settings is not written straight back to
            // them.
            cmbSecLevel.SelectedIndexChanged -= new EventHandler(cmbSecLevel_SelectedIndexChanged);
            m_SecurityLevel = e.Setting;
            SetSecurityLevel(e.Setting);
            cmbSecLevel.SelectedIndexChanged += new EventHandler(cmbSecLevel_SelectedIndexChanged);
        }

        private void qualifiedDataToolStripMenuItem_Click(object sender, EventArgs e)
        {
            ECMPlugin.Views.Interfaces.IPIDBaseV1 tmpPID;
            // Nothing happens unless the current row maps to a PID with a stored value.
            if ((dgvPIDs.CurrentRow != null) &&
                (dgvPIDs.CurrentRow.Index >= 0) && (dgvPIDs.CurrentRow.Index < m_PIDs.Count) &&
                (GetPIDFromRow(m_PIDs[dgvPIDs.CurrentRow.Index], out tmpPID)))
            {
                QualifiedDataGrid tmpGrid = new QualifiedDataGrid(tmpPID.QualifiedData);
                if (tmpGrid.ShowDialog(this) == DialogResult.OK)
                {
                    // Only OK writes back; Cancel leaves the PID unchanged.
                    tmpPID.QualifiedData = tmpGrid.QualifiedData;
                    Manager<ECMPlugin.Views.Interfaces.IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(m_CurrentDataLink, tmpPID.PID, tmpPID, true);
                }
            }
        }

        private void cmsQualifiedData_Opening(object sender, CancelEventArgs e)
        {
            // The menu still opens, but with every item disabled when there is no current row.
            if (dgvPIDs.CurrentRow == null)
            {
                cmsPIDGrid.Enabled = false;
            }
            else
            {
                cmsPIDGrid.Enabled = true;
            }
        }

        private void dgvPIDs_MouseDown(object sender, MouseEventArgs e)
        {
            // A right click moves the current cell to the clicked row, because the menu items act
            // on CurrentRow. A click outside any cell clears the selection but leaves the current
            // cell where it was.
            if (e.Button == MouseButtons.Right)
            {
                // Unselect all currently selected cells
                foreach (DataGridViewRow row in dgvPIDs.Rows)
                {
                    row.Selected = false;
                }

                // Select the cell the user clicked on
                DataGridView.HitTestInfo hit = dgvPIDs.HitTest(e.X, e.Y);
                if (hit.RowIndex >= 0 && hit.RowIndex < dgvPIDs.Rows.Count &&
                    hit.ColumnIndex >= 0 && hit.ColumnIndex < dgvPIDs.ColumnCount)
                {
                    dgvPIDs.Rows[hit.RowIndex].Selected = true;
                    dgvPIDs.CurrentCell = dgvPIDs[hit.ColumnIndex, hit.RowIndex];
                }
            }
        }

        private void addPIDToolStripMenuItem_Click(object sender, EventArgs e)
        {
            frmPIDInput tmpInput = new frmPIDInput();
            if (tmpInput.ShowDialog(this) == DialogResult.OK)
            {
                // A new row gets no PGN tag and empty data. If the PID is already listed, its
                // ByteValue is overwritten with the empty-data text.
                SetPID(m_CurrentDataLink, tmpInput.PID, 0, new List<byte>());
            }
        }
     }
}
