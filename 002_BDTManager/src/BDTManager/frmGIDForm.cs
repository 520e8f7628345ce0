/*
 * Edits one CGID in a dialog. The constructor wraps each designer control in a byte-editing
 * helper, creates a default GID with ID 0 and an empty encoding, and loads it through SetGID.
 * Callers can also load a GID through the BaseGID setter. When Save is clicked, the field bytes
 * are joined in a fixed order into one encoding, and a new CGID is built from it with the ID read
 * as hexadecimal. If that fails, an error box is shown and m_CancelClose is set, so the
 * FormClosing handler keeps the dialog open for another try.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using Common.DataType;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using Common;

namespace BDTManager
{
    public partial class frmGIDForm : Form
    {
        private CByteTextBox m_GIDID;
        private CByteTextBox m_Version;
        private CByteTextBox m_Characteristics;
        private CByteTextBox m_DataLength;
        private ByteComboBox m_DataType;
        private CByteTextBox m_VariableSubstructureLength;
        private CByteTextBox m_VariableSubstructure;

        /// <summary>
        /// The GID shown in the controls; after a successful save it is replaced by the newly built
        /// one, which callers read through BaseGID.
        /// </summary>
        private CGID m_BaseGID;

        /// <summary>
        /// Set only when a save fails and read by the FormClosing handler, because the Save
        /// button's DialogResult of OK closes the form right after the click.
        /// </summary>
        private bool m_CancelClose;

        public frmGIDForm()
        {
            InitializeComponent();

            m_GIDID = new CByteTextBox(txtGIDID, false, 4);
            m_Version = new CByteTextBox(txtVersion, true, 1);
            m_Characteristics = new CByteTextBox(txtCharacteristics, false, 1);
            m_DataLength = new CByteTextBox(txtDataLength, false, 2);
            m_VariableSubstructureLength = new CByteTextBox(txtVariableLength, false, 1);
            m_VariableSubstructure = new CByteTextBox(txtVariableSubstructure, false, 0);

            // Built before m_DataType because the ByteComboBox constructor reads
            // m_BaseGID.DataType.
            m_BaseGID = new CGID(0, new List<byte>(), Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
            m_DataType = new ByteComboBox(cmbDataType, m_BaseGID.DataType, 1);

            SetGID(m_BaseGID);

            m_CancelClose = false;
        }

        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            ScaleFactor = 0.0d;
            Offset = 0.0d;
            return true;
        }

        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            ScaleFactor = 0.0d;
            return true;
        }

        public CGID BaseGID
        {
            // Returns the stored object without reading the controls, so edits show up here only
            // after Save has rebuilt m_BaseGID.
            get 
            {
                return m_BaseGID;
            }
            set 
            {
                SetGID(value);
            }
        }

        private void SetGID(CGID BaseGID)
        {
            m_BaseGID = BaseGID;
            m_GIDID.SetValue(m_BaseGID.GIDID);
            m_Version.SetValue(m_BaseGID.Version);
            m_Characteristics.SetValue(m_BaseGID.DataCharacteristics);
            m_DataLength.SetValue(m_BaseGID.DataLength);
            m_DataType.SetValue(m_BaseGID.DataType);
            m_VariableSubstructureLength.SetValue(m_BaseGID.SubstructureLength);
            m_VariableSubstructure.SetValue(m_BaseGID.Substructure, true);
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            List<byte> Encoding = new List<byte>();

            // The order of these AddRange calls fixes the byte layout passed to CGID: version,
            // characteristics, data length, data type, substructure length, then substructure.
            Encoding.AddRange(m_Version.ByteData);
            Encoding.AddRange(m_Characteristics.ByteData);
            Encoding.AddRange(m_DataLength.ByteData);
            Encoding.AddRange(m_DataType.ByteData);
            Encoding.AddRange(m_VariableSubstructureLength.ByteData);
            Encoding.AddRange(m_VariableSubstructure.ByteData);

            try
            {
                // An empty ID gives GID 0; otherwise the text is parsed as hex, so "1A" gives 26.
                // Text that is not hex, or a value above FFFFFFFF, throws and ends up in the catch
                // below, as does any exception from the CGID constructor.
                if (m_GIDID.Value != string.Empty)
                {
                    m_BaseGID = new CGID(Convert.ToUInt32(m_GIDID.Value, 16), Encoding, Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
                }
                else
                {
                    m_BaseGID = new CGID(0, Encoding, Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
                }
                m_CancelClose = false;
            }
            catch (Exception Ex)
            {
                MessageBox.Show(this, Ex.Message, "Save Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // Keeps the dialog open after the error box, so the user's input is not lost.
                m_CancelClose = true;
            }
        }

        private void txtVariableLength_TextChanged(object sender, EventArgs e)
        {
            // The text is taken as the number of substructure bytes, and empty text counts as
            // zero; for example "10" sets a length of 16.
            if (txtVariableLength.Text == string.Empty)
            {
                m_VariableSubstructure.Length = 0;
            }
            else
            {
                // Read as hex, like the ID.
                m_VariableSubstructure.Length = Convert.ToInt32(txtVariableLength.Text, 16);
            }
        }

        private void frmGIDForm_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Set by a failed save, it cancels only the close that follows and is then cleared.
            e.Cancel = m_CancelClose;
            m_CancelClose = false;
        }
    }
}
