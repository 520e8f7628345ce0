/*
 * Runs the report server's jobs on its editor and main window. It covers start-up arguments;
 * opening older, unknown and odd reports; saving to file and to the SQLite report database;
 * segments; and attachments sent through the integrator service over net.tcp. It also covers PDF,
 * printing, mail, the session mode with a workbench file, preferences, spell check, language
 * templates and the section controls. Work on controls goes through the fixture's Ui call. Modal
 * dialogs are answered by the fixture's Click or Answer, set up before the action that opens the
 * dialog and waited on after it. Tests that change the execution mode set it back to 1 and start a
 * new report in finally. Database checks use work orders with a random suffix, since the database
 * keeps reports of earlier runs.
 */
using System;
using System.IO;
using System.Linq;
using System.ServiceModel;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using SR = Bellatec.SR.ServiceReportDataStructures.ServiceReport;
using Bellatec.SR.IntegratorDLL;
using Bellatec.ServiceReport.Utility;
using Bellatec.ServiceReportServer;
using Mono.Data.Sqlite;
using Xunit;
using static ServiceReport.Tests.EditorTests;
using static ServiceReport.Tests.RptServerFixture;

namespace ServiceReport.Tests
{
    /// <summary>The jobs of RptServer, run as its main window runs them on the report editor.</summary>
    [Collection("RptServer")]
    public class JobTests
    {
        private readonly RptServerFixture fx;

        public JobTests(RptServerFixture fx)
        {
            this.fx = fx;
        }

        private TextBox Field(string section, string name)
        {
            return Section<TextBox>(fx.Editor, section, name);
        }

        /// <summary>A new report with the work order typed in.</summary>
        private void NewReport(string workOrder)
        {
            // CreateReport replaces whatever report was open. The work order is then written into
            // the report's data through Type.
            Assert.True(fx.Editor.CreateReport());
            Type(Field("mReportHeaderUC", "txtWorkOrder"), workOrder);
        }

        /// <summary>
        /// Saves through the editor on the UI thread and loads the file back for XPath checks. The
        /// save itself must report success.
        /// </summary>
        private XmlDocument SavedReport(string name)
        {
            string file = Path.Combine(fx.Dir, name);
            Assert.True(fx.Ui(() => fx.Editor.SaveAsXML(file)));
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            return doc;
        }

        [Fact]
        public void Start_OpensTheReportAndAddsTheAttachmentGivenByTheIntegrator()
        {
            // These values were recorded by the fixture when the program started with its own
            // arguments; this test only compares them.
            Assert.Equal("WO-ARGS", fx.StartWorkOrder);
            Assert.Equal(1, fx.StartAttachments);
            Assert.Equal("notes.txt", fx.StartAttachmentName);
            string file, attachment;
            // Both arguments carry surrounding spaces, and the results must come back trimmed. The
            // /a: prefix marks the attachment, whose path may contain a space.
            Program.ParseArguments(new[] { " /tmp/r.stw ", "/a:/tmp/x y.pdf " }, out file, out attachment);
            Assert.Equal("/tmp/r.stw", file);
            Assert.Equal("/tmp/x y.pdf", attachment);
        }

        [Fact]
        public void Open_UpgradesAnOlderReportAndRefusesAnUnknownVersion()
        {
            string older = Path.Combine(fx.Dir, "older.stw");
            // The report text with only its version changed to 2005A. It must open, and saving it
            // must write version 2008A.
            File.WriteAllText(older, ReportXml.Replace("version=\"2008A\"", "version=\"2005A\""));
            Assert.True(fx.Ui(() => fx.Editor.OpenReport(older)));
            Assert.Equal("WO-ARGS", fx.Ui(() => Field("mReportHeaderUC", "txtWorkOrder").Text));
            Assert.Equal("2008A", SavedReport("upgraded.stw").DocumentElement.GetAttribute("version"));

            string unknown = Path.Combine(fx.Dir, "unknown.stw");
            File.WriteAllText(unknown, ReportXml.Replace("version=\"2008A\"", "version=\"1999Z\""));
            // Refusing the unknown version shows a message box. Its OK click is set up before
            // OpenReport and waited on after OpenReport returns false.
            var answered = fx.Click("MsgBox", "OK");
            Assert.False(fx.Ui(() => fx.Editor.OpenReport(unknown)));
            answered.Wait();
        }

        [Fact]
        public void Open_AReportWithAnSmuThatIsNoNumberKeepsTheHeader()
        {
            string file = Path.Combine(fx.Dir, "smu.stw");
            // An SMU of 12 hrs is not a number. Opening shows a message, answered OK, and still
            // succeeds, and the saved header keeps its manufacturer.
            File.WriteAllText(file, ReportXml.Replace("<SMU>0</SMU>", "<SMU>12 hrs</SMU>"));
            var answered = fx.Click("MsgBox", "OK");
            Assert.True(fx.Ui(() => fx.Editor.OpenReport(file)));
            answered.Wait();
            Assert.Equal("Bellatec Inc.", SavedReport("smu-saved.stw").SelectSingleNode("//REPHEADER/MANUFACTURER").InnerText);
        }

        /// <summary>A work order of this run (the report database keeps the reports of earlier runs).</summary>
        private static string WorkOrder(string name)
        {
            // Adds the first eight hex characters of a new GUID. For example, WO-SAVE becomes
            // WO-SAVE-3f9a1c2e, which no earlier run used.
            return name + "-" + Guid.NewGuid().ToString("N").Substring(0, 8);
        }

        /// <summary>A number read from the report database.</summary>
        private static long Db(string sql, string workOrder)
        {
            // Opens its own connection to the database file that RegHelper names, with backslashes
            // turned into forward slashes. The scalar result is converted to long, and the null
            // returned by a DELETE becomes 0.
            using (var con = new SqliteConnection("Data Source=" + RegHelper.GetDBLocation().Replace('\\', '/')))
            {
                con.Open();
                var cmd = new SqliteCommand(sql, con);
                cmd.Parameters.AddWithValue("@wo", workOrder);
                return Convert.ToInt64(cmd.ExecuteScalar());
            }
        }

        /// <summary>
        /// A subquery for the highest WorkOrder ID of a work order, so checks and deletes hit the
        /// report saved last.
        /// </summary>
        private const string LastReport = "(SELECT MAX(ID) FROM WorkOrder WHERE WorkOrder = @wo)";

        [Fact]
        public void Save_WritesTheReportToItsFileAndTheDatabaseAndLeavesItClean()
        {
            string file = Path.Combine(fx.Dir, "saved.stw"), wo = WorkOrder("WO-SAVE");
            fx.Ui(() =>
            {
                NewReport(wo);
                fx.Editor.CurrentSaveFileName = file;
                // SaveReport(false) writes to the CurrentSaveFileName set just above, and also to
                // the database, as the checks below show.
                Assert.True(fx.Main.SaveReport(false));
                // What closing the window runs first (Mono validates all its controls): the saved report stays clean.
                fx.Main.ValidateChildren();
                Assert.False(fx.Editor.IsDirty());
            });
            Assert.Contains("<WORKORDER>" + wo + "</WORKORDER>", File.ReadAllText(file));
            // Exactly one WorkOrder row must exist for this run's work order, so the save stored
            // the report once.
            Assert.Equal(1, Db("SELECT COUNT(*) FROM WorkOrder WHERE WorkOrder = @wo", wo));
        }

        /// <summary>A section whose stored row another program removed cannot be written: the save says so.</summary>
        [Fact]
        public void SaveToDB_FailsWhenASectionCannotBeWritten()
        {
            string wo = WorkOrder("WO-GONE");
            ComboBox jobCompleted = null;
            fx.Ui(() =>
            {
                NewReport(wo);
                // The closing section's combo is kept so it can be changed after that section's
                // row is removed.
                jobCompleted = Find<ComboBox>(Find<Control>(fx.Editor, "mWorkOrderClosingUC"), "cboIsJobCompleted");
                Type(Field("mRepairBackgroundUC", "txtCustomerComplaint"), "Engine stalls");
                // The first save stores every section, creating the rows that the next steps
                // delete.
                Assert.True(fx.Editor.SaveToDB());
            });
            // Removes the repair background row of the newest report, so the next save of the
            // changed complaint must fail.
            Db("DELETE FROM RepairBackground WHERE WOID = " + LastReport, wo);
            fx.Ui(() =>
            {
                Type(Field("mRepairBackgroundUC", "txtCustomerComplaint"), "Engine stalls when hot");
                Assert.False(fx.Editor.SaveToDB());
                // A new report with the same work order saves again, which gives LastReport a new
                // highest ID for the next delete.
                NewReport(wo);
                Assert.True(fx.Editor.SaveToDB());
            });
            // Removes the closing row of that new report, so changing the job-completed answer
            // must also make the save fail.
            Db("DELETE FROM WorkorderClosing WHERE WOID = " + LastReport, wo);
            fx.Ui(() =>
            {
                jobCompleted.SelectedValue = "Yes";
                jobCompleted.DataBindings["SelectedValue"].WriteValue();
                Assert.False(fx.Editor.SaveToDB());
            });
        }

        /// <summary>Labour and a parts order (a SIS parts file) in the selected segment.</summary>
        private void AddLaborAndParts(string segment)
        {
            // The parts file's order ID and part number carry the segment; for segment 02 they are
            // ORD-02 and 1R-0702. This lets the saved records of each segment be told apart later.
            string sis = Path.Combine(fx.Dir, "parts" + segment + ".sis-to-servicereport");
            File.WriteAllText(sis, "<PARTSFILE><HEADER><SESSIONID>0</SESSIONID><WORKORDER></WORKORDER></HEADER><PARTSLIST><OrderID>ORD-" + segment + "</OrderID>"
                + "<WorkOrder></WorkOrder><Segment>" + segment + "</Segment><operation></operation><Notes></Notes><Model></Model><PARTDETAILS><PARTNAME>Filter</PARTNAME>"
                + "<PARTNUMBER>1R-07" + segment + "</PARTNUMBER><PARTQTY>2</PARTQTY><PARTSMCS></PARTSMCS><PARTNOTE></PARTNOTE><PARTGROUPNAME></PARTGROUPNAME>"
                + "<PARTGROUPNUMBER></PARTGROUPNUMBER></PARTDETAILS></PARTSLIST></PARTSFILE>");
            fx.Ui(() =>
            {
                // A labour row is added to the selected segment before the parts file. The first
                // parts row must then show that segment's part number.
                Section<Button>(fx.Editor, "mLaborUC", "btnNew").PerformClick();
                Assert.True(fx.Editor.AddAttachmentFile(sis));
                Assert.Equal("1R-07" + segment, Section<DataGridView>(fx.Editor, "mPartsUC", "dgvParts").Rows[0].Cells[0].Value);
            });
        }

        [Fact]
        public void TwoSegmentsWithTheirRows_AndTextStillInItsBox_AreSavedAndComeBackOnOpening()
        {
            string file = Path.Combine(fx.Dir, "two.stw"), wo = WorkOrder("WO-TWO");
            fx.Ui(() => NewReport(wo));
            AddLaborAndParts("01");
            // The new segment is expected at list index 1, which is selected before its labour and
            // parts are added.
            AddSegment("02");
            fx.Ui(() => Segments().SelectedIndex = 1);
            AddLaborAndParts("02");
            fx.Ui(() =>
            {
                // Typed and not left: Save is chosen from the menu with the text still in its box.
                TextBox box = Field("mReportHeaderUC", "txtCustomerEqptNumber");
                // Focus must succeed so the box is the active control at save time, with its text
                // not yet validated.
                Assert.True(box.Focus());
                box.Text = "CEQ-77";
                fx.Editor.CurrentSaveFileName = file;
                Assert.True(fx.Main.SaveReport(false));
                Assert.True(fx.Editor.CreateReport());
                Assert.True(fx.Editor.OpenReport(file));
                Assert.Equal(2, Segments().Items.Count);
                // The sections show the rows of the selected segment (01) only.
                Assert.Equal(1, Section<DataGridView>(fx.Editor, "mLaborUC", "dgvLabor").Rows.Count);
            });
            // Saving the reopened report again shows what came back from the file: the header
            // text, and one labour record and one parts order per segment.
            XmlDocument reopened = SavedReport("two-again.stw");
            Assert.Equal("CEQ-77", reopened.SelectSingleNode("//REPHEADER/CUSTEQUIPNUM").InnerText);
            foreach (string segment in new[] { "01", "02" })
            {
                XmlNode saved = reopened.SelectSingleNode("//SEGMENT[@SEGMENTNO='" + segment + "']");
                Assert.Single(saved.SelectNodes("LABORDETAILS/LABORDETAILSREC"));
                Assert.Equal("ORD-" + segment, saved.SelectSingleNode("PARTORDERRECS/PARTORDERREC/ORDERID").InnerText);
                Assert.Equal("1R-07" + segment, saved.SelectSingleNode("PARTORDERRECS/PARTORDERREC/PART/PARTNUMBER").InnerText);
            }
            // Both segments must also have reached the Labor and PartsOrdered rows of the newest
            // report in the database.
            Assert.Equal(2, Db("SELECT COUNT(DISTINCT SegmentNo) FROM Labor WHERE WOID = " + LastReport, wo));
            Assert.Equal(2, Db("SELECT COUNT(DISTINCT SegmentNo) FROM PartsOrdered WHERE WOID = " + LastReport, wo));
            Assert.Equal(1, Db("SELECT COUNT(*) FROM WorkOrder WHERE EquipmentNo = 'CEQ-77' AND ID = " + LastReport, wo));
        }

        /// <summary>
        /// Callback for the duplex client. The test only sends, so every notification is ignored.
        /// </summary>
        private sealed class App : ISRIntegratorAppCallback
        {
            public void ServiceReportJoined(SR serviceReport) { }
            public void ServiceReportLeft(SR serviceReport) { }
            public void ServiceReportUpdated(SR serviceReport) { }
            public void SendAttachmentAck(bool returnMessage) { }
        }

        [Fact]
        public void IntegratorAttachment_IsAddedToTheOpenReport()
        {
            string file = Path.Combine(fx.Dir, "pushed.txt"), id = Guid.NewGuid().ToString();
            File.WriteAllText(file, "pushed by the integrator");
            fx.Ui(() => NewReport(WorkOrder("WO-PUSH")));
            // What the SR Integrator app (027) sends through the service to the report chosen in its list.
            var app = new SRIntegratorAppClient(new InstanceContext(new App()), new NetTcpBinding(SecurityMode.None),
                new EndpointAddress("net.tcp://localhost:8732/SRIntegratorService/IntegratorApp"));
            // Registers this client with the service under a new GUID. The exit in finally
            // unregisters it even when the check fails.
            app.IntegratorAppEnter(id);
            try
            {
                // The file is addressed to the open report, whose ID is read on the UI thread.
                app.SendAttachment(fx.Ui(() => fx.Editor.GetServiceReportID()), file);
                DataGridView grid = fx.Ui(() => Find<DataGridView>(fx.Editor, "dgvAttachments"));
                // The attachment arrives later through the service, so the grid is polled on the
                // UI thread for up to 30 seconds.
                Assert.True(SpinWait.SpinUntil(() => fx.Ui(() => grid.Rows.Cast<DataGridViewRow>().Any(r => "pushed.txt".Equals(r.Cells["Filename"].Value))), 30000));
            }
            finally
            {
                app.IntegratorAppExit(id);
            }
        }

        [Fact]
        public void SaveAsPDF_WritesAPdfOfTheReport()
        {
            string pdf = Path.Combine(fx.Dir, "report.pdf");
            fx.Ui(() => NewReport("WO-PDF"));
            Assert.True(fx.Ui(() => fx.Editor.SaveAsPDF(pdf)));
            // ASCII decoding is enough to find the PDF header and page objects in the raw bytes.
            string content = Encoding.ASCII.GetString(File.ReadAllBytes(pdf));
            Assert.StartsWith("%PDF", content);
            // The \b stops /Type /Pages, the page tree, from counting as a page.
            Assert.Matches(@"/Type\s*/Page\b", content);
        }

        [Fact]
        public void Print_WritesTheHtmlViewOfTheReport()
        {
            fx.Ui(() => NewReport("WO-PRINT"));
            Assert.True(fx.Ui(() => fx.Main.Print(false)));
            // Print(false) writes the report's HTML to the temporary print file that RegHelper
            // names, and the test reads that file.
            string html = File.ReadAllText(RegHelper.GetTemporaryPrintHTMLFile());
            Assert.Contains("WO-PRINT", html);
            Assert.Contains("<h1>Service Report</h1>", html);
        }

        [Fact]
        public void EMail_SendsTheReportAndItsPdfToTheOutbox()
        {
            // Only mails new since this point are counted, and those are deleted before the
            // asserts.
            string outbox = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Outbox");
            Directory.CreateDirectory(outbox);
            var before = Directory.GetFiles(outbox, "*.eml");
            fx.Ui(() => NewReport("WO/MAIL")); // a slash, which no file name can hold
            Assert.True(fx.Ui(() => fx.Editor.SendAsXML()));
            Assert.True(fx.Ui(() => fx.Editor.SendAsPDF()));
            var files = Directory.GetFiles(outbox, "*.eml").Except(before).ToList();
            var sent = files.Select(File.ReadAllText).ToList();
            files.ForEach(File.Delete);
            Assert.Equal(2, sent.Count);
            // The slash in the work order must show as a dash in the subject, followed by an
            // underscore. The .stw attachment's file name is quoted.
            Assert.Contains(sent, m => m.Contains("Subject: Service Report WO-MAIL_") && m.Contains(".stw\""));
            Assert.Contains(sent, m => m.Contains(".pdf\""));
        }

        [Fact]
        public void SwitchView_CustomerReportHidesTheTruckSection()
        {
            fx.Ui(() =>
            {
                Control truck = Find<Control>(fx.Editor, "mTruckUC");
                // Report type 1 must hide the truck section and type 0 must show it again.
                Assert.True(fx.Editor.ChangeReportType(1));
                Assert.False(truck.Visible);
                Assert.True(fx.Editor.ChangeReportType(0));
                Assert.True(truck.Visible);
            });
        }

        private string StwFile(int session)
        {
            // A workbench session file holding the session ID, work order, SMU, dealer, customer,
            // model and serial number.
            string file = Path.Combine(fx.Dir, "stw" + session + ".xml");
            File.WriteAllText(file, "<SERVICEREPORTINFORMATION><SESSION><SESSIONID>" + session + "</SESSIONID><WORKORDER>WO-STW</WORKORDER>"
                + "<SMU>100</SMU><SMUUNIT></SMUUNIT><SERVICEDATETIME>2024-03-04</SERVICEDATETIME></SESSION><USER><DEALERCODE>D1</DEALERCODE>"
                + "<EMPLOYEEID>E1</EMPLOYEEID><DEALERNAME>Dealer One</DEALERNAME></USER><PRODUCT><CUSTOMERNAME>Cust</CUSTOMERNAME>"
                + "<MODEL>D9T</MODEL><SERIALNO>XYZ9</SERIALNO></PRODUCT></SERVICEREPORTINFORMATION>");
            return file;
        }

        [Fact]
        public void StwMode_TakesTheSessionFromTheWorkbenchAndWritesItBack()
        {
            string stw = StwFile(4242);
            try
            {
                fx.Ui(() =>
                {
                    // Mode 0 with a session file fills the header from it: the serial number shows
                    // and is read-only.
                    Assert.True(fx.Editor.SetExecutionMode(0, stw));
                    Assert.Equal("XYZ9", Field("mReportHeaderUC", "txtSerialNumber").Text);
                    Assert.True(Field("mReportHeaderUC", "txtSerialNumber").ReadOnly);
                    Type(Field("mReportHeaderUC", "txtCustomer"), "Workbench Customer");
                    // Writing back must keep the session ID and put the edited customer into the
                    // session file.
                    Assert.True(fx.Editor.WriteSTWInformation());
                });
                XmlDocument doc = new XmlDocument();
                doc.Load(stw);
                Assert.Equal("4242", doc.SelectSingleNode("/SERVICEREPORTINFORMATION/SESSION/SESSIONID").InnerText);
                Assert.Equal("Workbench Customer", doc.SelectSingleNode("/SERVICEREPORTINFORMATION/PRODUCT/CUSTOMERNAME").InnerText);
            }
            finally
            {
                // Back to mode 1 with a new report, so the next test starts from the state the
                // others expect.
                fx.Ui(() => { fx.Editor.ExecutionMode = 1; fx.Editor.CreateReport(); });
            }
        }

        [Fact]
        public void StwMode_OpeningAReportAgainReplacesTheStoredRowsOfTheSession()
        {
            string file = Path.Combine(fx.Dir, "session.stw"), att = Path.Combine(fx.Dir, "session-notes.txt");
            File.WriteAllText(att, "session notes");
            // A session of this run (the report database keeps the sessions of earlier runs).
            int session = new Random().Next(100000, 999999);
            try
            {
                fx.Ui(() =>
                {
                    Assert.True(fx.Editor.SetExecutionMode(0, StwFile(session)));
                    Type(Field("mRepairBackgroundUC", "txtCustomerComplaint"), "Noisy pump");
                    Assert.True(fx.Editor.AddAttachmentFile(att));
                    fx.Editor.CurrentSaveFileName = file;
                    Assert.True(fx.Main.SaveReport(false));
                });
                // Keeps the ID of the row from the first save, before opening the file stores the
                // report again.
                long stored = Db("SELECT MAX(ID) FROM WorkOrder WHERE SessionID = @wo", session.ToString());
                Assert.True(fx.Ui(() => fx.Editor.OpenReport(file)));
                // The report is stored once for the session, and the rows of its earlier copy are gone.
                Assert.Equal(1, Db("SELECT COUNT(*) FROM WorkOrder WHERE SessionID = @wo", session.ToString()));
                // Rows still tied to the old ID must be gone from each table. Here the @wo
                // parameter carries that old ID.
                foreach (string table in new[] { "RepairBackground", "Attachments", "Truck" })
                    Assert.Equal(0, Db("SELECT COUNT(*) FROM " + table + " WHERE WOID = @wo", stored.ToString()));
                // The reopened report must still hold its one attachment.
                Assert.Single(SavedReport("session-again.stw").SelectNodes("//ATTACHMENTS/ATTACHMENT"));
            }
            finally
            {
                fx.Ui(() => { fx.Editor.ExecutionMode = 1; fx.Editor.CreateReport(); });
            }
        }

        [Fact]
        public void LanguageChange_KeepsTheWorkOrderClosingAnswers()
        {
            fx.Ui(() =>
            {
                NewReport(WorkOrder("WO-LANG"));
                Control closing = Find<Control>(fx.Editor, "mWorkOrderClosingUC");
                ComboBox jobCompleted = Find<ComboBox>(closing, "cboIsJobCompleted");
                jobCompleted.SelectedValue = "Yes";
                // Writes the answer into the data at once, as leaving the combo would.
                jobCompleted.DataBindings["SelectedValue"].WriteValue();
                // What the editor does to every section when the report language is set.
                var language = closing.GetType().GetProperty("CurrentLanguage");
                // Setting the property to its own current value reruns the language change without
                // picking a different language.
                language.SetValue(closing, language.GetValue(closing));
                Assert.Equal("Yes", jobCompleted.SelectedValue);
            });
            Assert.Equal("Yes", SavedReport("lang.stw").SelectSingleNode("//WORKORDERCLOSING/JOBCOMPLETED").InnerText);
        }

        [Fact]
        public void SisImport_TakesThePartsOrderedForTheSession()
        {
            // The parts file goes where RegHelper says the SIS file is read from. Opening session
            // 4343, whose ID it carries, takes the parts in.
            string sis = RegHelper.GetSISFileName();
            File.WriteAllText(sis, "<PARTSFILE><HEADER><SESSIONID>4343</SESSIONID><WORKORDER>WO-STW</WORKORDER></HEADER>"
                + "<PARTSLIST><OrderID>ORD-1</OrderID><WorkOrder>WO-STW</WorkOrder><Segment>01</Segment>"
                + "<operation></operation><Notes>n</Notes><Model>D9T</Model><PARTDETAILS><PARTNAME>Oil filter</PARTNAME><PARTNUMBER>1R-0750</PARTNUMBER>"
                + "<PARTQTY>2</PARTQTY><PARTSMCS>1308</PARTSMCS><PARTNOTE></PARTNOTE><PARTGROUPNAME>Filters</PARTGROUPNAME><PARTGROUPNUMBER>G1</PARTGROUPNUMBER>"
                + "</PARTDETAILS></PARTSLIST></PARTSFILE>");
            try
            {
                // The order's segment (01) is in the report, so the dialog takes the parts by itself.
                fx.Ui(() => fx.Editor.SetExecutionMode(0, StwFile(4343)));
                // Taking the parts must remove the file.
                Assert.False(File.Exists(sis));
                XmlNode order = SavedReport("sis.stw").SelectSingleNode("//PARTORDERRECS/PARTORDERREC");
                Assert.Equal("ORD-1", order["ORDERID"].InnerText);
                Assert.Contains("1R-0750", order.OuterXml);
            }
            finally
            {
                // Deleting a file that is already gone does nothing, so this only matters when the
                // import did not run.
                File.Delete(sis);
                fx.Ui(() => { fx.Editor.ExecutionMode = 1; fx.Editor.CreateReport(); });
            }
        }

        [Fact]
        public void Preferences_AreSavedToTheFileOfTheExecutionMode()
        {
            // The preference file names for modes 1 and 0. The finally block deletes both.
            string standAlone = RegHelper.GetUserPreferenceFileName(1), workbench = RegHelper.GetUserPreferenceFileName(0);
            try
            {
                foreach (int mode in new[] { 1, 0 })
                {
                    fx.Ui(() => fx.Editor.ExecutionMode = mode);
                    // The preferences dialog is answered by setting the employee ID, EMP-1 or
                    // EMP-0, and pressing OK. The answer is set up before ShowPreferences opens
                    // the dialog.
                    var dialog = fx.Answer("frmPreferences", f =>
                    {
                        ((frmPreferences)f).textEmployeeId.Text = "EMP-" + mode;
                        ((frmPreferences)f).buttonOK.PerformClick();
                    });
                    fx.Ui(() => fx.Main.ShowPreferences(null, EventArgs.Empty));
                    dialog.Wait();
                    // Each mode's ID must land in the file for that mode.
                    Assert.Contains("<EmployeeID>EMP-" + mode + "</EmployeeID>", File.ReadAllText(mode == 1 ? standAlone : workbench));
                }
            }
            finally
            {
                File.Delete(standAlone);
                File.Delete(workbench);
                // With both files gone, mode 1 is restored and its preferences are read again from
                // the mode-1 file name.
                fx.Ui(() => { fx.Editor.ExecutionMode = 1; Preferences.Instance.ReadPreferenceXML(standAlone); });
            }
        }

        [Fact]
        public void SpellCheck_ChangesTheMisspelledWord()
        {
            fx.Ui(() =>
            {
                NewReport("WO-SPELL");
                Type(Field("mReportHeaderUC", "txtManufacturer"), "");
                Type(Section<TextBox>(fx.Editor, "mReportHeaderUC", "txtInstructions"), "Check teh oil");
            });
            // The spelling dialog must show teh and is told to change it to the. The message box
            // shown at the end is answered OK.
            var spelling = fx.Answer("SpellingDialogForm", f =>
            {
                Assert.Equal("teh", Find<TextBox>(f, "ProblemText").Text);
                Find<TextBox>(f, "ChangeToText").Text = "the";
                Find<Button>(f, "ChangeBtn").PerformClick();
            });
            var done = fx.Click("MsgBox", "OK");
            Assert.True(fx.Ui(() => fx.Editor.CheckSpellingCurrentSegment()));
            spelling.Wait();
            done.Wait();
            Assert.Equal("Check the oil", SavedReport("spelled.stw").SelectSingleNode("//REPHEADER/INSTRUCTIONS").InnerText);
            // The main window must be enabled again once the dialogs have closed.
            Assert.True(fx.Ui(() => fx.Main.Enabled));
        }

        [Fact]
        public void LanguageTemplate_SavesTheTranslatedLabels()
        {
            // The file the template is expected to write for French. It is deleted in finally.
            string french = Path.Combine(RegHelper.GetLanguageLabelPath(), "SERVICE_REPORT_LABEL_000C.xml");
            try
            {
                var template = fx.Answer("LanguageTemplateForm", f =>
                {
                    ComboBox newLanguage = Find<ComboBox>(f, "cboNew");
                    newLanguage.SelectedIndex = newLanguage.FindStringExact("French");
                    // The first DataGridView on the form, whatever its name.
                    DataGridView labels = Find<DataGridView>(f, c => true);
                    labels.Rows[0].Cells["NewString"].Value = "Oui";
                    Find<Button>(f, "btnSave").PerformClick();
                    // Closing the form lets ShowLanguageTemplate return, which the test waits for.
                    f.Close();
                });
                Assert.True(fx.Ui(() => fx.Editor.ShowLanguageTemplate()));
                template.Wait();
                XmlDocument doc = new XmlDocument();
                doc.Load(french);
                Assert.Equal("French", doc.DocumentElement.GetAttribute("language"));
                // The root element carries the language, and its first child holds the translated
                // first label.
                Assert.Equal("Oui", doc.DocumentElement.FirstChild.InnerText);
            }
            finally
            {
                File.Delete(french);
            }
        }

        [Fact]
        public void Attachments_AreStoredInTheReport()
        {
            string file = Path.Combine(fx.Dir, "photo-notes.txt");
            File.WriteAllText(file, "brake pads worn");
            fx.Ui(() =>
            {
                NewReport("WO-ATT");
                Assert.True(fx.Editor.AddAttachmentFile(file));
                Assert.Equal(1, Find<DataGridView>(fx.Editor, "dgvAttachments").Rows.Count);
            });
            XmlNode attachment = SavedReport("att.stw").SelectSingleNode("//ATTACHMENTS/ATTACHMENT");
            Assert.Equal("photo-notes.txt", attachment["FILENAME"].InnerText);
            // The attachment's content is stored as base64 in FILEDATA, and decoding it gives back
            // the file's text.
            Assert.Equal("brake pads worn", Encoding.UTF8.GetString(Convert.FromBase64String(attachment["FILEDATA"].InnerText)));
        }

        [Fact]
        public void ApplicationData_TakesTheTechnicalAnalysisReport()
        {
            // A .ta-to-servicereport file goes to the application data grid rather than the
            // attachments.
            string ta = Path.Combine(fx.Dir, "result.ta-to-servicereport");
            File.WriteAllText(ta, "<analysis sessionID=\"1\"><TAReport><header><date>01/02/2024</date><time>10:00</time></header>"
                + "<finding>Injector 3 weak</finding></TAReport></analysis>");
            fx.Ui(() =>
            {
                NewReport("WO-TA");
                Assert.True(fx.Editor.AddAttachmentFile(ta));
                Assert.Equal(1, Find<DataGridView>(fx.Editor, "dgvApplicationData").Rows.Count);
            });
            XmlNode info = SavedReport("ta.stw").SelectSingleNode("//SERVICETOOLINFO/INFOREC");
            // The file must be stored as service tool info with application ID TA, with the
            // analysis XML kept in DATA.
            Assert.Equal("TA", info["APPID"].InnerText);
            Assert.Contains("Injector 3 weak", info["DATA"].InnerXml);
        }

        [Fact]
        public void Sections_GridNewButtonsAddRows()
        {
            fx.Ui(() =>
            {
                NewReport("WO-GRID");
                fx.Editor.ExpandAll();
                foreach (string section in new[] { "mLaborUC", "mMiscCostsUC", "mMileageUC" })
                {
                    // The first grid in each section, whatever its name.
                    DataGridView grid = Find<DataGridView>(Find<Control>(fx.Editor, section), g => true);
                    int rows = grid.Rows.Count;
                    Section<Button>(fx.Editor, section, "btnNew").PerformClick();
                    // Each press of New must add exactly one row.
                    Assert.Equal(rows + 1, grid.Rows.Count);
                }
            });
        }

        [Fact]
        public void PageDown_ScrollsTheSectionsOneStep()
        {
            fx.Ui(() =>
            {
                fx.Editor.ExpandAll();
                ScrollProperties scroll = Find<Panel>(fx.Editor, "mSectionsPanel").VerticalScroll;
                scroll.Value = 0;
                Message msg = new Message();
                object[] args = { msg, Keys.Next };
                // ProcessCmdKey is protected, so it is called by reflection with Keys.Next, the
                // Page Down key. From a scroll value of 0, the value must become 200.
                typeof(Control).GetMethod("ProcessCmdKey", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).Invoke(fx.Editor, args);
                Assert.Equal(200, scroll.Value);
            });
        }

        private ListBox Segments()
        {
            return Section<ListBox>(fx.Editor, "mSegmentManagerUC", "lstSegments");
        }

        private void AddSegment(string name)
        {
            // The input box answer is set up before the click that opens the box and waited on
            // after it.
            var add = fx.Answer("InputBox", f => { Find<TextBox>(f, "txtInput").Text = name; Find<Button>(f, b => b.Text == "OK").PerformClick(); });
            fx.Ui(() => Section<Button>(fx.Editor, "mSegmentManagerUC", "btnAddSegment").PerformClick());
            add.Wait();
        }

        [Fact]
        public void Segments_AreAddedRenamedAndDeleted()
        {
            fx.Ui(() => NewReport("WO-SEG"));
            ListBox segments = fx.Ui(() => Segments());
            // Returns the item texts as the list shows them, read again on the UI thread at each
            // call.
            Func<string[]> names = () => fx.Ui(() => segments.Items.Cast<object>().Select(i => segments.GetItemText(i)).ToArray());

            AddSegment("07");
            // Segment names are matched with StartsWith on the shown text.
            Assert.Contains(names(), n => n.StartsWith("07"));

            int at07 = Array.FindIndex(names(), n => n.StartsWith("07"));
            fx.Ui(() => segments.SelectedIndex = at07);
            var rename = fx.Answer("InputBox", f => { Find<TextBox>(f, "txtInput").Text = "08"; Find<Button>(f, b => b.Text == "OK").PerformClick(); });
            fx.Ui(() => Section<Button>(fx.Editor, "mSegmentManagerUC", "btnRename").PerformClick());
            rename.Wait();
            Assert.Contains(names(), n => n.StartsWith("08"));
            Assert.DoesNotContain(names(), n => n.StartsWith("07"));

            int at08 = Array.FindIndex(names(), n => n.StartsWith("08"));
            fx.Ui(() => segments.SelectedIndex = at08);
            // Deleting asks for confirmation, which is answered Yes.
            var delete = fx.Click("MsgBox", "Yes");
            fx.Ui(() => Section<Button>(fx.Editor, "mSegmentManagerUC", "btnDelete").PerformClick());
            delete.Wait();
            Assert.DoesNotContain(names(), n => n.StartsWith("08"));
        }

        [Fact]
        public void SystemInfo_ShowsTheVersionsOfTheProgramAndLibrary()
        {
            string text = null;
            var info = fx.Answer("MessageBoxForm", f =>
            {
                // Mono's message box draws its text itself: it is kept in a field of the form.
                text = string.Join(" ", f.GetType().GetFields(System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Where(x => x.FieldType == typeof(string)).Select(x => (string)x.GetValue(f)));
                Find<Button>(f, b => b.Text == "OK").PerformClick();
            });
            Assert.True(fx.Ui(() => fx.Editor.ShowSystemInfo()));
            info.Wait();
            // The expected version string must appear among the message box's string fields.
            Assert.Contains("8.1.0.0", text);
        }

        [Fact]
        public void Close_AsksToSaveAChangedReport()
        {
            fx.Ui(() => NewReport("WO-CLOSE"));
            // Cancel on the save prompt makes AskToSave return false. No makes it return true,
            // after which ServerClosing must succeed.
            var cancel = fx.Click("MessageBoxForm", "Cancel");
            Assert.False(fx.Ui(() => fx.Main.AskToSave()));
            cancel.Wait();
            var no = fx.Click("MessageBoxForm", "No");
            Assert.True(fx.Ui(() => fx.Main.AskToSave()));
            no.Wait();
            Assert.True(fx.Ui(() => fx.Editor.ServerClosing()));
        }
    }
}
