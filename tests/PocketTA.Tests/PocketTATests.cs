/*
 * Drives Pocket TA through its own forms. PocketTaApp.Start launches it, Ctl finds a main-form
 * control by name, and Do and Get wrap each write or read of a control. Post queues a command that
 * Wait awaits, while OnDialog, Answer and FileToChoose script the dialogs, message boxes and file
 * choosers it opens; Messages collects the texts shown. Tests set header fields and tree
 * selections, then check the program's static state (TAHeader, TACommon.dsTA, TALaunch) and the
 * files it writes. Registry.xml is shared by every run, so its shipped text is captured at
 * construction and written back in Dispose.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using TechnicalAnalysis;
using Xunit;

/// <summary>
/// One test per job of Pocket TA (023), each through the program's own forms, started by its Main
/// under Xvfb, on the files of its program folder (put in place by stubs/setup.sh).
/// </summary>
public class PocketTATests : IDisposable
{
    /// <summary>
    /// ProgramFolder is joined by plain concatenation, here and for Help.htm, so it must end with a
    /// separator.
    /// </summary>
    static readonly string Registry = PocketTaApp.ProgramFolder + "Registry.xml";
    /// <summary>
    /// Read once per test instance, before the test can change remembered paths or the language.
    /// </summary>
    readonly string registryAsShipped = File.ReadAllText(Registry);
    /// <summary>
    /// A unique temp folder per test holds the .ta files and fake programs. Dispose deletes it
    /// recursively.
    /// </summary>
    readonly string dir = Path.Combine(Path.GetTempPath(), "PocketTATests-" + Guid.NewGuid().ToString("N"));

    public PocketTATests() { Directory.CreateDirectory(dir); }

    public void Dispose()
    {
        File.WriteAllText(Registry, registryAsShipped);
        Directory.Delete(dir, true);
    }

    /// <summary>
    /// Sets the serial text without raising OnLostFocus, so the manufacturer check is not run. Most
    /// tests call this before choosing a family or a system.
    /// </summary>
    static void EnterSerial(PocketTaApp app, string serial) =>
        app.Do(() => app.Ctl<TextBox>("txtSerialNumber").Text = serial);

    /// <summary>
    /// The tree's first root holds the inspection types (TA1, TA2, Daily, PM), and their children
    /// are systems. Single throws if a name is missing or repeated, so a wrong name fails the test
    /// at once.
    /// </summary>
    static TreeNode Node(PocketTaApp app, string inspection, string system = null)
    {
        var tree = app.Ctl<TreeView>("tvwInspections");
        var type = tree.Nodes[0].Nodes.Cast<TreeNode>().Single(n => n.Text == inspection);
        return system == null ? type : type.Nodes.Cast<TreeNode>().Single(n => n.Text == system);
    }

    /// <summary>
    /// Switches to the second tab before selecting the node. Selecting a system node fills dgrTests
    /// with that system's tests.
    /// </summary>
    static void SelectSystem(PocketTaApp app, string inspection, string system) =>
        app.Do(() =>
        {
            app.Ctl<TabControl>("tabTAControl").SelectedIndex = 1;
            app.Ctl<TreeView>("tvwInspections").SelectedNode = Node(app, inspection, system);
        });

    static DataTable Grid(PocketTaApp app) => app.Get(() => (DataTable)app.Ctl<DataGrid>("dgrTests").DataSource);

    /// <summary>
    /// The description is placed between single quotes in a DataTable filter, so it must not
    /// contain a quote. Exactly one test row must match.
    /// </summary>
    static DataRow TestRow(string description) =>
        TACommon.dsTA.Tables["test"].Select("description = '" + description + "'").Single();

    /// <summary>Runs a command that opens one of the program's dialogs; handle fills it in, then it is closed.</summary>
    static void WithDialog(PocketTaApp app, Action command, Action<Form> handle)
    {
        // The handler fills the dialog in, and Close is queued with BeginInvoke so it runs after
        // the handler returns, inside the dialog's own message loop. Wait then blocks until the
        // posted command, including its modal dialog, has finished.
        app.OnDialog = f => { handle(f); f.BeginInvoke((Action)f.Close); };
        app.Wait(app.Post(command));
    }

    /// <summary>Taps a row of the grid, which opens the edit dialog of the inspection.</summary>
    static void EditRow(PocketTaApp app, int row, Action<Form> edit)
    {
        var grid = app.Ctl<DataGrid>("dgrTests");
        // The grid's current cell is moved to the row before the click, and the edit dialog opens
        // for that row.
        app.Do(() => grid.CurrentCell = new DataGridCell(row, 0));
        WithDialog(app, () => PocketTaApp.Raise(grid, "OnClick"), edit);
    }

    /// <summary>
    /// Reads a form's control through PocketTaApp.Field by the field name the form uses.
    /// </summary>
    static T F<T>(Form f, string name) => PocketTaApp.Field<T>(f, name);
    static void Tap(Control c) => PocketTaApp.Raise(c, "OnClick");

    static XmlDocument Xml(string file) { var x = new XmlDocument(); x.Load(file); return x; }

    [Fact]
    public void HeaderEntryKeepsFieldsAndChecksSerialAgainstManufacturer()
    {
        using (var app = PocketTaApp.Start())
        {
            // A fresh start shows English labels. The language test checks the Spanish ones.
            Assert.Equal("Serial Number", app.Get(() => app.Ctl<Label>("lblSerialNumber").Text));
            var serial = app.Ctl<TextBox>("txtSerialNumber");
            app.Do(() =>
            {
                app.Ctl<TextBox>("txtModel").Text = "PM-465";
                app.Ctl<TextBox>("txtInspector").Text = "J. Doe";
                app.Ctl<TextBox>("txtTemperature").Text = "21.5";
                app.Ctl<TextBox>("txtSMU").Text = "1200";
                app.Ctl<ComboBox>("cboSMUOption").SelectedIndex = 1;
            });
            Assert.Equal("PM-465", TAHeader.strModel);
            Assert.Equal("J. Doe", TAHeader.strInspector);
            // The header parses numbers as decimals, so 21.5 and 1200 come back as decimal values.
            // The misspelt field name is the program's own.
            Assert.Equal(21.5m, TAHeader.decTemparature);
            Assert.Equal(1200m, TAHeader.decSMU);
            // SMU option index 1 is expected to read Kms.
            Assert.Equal("Kms", TAHeader.strSMUOption);

            // Manufacturer Bellatec Inc.: three letters or digits, then digits only.
            app.Do(() => { serial.Text = "1LW12A"; PocketTaApp.Raise(serial, "OnLostFocus"); });
            Assert.Contains(app.Messages, m => m.Contains("1LW12A") && m.Contains("is not correct"));
            Assert.Equal("", app.Get(() => serial.Text));
            app.Do(() => { serial.Text = "1LW123"; PocketTaApp.Raise(serial, "OnLostFocus"); });
            Assert.Equal("1LW123", TAHeader.strSerialNo);

            // Another manufacturer: letters and digits in any order; "Specify" opens for its name.
            app.Do(() => { serial.Text = "AB12CD"; app.Ctl<ComboBox>("cboManufacturer").SelectedIndex = 1; });
            // Choosing the second manufacturer enables the Specify field. The serial already typed
            // is kept and no longer held to the digits rule.
            Assert.True(app.Get(() => app.Ctl<TextBox>("txtSpecifyOther").Enabled));
            Assert.Equal("AB12CD", TAHeader.strSerialNo);
            Assert.Equal("Others", TAHeader.strManufacturer);
        }
    }

    [Fact]
    public void ProductFamilyLoadsItsTemplateIntoTheTree()
    {
        using (var app = PocketTaApp.Start())
        {
            var families = app.Ctl<ComboBox>("cboProductFamily");
            // The shipped templates offer two families, with Cold Planer loaded at start. Its TA1
            // holds Engine.
            Assert.Equal(new[] { "Cold Planer", "Wheel Loader" }, app.Get(() => families.Items.Cast<string>().ToArray()));
            Assert.Equal(new[] { "TA1", "TA2", "Daily", "PM" }, app.Get(() => Node(app, "TA1").Parent.Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray()));
            Assert.Equal("Engine", app.Get(() => Node(app, "TA1", "Engine").Text));

            // A serial is entered before the family is changed. Wheel Loader must then be recorded
            // in the analysis row and its own TA1 systems must replace Cold Planer's.
            EnterSerial(app, "1LW123");
            app.Do(() => families.SelectedItem = "Wheel Loader");
            Assert.Equal("Wheel Loader", TACommon.dsTA.Tables["analysis"].Rows[0]["productdescription"]);
            Assert.Equal(new[] { "Overall System Status", "Powertrain" }, app.Get(() => Node(app, "TA1").Nodes.Cast<TreeNode>().Select(n => n.Text).ToArray()));
        }
    }

    [Fact]
    public void SystemNodeShowsItsTestsInTheGrid()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA2", "Hydraulics");
            var tests = Grid(app);
            // The grid's table is named TATests to match the table style key. TA2 systems show ten
            // column styles and TA1 systems four, so the style is rebuilt for each inspection
            // type.
            Assert.Equal("TATests", tests.TableName);
            Assert.Equal(new[] { "Pump pressure", "Oil temperature" }, tests.Rows.Cast<DataRow>().Select(r => r["description"]).ToArray());
            // The specification comes back from the dataset as a decimal.
            Assert.Equal(27500m, tests.Rows[0]["specification"]);
            Assert.Equal(10, app.Get(() => app.Ctl<DataGrid>("dgrTests").TableStyles["TATests"].GridColumnStyles.Count));
            Assert.True(app.Get(() => app.Ctl<DataGrid>("dgrTests").Visible && app.Ctl<Button>("btnAddNewtest").Visible));

            SelectSystem(app, "TA1", "Engine");
            Assert.Equal(new[] { "Oil leaks", "Belts and hoses" }, Grid(app).Rows.Cast<DataRow>().Select(r => r["description"]).ToArray());
            Assert.Equal(4, app.Get(() => app.Ctl<DataGrid>("dgrTests").TableStyles["TATests"].GridColumnStyles.Count));
        }
    }

    [Fact]
    public void EditTestTA1SavesStatusAndCommentsAndShowsTechTip()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA1", "Engine");
            string tip = null;
            EditRow(app, 0, f =>
            {
                Assert.IsType<EditTestTA1>(f);
                // The two tip labels are joined with | so that one assertion checks the heading
                // and the text.
                tip = F<Label>(f, "rtbTechTip").Text + "|" + F<Label>(f, "rtbTechTipDescription").Text;
                F<ComboBox>(f, "cboStatus").Text = "Action";
                F<TextBox>(f, "txtComments").Text = "Leak at oil pan";
                Tap(F<Button>(f, "cmdSave"));
            });
            Assert.Equal("TA Technical Tips:|Check around the oil pan, filters and lines.", tip);
            // A save must reach both the dataset's test table and the table behind the grid.
            Assert.Equal("Action", TestRow("Oil leaks")["status"]);
            Assert.Equal("Leak at oil pan", TestRow("Oil leaks")["comments"]);
            Assert.Equal("Leak at oil pan", Grid(app).Rows[0]["comments"]);
        }
    }

    [Fact]
    public void EditTestTA2RatesTheObservationAgainstSpecificationAndTolerance()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA2", "Hydraulics");
            string[] types = null;
            EditRow(app, 0, f =>
            {
                Assert.IsType<EditTestTA2>(f);
                // The type combo is bound to a DataView whose value column lists the test types.
                types = ((DataView)F<ComboBox>(f, "cboType").DataSource).Cast<DataRowView>().Select(r => r["value"].ToString()).ToArray();
                // An observation of 28100 against the 27500 specification is expected to rate
                // Action. The status is written to the dataset and to the grid, while grid columns
                // 2 and 3 keep the type and unit.
                F<TextBox>(f, "txtObservation").Text = "28100";
                Tap(F<Button>(f, "btnSave"));
            });
            Assert.Contains("Pressure", types);
            Assert.Equal("28100", TestRow("Pump pressure")["observation"].ToString());
            Assert.Equal("Action", TestRow("Pump pressure")["status"]);
            Assert.Equal("Action", Grid(app).Rows[0]["status"]);
            Assert.Equal(new object[] { "Pressure", "kPa" }, new[] { Grid(app).Rows[0][2], Grid(app).Rows[0][3] });
        }
    }

    [Fact]
    public void EditTestTA2ShowsNoTipForATestWithoutOne()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA2", "Hydraulics");
            // A tip is placed in the techtip row whose index equals the first test's Id, so only
            // Pump pressure has a tip when the dialog opens.
            app.Do(() => TACommon.dsTA.Tables["techtip"].Rows[Convert.ToInt32(TALaunch.dtTestsData.Rows[0]["Id"])]["para"] = "Check the relief valve.");
            string[] tips = null;
            EditRow(app, 0, f =>
            {
                var tip = F<Label>(f, "lblTA2TechTip");
                string first = tip.Text;
                F<ComboBox>(f, "cboTestsDescription").SelectedIndex = 1; // Oil temperature, no tip
                // The tip is read before and after switching tests, to show that it is cleared for
                // a test without one.
                tips = new[] { first, tip.Text };
            });
            Assert.Contains("Check the relief valve.", tips[0]);
            Assert.Equal("", tips[1]);
        }
    }

    [Fact]
    public void EditTestTA2AsksToSaveWhenASaveWithoutUnitWasRefused()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA2", "Hydraulics");
            // Yes answers every message box, including the save question that follows the refused
            // save.
            app.Answer = DialogResult.Yes;
            EditRow(app, 0, f =>
            {
                F<ComboBox>(f, "cboUnits").SelectedIndex = 0; // the blank unit
                F<TextBox>(f, "txtObservation").Text = "28100";
                Tap(F<Button>(f, "btnSave"));
            });
            // SkipWhile requires the save question to come after the missing-unit warning, not
            // before it.
            Assert.Contains("Do you want to save the changes?", app.Messages.SkipWhile(m => m != "Please select a Unit."));
            Assert.Equal("28100", TestRow("Pump pressure")["observation"].ToString());
        }
    }

    [Fact]
    public void EditTestTA2LoadsATestWhoseTypeIsNotInTheList()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA2", "Hydraulics");
            var grid = Grid(app);
            // The type of the first test is set to Flow, a value the type list lacks. The dialog
            // must still load the description and specification and keep its Save button.
            app.Do(() => grid.Rows[0][2] = "Flow");
            EditRow(app, 0, f =>
            {
                Assert.Equal("Pump pressure", F<TextBox>(f, "txtDesc").Text);
                Assert.Equal("27500", F<TextBox>(f, "txtSpecification").Text);
                Assert.Equal("Save", F<Button>(f, "btnSave").Text);
            });
        }
    }

    [Fact]
    public void EditTestDailySavesTheChosenTest()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "Daily", "Walkaround");
            // Row 1 is the second Walkaround test. The assertions below show that only that test's
            // status and recommendation change.
            EditRow(app, 1, f =>
            {
                Assert.IsType<EditTestDaily>(f);
                Assert.Equal("Lights and alarms", F<TextBox>(f, "txtDescription").Text);
                F<ComboBox>(f, "cboStatus").Text = "Monitor";
                F<TextBox>(f, "txtRepairrecommendation").Text = "Replace bulb";
                Tap(F<Button>(f, "cmdSave"));
            });
            Assert.Equal("Monitor", TestRow("Lights and alarms")["status"]);
            Assert.Equal("Replace bulb", TestRow("Lights and alarms")["repairrecommendation"]);
            Assert.Equal("", TestRow("Tires and tracks")["repairrecommendation"]);
        }
    }

    [Fact]
    public void EditTestPMSavesCommentsAndShowsTechTip()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "PM", "Service");
            string tip = null;
            EditRow(app, 0, f =>
            {
                Assert.IsType<EditTestPM>(f);
                tip = F<Label>(f, "rtbTechTipDescription").Text;
                F<TextBox>(f, "txtComments").Text = "Oil changed";
                Tap(F<Button>(f, "cmdSave"));
            });
            // A PM test shows only the tip description label, with no TA1-style heading.
            Assert.Equal("Change the engine oil and filter.", tip);
            Assert.Equal("Oil changed", TestRow("Engine oil and filter")["comments"]);
        }
    }

    [Fact]
    public void AddNewTestAddsItToTheSystem()
    {
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA1", "Engine");
            // Add New opens EditTestTA1 in add mode, with the test picker disabled.
            WithDialog(app, () => Tap(app.Ctl<Button>("btnAddNewtest")), f =>
            {
                Assert.IsType<EditTestTA1>(f);
                Assert.False(F<ComboBox>(f, "cboTestsDescription").Enabled);
                F<ComboBox>(f, "cboStatus").Text = "Normal";
                F<TextBox>(f, "txtDescription").Text = "Coolant level";
                Tap(F<Button>(f, "cmdSave"));
                // A second save of the added test updates that test, not another one.
                F<TextBox>(f, "txtComments").Text = "Topped up";
                Tap(F<Button>(f, "cmdSave"));
            });
            Assert.Equal(new[] { "Oil leaks", "Belts and hoses", "Coolant level" }, Grid(app).Rows.Cast<DataRow>().Select(r => r["description"]).ToArray());
            // The Engine node's Tag holds its system id, and the new test must be filed under it.
            var engine = app.Get(() => int.Parse(Node(app, "TA1", "Engine").Tag.ToString()));
            Assert.Equal(engine, Convert.ToInt32(TestRow("Coolant level")["system_Id"]));
            Assert.Equal("Normal", TestRow("Coolant level")["status"]);
            Assert.Equal("Topped up", TestRow("Coolant level")["comments"]);
            // Oil leaks keeps its empty comment, so neither save touched an existing test.
            Assert.Equal("", TestRow("Oil leaks")["comments"]);
        }
    }

    [Fact]
    public void SaveAsWritesATaFileThatOpenRestoresAndSaveRewrites()
    {
        string file = Path.Combine(dir, "first.ta");
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            app.Do(() => app.Ctl<TextBox>("txtCustomer").Text = "Quarry Co");
            SelectSystem(app, "TA1", "Engine");
            EditRow(app, 0, f => { F<TextBox>(f, "txtComments").Text = "Leak at oil pan"; Tap(F<Button>(f, "cmdSave")); });
            // FileToChoose answers the Save As dialog, and Wait holds the test until the file is
            // written.
            app.FileToChoose = file;
            app.Wait(app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuSaveAs"))));
        }
        // The saved XML is loaded before the file is edited on disk, so these assertions see what
        // the program wrote.
        var saved = Xml(file);
        // A temperature saved where the decimal separator is a comma.
        File.WriteAllText(file, File.ReadAllText(file).Replace("<temperature>0</temperature>", "<temperature>21,5</temperature>"));
        Assert.Equal("Cold Planer", saved.SelectSingleNode("/analysis/productdescription").InnerText);
        Assert.Equal("1LW123", saved.SelectSingleNode("/analysis/header/serialnumber").InnerText);
        Assert.Equal("Quarry Co", saved.SelectSingleNode("/analysis/header/customer").InnerText);
        // All four inspection types are written, not only the one that was edited.
        Assert.Equal(4, saved.SelectNodes("/analysis/inspections").Count);
        Assert.Equal("Leak at oil pan", saved.SelectSingleNode("//system[@name='Engine']/test[description='Oil leaks']/comments").InnerText);
        // Save As must record the file as the remembered path in Registry.xml.
        Assert.Equal(file, RegistryLastSavePath());

        using (var app = PocketTaApp.Start())
        {
            app.FileToChoose = file;
            app.Wait(app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuOpen"))));
            Assert.Equal("1LW123", app.Get(() => app.Ctl<TextBox>("txtSerialNumber").Text));
            Assert.Equal("Quarry Co", app.Get(() => app.Ctl<TextBox>("txtCustomer").Text));
            // The comma-separated 21,5 must open as 21.5, shown in the current culture's format.
            Assert.Equal(21.5m.ToString(), app.Get(() => app.Ctl<TextBox>("txtTemperature").Text));
            SelectSystem(app, "TA1", "Engine");
            Assert.Equal("Leak at oil pan", Grid(app).Rows[0]["comments"]);

            // Save writes back to the opened file, without a dialog.
            app.FileToChoose = null;
            app.Do(() => app.Ctl<TextBox>("txtCustomer").Text = "Mine Co");
            // With FileToChoose cleared, Save must write to the opened file.
            app.Wait(app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuSave"))));
        }
        Assert.Equal("Mine Co", Xml(file).SelectSingleNode("/analysis/header/customer").InnerText);
    }

    [Fact]
    public void SaveAsWithAWorkOrderOnAFreshStartSavesWhereChosen()
    {
        // Registry.xml as shipped (and as Exit leaves it): no remembered file.
        var registry = new DataSet();
        registry.ReadXml(Registry);
        // An empty lastsavepath is the state both the shipped file and Exit leave. From there a
        // Save As with a work order must still write where chosen and remember it.
        registry.Tables[0].Rows[0]["lastsavepath"] = "";
        registry.WriteXml(Registry);
        string file = Path.Combine(dir, "wo77.ta");
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            app.Do(() => app.Ctl<TextBox>("txtWorkOrder").Text = "WO77");
            app.FileToChoose = file;
            app.Wait(app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuSaveAs"))));
        }
        Assert.Equal("WO77", Xml(file).SelectSingleNode("/analysis/header/workorder").InnerText);
        Assert.Equal(file, RegistryLastSavePath());
    }

    /// <summary>
    /// The remembered path is the lastsavepath column of the first row of Registry.xml's first
    /// table.
    /// </summary>
    static string RegistryLastSavePath()
    {
        var registry = new DataSet();
        registry.ReadXml(Registry);
        return registry.Tables[0].Rows[0]["lastsavepath"].ToString();
    }

    [Fact]
    public void LanguagePreferenceTakesEffectAtTheNextStart()
    {
        using (var app = PocketTaApp.Start())
        {
            WithDialog(app, () => PocketTaApp.Click(app.Ctl<MenuItem>("mnuPreferences")), f =>
            {
                Assert.IsType<TAPreferences>(f);
                F<ComboBox>(f, "cboLanguagePreference").SelectedItem = "Spanish";
                Tap(F<Button>(f, "btnSetPreference"));
            });
            Assert.Contains("Your change will take effect the next time you start the application.", app.Messages);
            // The chosen language is stored at once, but menus keep their current text until a
            // restart.
            Assert.Equal("File", app.Get(() => app.Ctl<MenuItem>("mnuFile").Text));
        }
        var registry = new DataSet();
        registry.ReadXml(Registry);
        // The language table's first row must hold exactly these three values.
        Assert.Equal(new object[] { "Spanish", "000a", "TA_LANG_000a.xml" }, registry.Tables["language"].Rows[0].ItemArray);

        using (var app = PocketTaApp.Start())
        {
            Assert.Equal("Número de serie", app.Get(() => app.Ctl<Label>("lblSerialNumber").Text));
            Assert.Equal("Archivo", app.Get(() => app.Ctl<MenuItem>("mnuFile").Text));
        }
    }

    [Fact]
    public void HelpContentsOpensTheHelpPageInTheBrowser()
    {
        // A browser on PATH under the device's name records the page it is asked to show.
        string shown = Path.Combine(dir, "shown.txt");
        // The fake browser is a script that writes its first argument to shown.txt.
        string browser = Path.Combine(dir, "iexplore.exe");
        File.WriteAllText(browser, "#!/bin/sh\necho \"$1\" > '" + shown + "'\n");
        System.Diagnostics.Process.Start("chmod", "+x " + browser).WaitForExit();
        string path = Environment.GetEnvironmentVariable("PATH");
        // PATH is searched in order, so putting the test folder first with the Unix : separator
        // makes this script win. finally restores the old PATH.
        Environment.SetEnvironmentVariable("PATH", dir + ":" + path);
        try
        {
            using (var app = PocketTaApp.Start())
            {
                app.Do(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuContents")));
                // The test polls for up to 200 × 100 ms = 20 s because the browser is started
                // without waiting for it.
                for (int i = 0; i < 200 && !File.Exists(shown); i++) Thread.Sleep(100);
            }
        }
        finally { Environment.SetEnvironmentVariable("PATH", path); }
        string page = File.ReadAllText(shown).Trim();
        // The page asked for must be Help.htm in the program folder, and the file must exist
        // there.
        Assert.Equal(PocketTaApp.ProgramFolder + "Help.htm", page);
        Assert.Contains("Pocket TA", File.ReadAllText(page));
    }

    [Fact]
    public void ExitOffersToSaveChangesAndForgetsTheLastSavePath()
    {
        string file = Path.Combine(dir, "exit.ta");
        using (var app = PocketTaApp.Start())
        {
            EnterSerial(app, "1LW123");
            SelectSystem(app, "TA1", "Engine");
            // This edit leaves unsaved changes, so Exit asks whether to save.
            EditRow(app, 1, f => { F<TextBox>(f, "txtComments").Text = "Worn belt"; Tap(F<Button>(f, "cmdSave")); });
            app.Answer = DialogResult.Yes;
            app.FileToChoose = file;
            // Post is not waited on because Exit ends the program. WaitForExit confirms that it
            // closed.
            app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuExit")));
            Assert.True(app.WaitForExit());
            Assert.Contains("Do you want to save the changes?", app.Messages);
        }
        Assert.Equal("Worn belt", Xml(file).SelectSingleNode("//test[description='Belts and hoses']/comments").InnerText);
        // Saving on exit writes the changed comment and records the file as the last save path.
        Assert.Equal(file, RegistryLastSavePath());

        // Without changes Exit closes at once, and the next session starts with no remembered file.
        using (var app = PocketTaApp.Start())
        {
            app.Post(() => PocketTaApp.Click(app.Ctl<MenuItem>("mnuExit")));
            Assert.True(app.WaitForExit());
            Assert.DoesNotContain("Do you want to save the changes?", app.Messages);
        }
        // After a plain Exit the remembered path is blank again.
        Assert.Equal("", RegistryLastSavePath());
    }
}
