/*
 * Lets the user pick a base language and a new language, edit their labels side by side in a grid,
 * then save or delete the new language's label file through a LanguageTemplateManager. The grid is
 * bound to the manager's LanguageTable, so whatever the manager loads into that table shows at
 * once, and edits in the grid go straight back into it. The combo boxes only forward their
 * selection to the manager's NewLanguage and BaseLanguage properties.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.Forms
{
	/// <summary>
	/// Edits a language template: the labels of a base language beside their translation into a
	/// new language, saved as that language's label file (LanguageTemplateManager).
	/// </summary>
	internal class LanguageTemplateForm : Form
	{
		private readonly LanguageTemplateManager manager = new LanguageTemplateManager();
		private readonly ComboBox cboBase = new ComboBox();
		private readonly ComboBox cboNew = new ComboBox();
		private readonly DataGridView dgvLabels = new DataGridView();
		private readonly Button btnSave = new Button();
		private readonly Button btnDelete = new Button();
		private readonly Button btnClose = new Button();

		public LanguageTemplateForm(int executionMode)
		{
			// Set before any of the manager's language lists or its table is read below.
			manager.ExecutionMode = executionMode;
			this.Text = "Language Template";
			this.Name = "LanguageTemplateForm";
			this.StartPosition = FormStartPosition.CenterParent;
			this.ClientSize = new Size(640, 480);
			cboBase.SetBounds(10, 10, 240, 21);
			cboBase.Name = "cboBase";
			cboBase.DropDownStyle = ComboBoxStyle.DropDownList;
			cboNew.SetBounds(260, 10, 240, 21);
			cboNew.Name = "cboNew";
			cboNew.DropDownStyle = ComboBoxStyle.DropDownList;
			dgvLabels.SetBounds(10, 40, 620, 390);
			dgvLabels.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			dgvLabels.AllowUserToAddRows = false;
			dgvLabels.AllowUserToDeleteRows = false;
			dgvLabels.DataSource = manager.LanguageTable;
			btnSave.SetBounds(394, 442, 75, 26);
			btnSave.Text = "Save";
			btnSave.Name = "btnSave";
			btnDelete.SetBounds(474, 442, 75, 26);
			btnDelete.Text = "Delete";
			btnClose.SetBounds(554, 442, 75, 26);
			btnClose.Text = "Close";
			btnClose.DialogResult = DialogResult.Cancel;
			btnSave.Click += new EventHandler(btnSave_Click);
			btnDelete.Click += new EventHandler(btnDelete_Click);
			this.Controls.AddRange(new Control[] { cboBase, cboNew, dgvLabels, btnSave, btnDelete, btnClose });
			this.CancelButton = btnClose;

			// The new language is chosen before the base one, because loading the base language
			// also fills in the new language's translations.
			cboNew.DataSource = manager.AllLanguageList;
			cboNew.DisplayMember = "Name";
			cboNew.ValueMember = "Value";
			cboBase.DataSource = manager.AvailableLanguageList;
			cboBase.DisplayMember = "Name";
			cboBase.ValueMember = "Value";
			// The handlers are called directly and attached only afterwards, so binding the two
			// lists does not run them. These calls push each list's initial selection to the
			// manager.
			cboNew_SelectedIndexChanged(cboNew, EventArgs.Empty);
			cboBase_SelectedIndexChanged(cboBase, EventArgs.Empty);
			cboNew.SelectedIndexChanged += new EventHandler(cboNew_SelectedIndexChanged);
			cboBase.SelectedIndexChanged += new EventHandler(cboBase_SelectedIndexChanged);
		}

		private void cboNew_SelectedIndexChanged(object sender, EventArgs e)
		{
			// SelectedValue is the item's Value member. The type test skips the update when
			// nothing is selected, as with an empty list.
			if (cboNew.SelectedValue is Language) manager.NewLanguage = (Language)cboNew.SelectedValue;
		}

		private void cboBase_SelectedIndexChanged(object sender, EventArgs e)
		{
			if (cboBase.SelectedValue is Language) manager.BaseLanguage = (Language)cboBase.SelectedValue;
		}

		private void btnSave_Click(object sender, EventArgs e)
		{
			// Validate and EndEdit commit the cell being typed into the bound table; without them
			// the last edit would be missing from what is saved.
			this.Validate();
			dgvLabels.EndEdit();
			manager.SaveLanguageXML();
		}

		private void btnDelete_Click(object sender, EventArgs e)
		{
			manager.DeleteLanguageTemplate();
			// Rebinding reads the base language list again after the delete.
			cboBase.DataSource = manager.AvailableLanguageList;
		}
	}
}
