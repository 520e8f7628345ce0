using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace TechnicalAnalysis.Tests
{
    // TA.exe's main window as it starts (install key, data and TA database from the setup script); each test
    // opens a fresh one.
    public abstract class TAWindow : IDisposable
    {
        protected readonly TAMainForm form;
        protected readonly TAHeaderInformation header;
        protected readonly TAInspectionNavigationUI navigation;
        protected readonly string folder = Path.Combine(Path.GetTempPath(), "ta-tests-" + Guid.NewGuid().ToString("N"));

        protected TAWindow()
        {
            Directory.CreateDirectory(folder);
            // The header as a fresh start of the program finds it (the window shows what TAHeader holds).
            TAHeaderInformation.blnIsDirtyFlag = false;
            TAHeader.strSerialNo = "";
            TAHeader.strCboManufacturer = "";
            form = new TAMainForm(new string[0]);
            form.Show();
            Application.DoEvents();
            header = Ui.Find<TAHeaderInformation>(form, "taHeaderInformation1");
            navigation = Ui.Find<TAInspectionNavigationUI>(form, "TANavigationInspection");
        }

        public void Dispose()
        {
            TAHeaderInformation.blnIsDirtyFlag = false;
            form.Dispose();
            Directory.Delete(folder, true);
        }

        protected T Control<T>(string name) where T : Control
        {
            return Ui.Find<T>(form, name);
        }

        // Serial number typed, then what leaving the box does for a valid serial number.
        protected void NewChecklist(string serialNo)
        {
            Control<TextBox>("txtSerialNo").Text = serialNo;
            navigation.PopulateProductCombo();
            navigation.PopulateInspectionTreeView();
        }

        // An item of a main menu (Mono's Items.Find does not look into the drop-downs).
        protected ToolStripItem Menu(string name)
        {
            return form.MainMenuStrip.Items.OfType<ToolStripMenuItem>().SelectMany(m => m.DropDownItems.Cast<ToolStripItem>()).Single(i => i.Name == name);
        }

        protected TreeNode Node(string inspection, string system)
        {
            TreeNode type = Control<TreeView>("tvwInspections").Nodes.Cast<TreeNode>().Single(n => n.Text == inspection);
            return system == null ? type : type.Nodes.Cast<TreeNode>().Single(n => n.Text == system);
        }

        // Selects a system in the tree and gives the rows its test grid shows.
        protected DataView Select(string inspection, string system)
        {
            Control<TreeView>("tvwInspections").SelectedNode = Node(inspection, system);
            return ((DataTable)Control<DataGrid>("dgrTests").DataSource).DefaultView;
        }

        protected DataRow ChecklistTest(string description)
        {
            return TACommon.dsTA.Tables["test"].Select("description = '" + description + "'").Single();
        }

        protected string SavedInspection(string serialNo)
        {
            NewChecklist(serialNo);
            Control<TextBox>("txtInspector").Text = "J. Smith";
            Select("TA1", "Engine")[0]["status"] = "Action";
            string file = Path.Combine(folder, serialNo + ".ta");
            header.SaveFile(file);
            return file;
        }

        protected static string LogFile()
        {
            return Path.Combine(TACommon.strLogPath, "TALOG_" + DateTime.Now.ToString("yyyyMMdd") + ".log");
        }
    }
}
