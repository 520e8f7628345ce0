/*
 * Edits a dependent block through a list of doubles and a GID field kept apart from the block. The
 * DependentVar setter loads both. The GID, Add and Delete buttons change only the form's own list
 * and GID, and Save builds a new CDependentVarBlock from them. frmNumeric supplies each added
 * value and frmGIDForm the GID, both shown modally. Set DependentVar before ShowDialog to edit an
 * existing block, and read it back only after an OK result.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Common.DataType;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;

namespace BDTManager
{
    /// <summary>
    /// Dialog that edits one dependent value block (0x4220): its GID and its values. DependentVar
    /// holds the result after Save. The sibling of frmIndependentDimensionBlock.
    /// </summary>
    public class frmDependentBlock : Form
    {
        private ListBox lstValues;
        private Button btnGID;
        private Button btnAdd;
        private Button btnDelete;
        private Button btnSave;
        private Button btnCancel;
        private CGID m_BaseGID;
        private CDependentVarBlock m_DependentVar;

        public frmDependentBlock()
        {
            this.lstValues = new ListBox();
            this.btnGID = new Button();
            this.btnAdd = new Button();
            this.btnDelete = new Button();
            this.btnSave = new Button();
            this.btnCancel = new Button();
            this.lstValues.SetBounds(12, 12, 120, 95);
            this.btnGID.SetBounds(144, 12, 75, 23);
            this.btnGID.Text = "GID";
            this.btnGID.Click += new EventHandler(this.btnGID_Click);
            this.btnAdd.SetBounds(144, 41, 75, 23);
            this.btnAdd.Text = "Add";
            this.btnAdd.Click += new EventHandler(this.btnAdd_Click);
            this.btnDelete.SetBounds(144, 70, 75, 23);
            this.btnDelete.Text = "Delete";
            this.btnDelete.Click += new EventHandler(this.btnDelete_Click);
            this.btnSave.SetBounds(12, 117, 75, 23);
            this.btnSave.Text = "Save";
            this.btnSave.Click += new EventHandler(this.btnSave_Click);
            this.btnCancel.SetBounds(97, 117, 75, 23);
            this.btnCancel.Text = "Cancel";
            // Cancel closes the dialog through its DialogResult without running Save, so
            // DependentVar still returns the block last assigned.
            this.btnCancel.DialogResult = DialogResult.Cancel;
            this.Controls.AddRange(new Control[] { this.lstValues, this.btnGID, this.btnAdd, this.btnDelete, this.btnSave, this.btnCancel });
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(231, 152);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Dependent Block";

            // These defaults let a new block be made without calling the setter: GID id 0 with no
            // encoding bytes, bound to the plug-in's database object, and an empty block with
            // count 0.
            this.m_BaseGID = new CGID(0, new List<byte>(), Manager<IPluginDatabaseInterfaceV1, CBDTPluginManager>.ManagedObject);
            this.m_DependentVar = new CDependentVarBlock(0, new List<byte>(), 0);
        }

        public CDependentVarBlock DependentVar
        {
            get { return this.m_DependentVar; }
            set
            {
                this.m_DependentVar = value;
                // The form keeps its own CGID built from the block's, so GID edits reach the block
                // only through Save.
                this.m_BaseGID = new CGID(value.BaseGID);
                this.lstValues.Items.Clear();
                // Values appear in DataPoints order as boxed doubles, which Save converts back.
                foreach (double Point in value.DataPoints)
                {
                    this.lstValues.Items.Add(Point);
                }
            }
        }

        private void btnGID_Click(object sender, EventArgs e)
        {
            frmGIDForm GIDForm = new frmGIDForm();
            GIDForm.BaseGID = this.m_BaseGID;
            if (GIDForm.ShowDialog() == DialogResult.OK)
            {
                // Only an OK result replaces the GID; a cancelled GID dialog leaves the previous
                // one.
                this.m_BaseGID = new CGID(GIDForm.BaseGID);
            }
        }

        private void btnAdd_Click(object sender, EventArgs e)
        {
            frmNumeric AddForm = new frmNumeric();
            if (AddForm.ShowDialog() == DialogResult.OK)
            {
                this.lstValues.Items.Add(AddForm.Value);
            }
        }

        private void btnDelete_Click(object sender, EventArgs e)
        {
            // SelectedIndex is -1 when no value is selected, so Delete then does nothing.
            if (this.lstValues.SelectedIndex >= 0)
            {
                this.lstValues.Items.RemoveAt(this.lstValues.SelectedIndex);
            }
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            List<double> DataPoints = new List<double>();
            foreach (object Item in this.lstValues.Items)
            {
                DataPoints.Add(Convert.ToDouble(Item));
            }

            // Save replaces m_DependentVar with a new block rather than changing the one given to
            // the setter. Its count is the number of list items, so three values give count 3. The
            // encoding comes from casting the GID to CGIDEncoding.
            this.m_DependentVar = new CDependentVarBlock(this.m_BaseGID.GIDID, ((CGIDEncoding)this.m_BaseGID).Encoding, (ushort)DataPoints.Count);
            this.m_DependentVar.SetDecodedData(DataPoints);
            // Setting DialogResult closes the modal dialog with OK, which callers check before
            // reading DependentVar.
            this.DialogResult = DialogResult.OK;
        }
    }
}
