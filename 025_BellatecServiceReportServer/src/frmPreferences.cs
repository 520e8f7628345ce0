/*
 * Builds the preferences dialog in code from the Preferences singleton and writes everything back
 * only when OK is pressed. The constructor loads four code tables and lays out four tabs: plain
 * fields, a section grid driven by the Sections table, and two pairs of code grids bound directly
 * to those DataTables. The section grid reads and writes ViewOptions properties by reflection, so
 * each grid row must stay at the same index as its Sections entry. OK copies the controls back,
 * saves the preferences and code tables to file and asks parentUC to refresh; Cancel closes
 * without writing any of it back.
 */
namespace Bellatec.ServiceReportServer
{
    using System;
    using System.Data;
    using System.Drawing;
    using System.IO;
    using System.Reflection;
    using System.Windows.Forms;
    using System.Xml;
    using Bellatec.ServiceReport.UserControls;
    using Bellatec.ServiceReport.Utility;
    using R = Bellatec.ServiceReportServer.Resources.Resx.ServiceReportServer;

    /// <summary>
    /// Preferences dialog: user and default segment information, save/export locations, SIS
    /// header import, report title and language, the sections each report view shows, and the
    /// labor, charge, job and component code lists. OK saves them and refreshes the report.
    /// </summary>
    internal class frmPreferences : Form
    {
        // Section names shown, and the ViewOptions property behind each.
        private static readonly string[,] Sections =
        {
            { R.srsrv_frmPreferences_sectionReportHeader, "ShowReportHeader" },
            { R.srsrv_frmPreferences_sectionTruck, "ShowTruck" },
            { R.srsrv_frmPreferences_sectionSegmentInfo, "ShowSegmentInfo" },
            { R.srsrv_frmPreferences_sectionPartCausingFailure, "ShowPartsCausingFailure" },
            { R.srsrv_frmPreferences_sectionLabor, "ShowLabor" },
            { R.srsrv_frmPreferences_sectionLaborInOutTime, "ShowLaborInOut" },
            { R.srsrv_frmPreferences_sectionMiscCosts, "ShowMiscCosts" },
            { R.srsrv_frmPreferences_sectionMileage, "ShowMileage" },
            { R.srsrv_frmPreferences_sectionRepairBackground, "ShowRepairBackground" },
            { R.srsrv_frmPreferences_sectionWorkorderClosing, "ShowWorkOrderClosing" },
            { R.srsrv_frmPreferences_sectionAdditionalOpportunities, "ShowAdditionalOpportunities" },
            { R.srsrv_frmPreferences_sectionParts, "ShowParts" },
            { R.srsrv_frmPreferences_sectionApplicationData, "ShowApplicationData" },
            { R.srsrv_frmPreferences_sectionFileAttachments, "ShowAttachments" },
        };

        private readonly ParentUC parentUC;
        /// <summary>
        /// The shared instance is read when the controls are filled and edited in place on OK.
        /// </summary>
        private readonly Preferences preferences = Preferences.Instance;
        /// <summary>
        /// Internal, so these fields are visible outside the class; PreferencesPage fills them from
        /// preferences, and buttonOK_Click reads them back.
        /// </summary>
        internal readonly TextBox textEmployeeId = new TextBox(), textDealerCode = new TextBox(), textSegmentNumber = new TextBox(),
            textSegmentName = new TextBox(), textSaveLocation = new TextBox(), textExportLocation = new TextBox(), textCustomerReportTitle = new TextBox();
        internal readonly CheckBox checkSaveLocation = new CheckBox(), checkExportLocation = new CheckBox(), checkImportSIS = new CheckBox();
        internal readonly ComboBox comboLanguage = new ComboBox();
        internal readonly DataGridView gridSections = new DataGridView();
        /// <summary>
        /// Fetched once in the constructor and bound to the code grids, so grid edits land in these
        /// tables, which OK then saves.
        /// </summary>
        internal readonly DataTable laborCodes, chargeCodes, jobCodes, componentCodes;
        /// <summary>
        /// Has no DialogResult of its own: buttonOK_Click sets it only after everything is saved,
        /// whereas Cancel closes through its DialogResult.
        /// </summary>
        internal readonly Button buttonOK = new Button();

        public frmPreferences(ParentUC parentUC)
        {
            this.parentUC = parentUC;
            this.Text = R.srsrv_frmPreferences_title;
            this.ClientSize = new Size(620, 460);
            this.StartPosition = FormStartPosition.CenterParent;
            // The tables must exist before CodeGrid binds them further down.
            laborCodes = preferences.GetLaborCodeTable();
            chargeCodes = preferences.GetChargeCodeTable();
            jobCodes = preferences.GetJobCodeTable();
            componentCodes = preferences.GetComponentCodeTable();

            TabControl tabs = new TabControl();
            // All positions are fixed pixels inside the 620 by 460 client area; the tabs cover 604
            // by 404 from (8, 8), which leaves the strip at y 424 for the buttons.
            tabs.SetBounds(8, 8, 604, 404);
            tabs.TabPages.Add(PreferencesPage());
            tabs.TabPages.Add(DisplayPage());
            TabPage codes = new TabPage(R.srsrv_frmPreferences_tabPageLaborChargeCodes);
            AddLabel(codes, R.srsrv_frmPreferences_labelLaborChargeCodesHeader, 8, 8, 580, 32);
            // Each tab pairs two 280-pixel grids: one at x 8 and one at x 300.
            codes.Controls.Add(CodeGrid(laborCodes, 8, 44, 280));
            codes.Controls.Add(CodeGrid(chargeCodes, 300, 44, 280));
            tabs.TabPages.Add(codes);
            TabPage jobs = new TabPage(R.srsrv_frmPreferences_tabPageJobComponentCodes);
            AddLabel(jobs, R.srsrv_frmPreferences_labelJobComponentCodesHeader, 8, 8, 580, 32);
            jobs.Controls.Add(CodeGrid(jobCodes, 8, 44, 280));
            jobs.Controls.Add(CodeGrid(componentCodes, 300, 44, 280));
            tabs.TabPages.Add(jobs);

            buttonOK.Text = R.srsrv_frmPreferences_buttonOK;
            buttonOK.SetBounds(452, 424, 75, 26);
            buttonOK.Click += new EventHandler(buttonOK_Click);
            Button buttonCancel = new Button();
            buttonCancel.Text = R.srsrv_frmPreferences_buttonCancel;
            buttonCancel.SetBounds(536, 424, 75, 26);
            buttonCancel.DialogResult = DialogResult.Cancel;
            this.Controls.AddRange(new Control[] { tabs, buttonOK, buttonCancel });
            // Enter runs OK's click handler, and Esc closes through the Cancel button.
            this.AcceptButton = buttonOK;
            this.CancelButton = buttonCancel;
        }

        private static void AddLabel(Control parent, string text, int x, int y, int width, int height)
        {
            Label label = new Label();
            label.Text = text;
            label.SetBounds(x, y, width, height);
            parent.Controls.Add(label);
        }

        /// <summary>
        /// Lays out one row: the label at x 8, moved down 3 pixels to line up with the field, and
        /// the field from x 192, 380 wide; callers space the rows 26 pixels apart (10, 36, 62 and
        /// so on).
        /// </summary>
        private static void AddField(Control parent, string label, Control field, int y)
        {
            AddLabel(parent, label, 8, y + 3, 180, 20);
            field.SetBounds(192, y, 380, 20);
            parent.Controls.Add(field);
        }

        private TabPage PreferencesPage()
        {
            TabPage page = new TabPage(R.srsrv_frmPreferences_tabPagePreferences);
            textEmployeeId.Text = preferences.DefaultEmployeeID;
            textDealerCode.Text = preferences.DefaultDealerCode;
            textSegmentNumber.Text = preferences.DefaultSegmentNumber;
            textSegmentName.Text = preferences.DefaultSegmentName;
            checkSaveLocation.Checked = preferences.UseDefaultSaveLocation;
            textSaveLocation.Text = preferences.DefaultSaveLocation;
            checkExportLocation.Checked = preferences.UseDefaultExportLocation;
            textExportLocation.Text = preferences.DefaultExportLocation;
            checkImportSIS.Checked = preferences.ImportSISHeaderInfo;
            textCustomerReportTitle.Text = preferences.CustomerReportTitle;
            checkSaveLocation.Text = R.srsrv_frmPreferences_checkBoxDefaultSaveLocation;
            checkExportLocation.Text = R.srsrv_frmPreferences_checkBoxDefaultExportLocation;
            checkImportSIS.Text = R.srsrv_frmPreferences_checkBoxImportSISHeaderData;
            AddField(page, R.srsrv_frmPreferences_labelEmployeeId, textEmployeeId, 10);
            AddField(page, R.srsrv_frmPreferences_labelDealerCode, textDealerCode, 36);
            AddField(page, R.srsrv_frmPreferences_labelDefaultSegmentNumber, textSegmentNumber, 62);
            AddField(page, R.srsrv_frmPreferences_labelDefaultSegmentName, textSegmentName, 88);
            // These rows have empty labels because the check boxes carry their own text.
            AddField(page, string.Empty, checkSaveLocation, 114);
            AddField(page, string.Empty, textSaveLocation, 140);
            AddField(page, string.Empty, checkExportLocation, 166);
            AddField(page, string.Empty, textExportLocation, 192);
            AddField(page, string.Empty, checkImportSIS, 218);
            AddField(page, R.srsrv_frmPreferences_labelCustomerReportTitle, textCustomerReportTitle, 244);
            AddField(page, R.srsrv_frmPreferences_labelLanguageTemplateSelection, comboLanguage, 270);
            // DropDownList allows only the listed languages; each item is a pair whose Key (the
            // language id) is the value and whose Value (the display name) is the text shown.
            comboLanguage.DropDownStyle = ComboBoxStyle.DropDownList;
            comboLanguage.DisplayMember = "Value";
            comboLanguage.ValueMember = "Key";
            comboLanguage.DataSource = new System.Collections.ArrayList(LabelLanguages());
            // If no item ends up selected, buttonOK_Click sees a null SelectedValue and falls back
            // to the default language.
            comboLanguage.SelectedValue = preferences.PrintLanguage;
            return page;
        }

        /// <summary>The languages that have a label file, named from the language name file.</summary>
        private static System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, string>> LabelLanguages()
        {
            // Each label file gives an id made of the last LanguageIDLength characters of its name
            // without extension; a shorter name makes Substring throw. The display name is read
            // from the language name file of DefaultLanguage. A missing folder or name file
            // throws, and that exception escapes through the dialog constructor.
            var languages = new System.Collections.Generic.List<System.Collections.Generic.KeyValuePair<string, string>>();
            string labelFolder = RegHelper.GetLanguageLabelPath();
            XmlDocument names = new XmlDocument();
            names.Load(RegHelper.GetLangNamePath() + Constants.LangNameFilePrefix + Constants.DefaultLanguage + Constants.LangNameFileExtension);
            foreach (string file in Directory.GetFiles(labelFolder, Constants.LabelFileWildcard))
            {
                string id = Path.GetFileNameWithoutExtension(file);
                id = id.Substring(id.Length - Constants.LanguageIDLength);
                XmlNode name = null;
                foreach (XmlNode node in names.SelectNodes(Constants.XPathLangNameStrings))
                {
                    // The loop does not stop at a match, so when several node names end with the
                    // id, the last one wins; with no match the id itself is shown.
                    if (node.Name.EndsWith(id, StringComparison.OrdinalIgnoreCase)) name = node;
                }
                languages.Add(new System.Collections.Generic.KeyValuePair<string, string>(id, name == null ? id : name.InnerText));
            }
            return languages;
        }

        private TabPage DisplayPage()
        {
            TabPage page = new TabPage(R.srsrv_frmPreferences_tabPageDisplayPrintOptions);
            gridSections.SetBounds(8, 8, 580, 360);
            // Without a blank new row, grid row i matches Sections row i, which buttonOK_Click
            // relies on.
            gridSections.AllowUserToAddRows = false;
            gridSections.Columns.Add(new DataGridViewTextBoxColumn { HeaderText = R.srsrv_frmPreferences_ColumnSection, ReadOnly = true, Width = 250 });
            gridSections.Columns.Add(new DataGridViewCheckBoxColumn { HeaderText = R.srsrv_frmPreferences_ColumnServiceReport });
            gridSections.Columns.Add(new DataGridViewCheckBoxColumn { HeaderText = R.srsrv_frmPreferences_ColumnCustomerReport });
            for (int i = 0; i < Sections.GetLength(0); i++)
            {
                // The property is found by the name in Sections; a name that ViewOptions lacks
                // gives null, and the next line then throws.
                PropertyInfo show = typeof(ViewOptions).GetProperty(Sections[i, 1]);
                // Columns in order: section name, service report flag, customer report flag.
                gridSections.Rows.Add(Sections[i, 0], show.GetValue(preferences.ServiceReportViewOptions, null), show.GetValue(preferences.CustomerReportViewOptions, null));
            }
            page.Controls.Add(gridSections);
            return page;
        }

        /// <summary>
        /// Bound straight to the table, so edits write into the DataTable, and the columns are
        /// generated from the table's columns.
        /// </summary>
        private static DataGridView CodeGrid(DataTable codes, int x, int y, int width)
        {
            DataGridView grid = new DataGridView();
            grid.SetBounds(x, y, width, 320);
            grid.DataSource = codes;
            grid.DataBindingComplete += delegate
            {
                // The "code - description" column is built from the other two.
                foreach (DataGridViewColumn column in grid.Columns)
                {
                    // Hides every column whose name ends in CodeDesc and shows the rest; this runs
                    // on each binding completion, so regenerated columns are hidden again.
                    column.Visible = !column.Name.EndsWith("CodeDesc");
                }
            };
            return grid;
        }

        private void buttonOK_Click(object sender, EventArgs e)
        {
            // Validates the focused control first, so its pending edit is committed before the
            // values are read.
            this.Validate();
            preferences.DefaultEmployeeID = textEmployeeId.Text;
            preferences.DefaultDealerCode = textDealerCode.Text;
            preferences.DefaultSegmentNumber = textSegmentNumber.Text;
            preferences.DefaultSegmentName = textSegmentName.Text;
            preferences.UseDefaultSaveLocation = checkSaveLocation.Checked;
            preferences.DefaultSaveLocation = textSaveLocation.Text;
            preferences.UseDefaultExportLocation = checkExportLocation.Checked;
            preferences.DefaultExportLocation = textExportLocation.Text;
            preferences.ImportSISHeaderInfo = checkImportSIS.Checked;
            preferences.CustomerReportTitle = textCustomerReportTitle.Text;
            // A null value means no language was selected; the user is told, and DefaultLanguage
            // is saved instead.
            if (comboLanguage.SelectedValue == null)
            {
                MessageBox.Show(R.srsrv_frmMain_promptLanguageChange, this.Text);
                preferences.PrintLanguage = Constants.DefaultLanguage;
            }
            else
            {
                preferences.PrintLanguage = (string)comboLanguage.SelectedValue;
            }
            // Commits a check box still in edit so its Value holds the new state;
            // Convert.ToBoolean turns a null cell into false.
            gridSections.EndEdit();
            for (int i = 0; i < Sections.GetLength(0); i++)
            {
                PropertyInfo show = typeof(ViewOptions).GetProperty(Sections[i, 1]);
                // Cells[1] is the service report column and Cells[2] the customer report column,
                // in the order DisplayPage added them.
                show.SetValue(preferences.ServiceReportViewOptions, Convert.ToBoolean(gridSections.Rows[i].Cells[1].Value), null);
                show.SetValue(preferences.CustomerReportViewOptions, Convert.ToBoolean(gridSections.Rows[i].Cells[2].Value), null);
            }
            // The preferences are written with the editor's ExecutionMode, then each code table to
            // its own file; if a write fails part way, earlier files stay written and the dialog
            // stays open, because DialogResult is set only at the end.
            preferences.SavePreferencesToFile(parentUC.ExecutionMode);
            preferences.SaveLaborCodesToFile(laborCodes);
            preferences.SaveChargeCodesToFile(chargeCodes);
            preferences.SaveJobCodesToFile(jobCodes);
            preferences.SaveComponentCodesToFile(componentCodes);
            // Called after every save, so the editor picks up the values just written.
            parentUC.RefreshPreferences();
            // Setting DialogResult closes the modal dialog and returns OK to ShowPreferences.
            this.DialogResult = DialogResult.OK;
        }
    }
}
