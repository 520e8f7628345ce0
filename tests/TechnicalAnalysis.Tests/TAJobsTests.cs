/*
 * Runs the jobs of the TA program on the window that the TAWindow base class prepares. Controls
 * are set through Control<T> by designer name, and results are checked in the static TAHeader
 * fields that the header controls fill. Dialogs answers message boxes, keeps their texts for the
 * asserts and hands named dialogs to a handler, so no modal window blocks a test. Files are
 * written by saving and read back with XmlDocument; the first test instead starts TA.exe under
 * mono as a separate process.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;

namespace TechnicalAnalysis.Tests
{
    // Issue 15 jobs: start, header, product family and template, checklist editing, open, save, exit.
    public class TAJobsTests : TAWindow
    {
        [Fact]
        public void StartsFromItsEntryPoint_ASecondStartEndsAndLeavesTheFirstRunning()
        {
            string log = LogFile();
            // Lines already in the log are counted, so only entries written by this launch are
            // searched.
            int before = File.Exists(log) ? File.ReadAllLines(log).Length : 0;
            Func<bool> launched = () => File.Exists(log) && File.ReadAllLines(log).Skip(before).Any(l => l.Contains("TA Launched"));
            // The path is quoted so that a folder with spaces stays one argument.
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "TA.exe") + "\"");
            // Starts mono directly, not through the shell.
            start.UseShellExecute = false;
            using (Process ta = Process.Start(start))
            {
                try
                {
                    // Waits until the launch is logged, the program ends or 90 seconds pass.
                    for (DateTime end = DateTime.Now.AddSeconds(90); !launched() && !ta.HasExited && DateTime.Now < end; )
                        Thread.Sleep(200);
                    Assert.True(launched());
                    Assert.False(ta.HasExited);
                    using (Process second = Process.Start(start))
                    {
                        // The second instance must end on its own; if it does not, it is killed so
                        // that no process is left behind.
                        bool ended = second.WaitForExit(60000);
                        if (!ended) second.Kill();
                        Assert.True(ended);
                    }
                    Assert.False(ta.HasExited);
                }
                finally
                {
                    // Ends the first instance whatever the asserts found.
                    if (!ta.HasExited) ta.Kill();
                }
            }
        }

        [Fact]
        public void HeaderIsEnteredAndSavingWithoutSerialNumberOrFamilyIsRefused()
        {
            Control<TextBox>("txtModel").Text = "950H";
            Control<TextBox>("txtInspector").Text = "J. Smith";
            Control<TextBox>("txtTemperature").Text = "21.5";
            // Index 1 of the units list sets the temperature option to F, as checked below.
            Control<ComboBox>("cboUnits").SelectedIndex = 1;
            Control<TextBox>("txtSMU").Text = "1200";
            Assert.Equal("950H", TAHeader.strModel);
            Assert.Equal("J. Smith", TAHeader.strInspector);
            // The text "21.5" is parsed into the decimal 21.5.
            Assert.Equal(21.5m, TAHeader.decTemparature);
            Assert.Equal("F", TAHeader.strTempOption);
            Assert.Equal(1200m, TAHeader.decSMU);
            // The maker is set even though no choice was made.
            Assert.Equal("Bellatec Inc.", TAHeader.strCboManufacturer);

            using (Dialogs dialogs = new Dialogs())
            {
                // A serial number made only of whitespace counts as none.
                Control<TextBox>("txtSerialNo").Text = "  ";
                header.SaveTAFile();
                Control<TextBox>("txtSerialNo").Text = "ZZZ00001";
                // ZZZ has no product family, so the second save is refused for that reason.
                header.SaveTAFile();
                Assert.Equal(new[] { "Enter a serial number before saving.", "Select a product family." }, dialogs.Messages);
            }
        }

        [Fact]
        public void ProductFamilyAndTemplateMakeTheChecklist()
        {
            NewChecklist("1LW00123");
            // The family follows from the serial prefix 1LW.
            Assert.Equal("Wheel Loader", navigation.cboProductTypes.SelectedItem);
            TreeView tree = Control<TreeView>("tvwInspections");
            Assert.Equal(new[] { "TA1", "TA2", "Daily", "PM" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
            // TA1/TA2 from the authored template, Daily/PM from the database segments of the serial number.
            Assert.Equal(new[] { "Engine", "Hydraulic System", "Overall System Status" }, Node("TA1", null).Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal(new[] { "Engine", "Hydraulics" }, Node("Daily", null).Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal(new[] { "Every 250 Service Hours" }, Node("PM", null).Nodes.Cast<TreeNode>().Select(n => n.Text));

            // Another manufacturer: every family is offered, the one picked comes from its template alone.
            Control<ComboBox>("cboManufacturer").SelectedIndex = 1;
            NewChecklist("AB123");
            Assert.Equal(new[] { "Excavator", "Wheel Loader" }, navigation.cboProductTypes.Items.Cast<string>().OrderBy(s => s));
            // No family is chosen for this maker until one is picked.
            Assert.Equal(-1, navigation.cboProductTypes.SelectedIndex);
            navigation.cboProductTypes.SelectedItem = "Excavator";
            // Picking a family rebuilds the tree, this time without database segments.
            Assert.Equal(new[] { "TA1", "TA2" }, tree.Nodes.Cast<TreeNode>().Select(n => n.Text));
            Assert.Equal("Undercarriage", Node("TA1", null).Nodes[0].Text);
        }

        [Fact]
        public void EditingTestsChangesTheChecklist()
        {
            NewChecklist("1LW00123");
            DataView engine = Select("TA1", "Engine");
            Assert.Equal(new[] { "Oil leaks", "Belt condition" }, engine.Cast<DataRowView>().Select(r => r["description"].ToString()));
            Assert.Contains("SEBU0001", navigation.rtbTechTip.Text);
            // Loading a checklist does not mark it as changed.
            Assert.False(header.IsDirty());

            // Edits in the grid's view write through to the checklist and mark it as changed.
            engine[0]["status"] = "Action";
            engine[0]["comments"] = "Leak at the oil pan";
            Assert.Equal("Action", ChecklistTest("Oil leaks")["status"]);
            Assert.Equal("Leak at the oil pan", ChecklistTest("Oil leaks")["comments"]);
            Assert.True(header.IsDirty());

            // A TA2 measurement needs its units before the row may be left.
            DataView hydraulics = Select("TA2", "Hydraulic System");
            hydraulics[0]["observation"] = 34100m;
            hydraulics[0]["units"] = "";
            // The row change is refused while the units are empty and accepted once they are set.
            Assert.False(navigation.DataGrid_ValidateRowChange(false));
            hydraulics[0]["units"] = "kPa";
            Assert.True(navigation.DataGrid_ValidateRowChange(false));
            // The decimal 34100 is stored as the text "34100".
            Assert.Equal("34100", ChecklistTest("Main relief pressure")["observation"]);

            // PM items carry the notes and parts of the database in their tech tip.
            Select("PM", "Every 250 Service Hours");
            // 1R-0750 is the same part that the database lists for the PM segment.
            Assert.Contains("Part-no: 1R-0750", navigation.rtbTechTip.Text);
        }

        [Fact]
        public void SavedInspectionOpensAgain()
        {
            // SavedInspection returns the path of the file it saved, and after the save nothing is
            // left unsaved.
            string file = SavedInspection("1LW00123");
            Assert.False(header.IsDirty());
            XmlDocument saved = new XmlDocument();
            saved.Load(file);
            Assert.Equal("1LW00123", saved.SelectSingleNode("analysis/header/serialnumber").InnerText);
            Assert.Equal("Action", saved.SelectSingleNode("analysis/inspections[@type='TA1']/system[@name='Engine']/test/status").InnerText);
            // There is one inspections element per tree section: TA1, TA2, Daily and PM.
            Assert.Equal(4, saved.SelectNodes("analysis/inspections").Count);
            // A temperature saved where the decimal separator is a comma.
            saved.SelectSingleNode("analysis/header/temperature").InnerText = "21,5";
            saved.Save(file);

            // Opened as the program's argument, as a file association would start it.
            TAHeader.strSerialNo = "";
            TAHeader.strInspector = "";
            // The file is passed in the program's argument list.
            using (TAMainForm opened = new TAMainForm(new[] { file }))
            {
                opened.Show();
                // Processes pending messages before the checks.
                Application.DoEvents();
                Assert.Equal("1LW00123", TAHeader.strSerialNo);
                Assert.Equal("J. Smith", TAHeader.strInspector);
                // The comma-separated "21,5" is read as 21.5.
                Assert.Equal(21.5m, TAHeader.decTemparature);
                TAInspectionNavigationUI openedNavigation = Ui.Find<TAInspectionNavigationUI>(opened, "TANavigationInspection");
                Assert.Equal("Wheel Loader", openedNavigation.cboProductTypes.SelectedItem);
                Assert.Equal(4, Ui.Find<TreeView>(opened, "tvwInspections").Nodes.Count);
                Assert.Equal("Action", ChecklistTest("Oil leaks")["status"]);
            }
        }

        [Fact]
        public void SaveAsTemplateKeepsTheDefinitionOnly()
        {
            SavedInspection("1LW00123");
            // An inspection's file name is the serial number followed by the inspection date as
            // month, day and four-digit year.
            Assert.Equal("1LW00123_" + TAHeader.dtInspectionDate.ToString("MMddyyyy"), header.GetFileName(false));
            // The selection dialog is answered by choosing model and pressing OK.
            using (Dialogs dialogs = new Dialogs().On("frmSelectProdCatDlg", f =>
            {
                Ui.Find<RadioButton>(f, "rbModel").Checked = true;
                Ui.Find<Button>(f, "btnOK").PerformClick();
            }))
            {
                Control<TextBox>("txtModel").Text = "950H";
                // With model chosen, the template name uses the model instead of the serial
                // number.
                Assert.Equal("950H_" + TAHeader.dtInspectionDate.ToString("MMddyyyy"), header.GetFileName(true));
            }

            string template = Path.Combine(folder, "950H.tat");
            header.SaveTemplateFile(template);
            XmlDocument saved = new XmlDocument();
            saved.Load(template);
            // A template is marked by template="true" on the root element.
            Assert.Equal("true", saved.DocumentElement.GetAttribute("template"));
            // The inspector is blanked in a template.
            Assert.Equal("", saved.SelectSingleNode("analysis/header/inspector").InnerText);
            XmlNode oilLeaks = saved.SelectSingleNode("analysis/inspections[@type='TA1']/system[@name='Engine']/test");
            Assert.Equal("Oil leaks", oilLeaks["description"].InnerText);
            // The test status is emptied; Trim allows for whitespace left in the element.
            Assert.Equal("", oilLeaks["status"].InnerText.Trim());

            header.PopulateDataFileOpen(template);
            // Opening the file again shows that it is a template.
            Assert.True(header.IsTemplate());
        }

        [Fact]
        public void ExitAsksToSaveADirtyInspection()
        {
            NewChecklist("1LW00123");
            Select("TA1", "Engine")[0]["status"] = "Monitor";
            using (Dialogs dialogs = new Dialogs(DialogResult.Cancel))
            {
                // Cancel makes CheckForSave return false and No makes it return true; each call
                // asks the question once.
                Assert.False(form.CheckForSave());
                dialogs.Answer = DialogResult.No;
                Assert.True(form.CheckForSave());
                Assert.Equal(new[] { "Do you want to save the changes?", "Do you want to save the changes?" }, dialogs.Messages);
            }
            // The dirty flag is static, and it is cleared here so that closing does not ask again.
            TAHeaderInformation.blnIsDirtyFlag = false;
            form.Close();
            Assert.True(form.IsDisposed);
            // The log's last FormClosing line must say TA Closing.
            Assert.Contains("TA Closing", File.ReadAllLines(LogFile()).Last(l => l.Contains("FormClosing")));
        }
    }
}
