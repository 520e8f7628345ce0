/*
 * Drives the Technical Analysis main window's reports, search, preferences, help and Service
 * Report features on a checklist saved through the TAWindow base class, and asserts on what each
 * one produces rather than on its screens. Reports are read back as the text their Crystal
 * document exports, captured by a callback for the report form while the same call its menu item
 * makes runs. Some tests change process-wide state (the units setting, the dealer image), so they
 * put it back before ending, because every test shares one process and runs one at a time.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using CrystalDecisions.Windows.Forms;
using Xunit;

namespace TechnicalAnalysis.Tests
{
    // Issue 16 jobs: the reports, search, preferences, help, release notes, help desk and about, add to Service Report.
    public class TAReportsTests : TAWindow
    {
        // Opens a report as its menu item does and gives the text the viewer exports.
        private string Report(string name, string type)
        {
            // Stays null if the report form never opens, so a report that fails to show surfaces
            // as a failed Contains on null rather than as stale text.
            string text = null;
            // The callback exports the viewer's report to report.txt and closes the form; each
            // call overwrites the same file, so reports must be read one after another.
            using (new Dialogs().On("frmReportDet", f =>
            {
                ReportDocument report = (ReportDocument)f.Controls.OfType<CrystalReportViewer>().Single().ReportSource;
                string file = Path.Combine(folder, "report.txt");
                report.ExportToDisk(ExportFormatType.Text, file);
                text = File.ReadAllText(file);
                f.Close();
            }))
            {
                // Called inside the using block so the callback is registered while LoadReport
                // shows the report form.
                header.LoadReport(name, type);
            }
            return text;
        }

        [Fact]
        public void TheTwentyTwoReportsShowAndExport()
        {
            // Gives TA1 Engine's first row the status Action; the edits below add a comment, an
            // overall status and a TA2 observation for the reports to show.
            SavedInspection("1LW00123");
            DataView engine = Select("TA1", "Engine");
            engine[0]["comments"] = "Leak at the oil pan";
            Select("TA1", "Overall System Status")[0]["status"] = "Normal";
            // Entered as a decimal so the report's number format can be checked: 34100 becomes
            // "34,100.00".
            Select("TA2", "Hydraulic System")[0]["observation"] = 34100m;

            string[] kinds = { TACommon.strSSSR, TACommon.strDIR, TACommon.strDIR_WSAC, TACommon.strBPIR, TACommon.strAARSR, TACommon.strAARSR_WSAC };
            Dictionary<string, string> reports = new Dictionary<string, string>();
            // The Where drops the system summary kind (strSSSR) for Daily and PM only, which gives
            // 4 × 6 = 24 minus 2 = 22 reports.
            foreach (string type in new[] { "TA1", "TA2", "Daily", "PM" })
                foreach (string kind in kinds.Where(k => k != TACommon.strSSSR || type == "TA1" || type == "TA2"))
                    reports[type + " " + kind] = Report(kind, type);
            Assert.Equal(22, reports.Count);
            // The "without Specs & Comments" kinds share the report type of their full kind.
            foreach (KeyValuePair<string, string> report in reports)
                Assert.Contains("reporttype: " + report.Key.Substring(report.Key.IndexOf(' ') + 1)
                    .Replace(" Without Specs & Comments", "").Replace(" without Specs & Comments", ""), report.Value);

            // The detailed report of TA1 shows each test's status, description and comments on one
            // line, plus the header's serial number.
            string detailed = reports["TA1 " + TACommon.strDIR];
            Assert.Contains("status: Action | description: Oil leaks | comments: Leak at the oil pan", detailed);
            Assert.Contains("serialnumber: 1LW00123", detailed);
            Assert.DoesNotContain("Belt condition", detailed);
            // The without-Specs-&-Comments variant leaves out the comments field entirely, not
            // just its text.
            Assert.DoesNotContain("comments:", reports["TA1 " + TACommon.strDIR_WSAC]);
            Assert.Contains("Belt condition", reports["TA1 " + TACommon.strBPIR]);
            Assert.Contains("status: Normal | description: Overall machine condition", reports["TA1 " + TACommon.strSSSR]);
            Assert.Contains("observation: 34,100.00", reports["TA2 " + TACommon.strDIR]);
            // TA1 has no observation column, so the detailed TA1 report prints no observation
            // field at all.
            Assert.DoesNotContain("observation:", reports["TA1 " + TACommon.strDIR]);
            Assert.Contains("Oil leaks", reports["TA1 " + TACommon.strAARSR]);
            // The Action item "Oil leaks" appears in the action-items report but not in the system
            // summary, which lists systems rather than tests.
            Assert.DoesNotContain("Oil leaks", reports["TA1 " + TACommon.strSSSR]);
            Assert.Contains("Part-no: 1R-0750", reports["PM " + TACommon.strBPIR]);

            using (Dialogs dialogs = new Dialogs())
            {
                // With no serial number, LoadReport shows this one message and no report form.
                Control<TextBox>("txtSerialNo").Text = "";
                header.LoadReport(TACommon.strDIR, "TA1");
                Assert.Equal(new[] { "Enter a serial number before generating a report." }, dialogs.Messages);
            }
        }

        [Fact]
        public void SearchFindsAndOpensASavedInspection()
        {
            string file = SavedInspection("1LW00777");
            File.WriteAllText(Path.Combine(folder, "notes.txt"), "1LW00777");
            Control<TextBox>("txtSerialNo").Text = "";
            // Both start at -1 so an unrun callback fails the count assertions.
            int found = -1, foundLater = -1;
            using (new Dialogs().On("frmSearch", f =>
            {
                frmSearch search = (frmSearch)f;
                // A from date of tomorrow with no end date finds nothing, because the inspection
                // was saved today.
                foundLater = search.Search(folder, "", DateTime.Today.AddDays(1), null);
                // The lowercase serial number still matches, and notes.txt, which also contains
                // the serial number, is not counted: only the saved .ta file makes found equal 1.
                found = search.Search(folder, "1lw00777", DateTime.Today, DateTime.Today);
                // Opening the first result loads that file; the serial box was cleared beforehand,
                // so the serial number asserted below can only come from the opened file.
                search.OpenResult(0);
            }))
            {
                header.LoadSearchDialog();
            }
            Assert.Equal(0, foundLater);
            Assert.Equal(1, found);
            Assert.Equal(file, TACommon.searchFile);
            Assert.Equal("1LW00777", TAHeader.strSerialNo);
        }

        [Fact]
        public void PreferencesSetPMUnitsAndDealerLogo()
        {
            // The units setting persists beyond this test, so the finally block puts back US units
            // even when an assertion fails.
            try
            {
                using (frmPreferences preferences = new frmPreferences())
                {
                    preferences.Show();
                    Ui.Find<RadioButton>(preferences, "rbMetric").Checked = true;
                    Ui.Find<Button>(preferences, "btnOK").PerformClick();
                }
                NewChecklist("1LW00123");
                // With metric units chosen, the PM node of a new checklist offers only the metric
                // 250-hour interval.
                Assert.Equal(new[] { "Every 250 Service Hours (Metric)" }, Node("PM", null).Nodes.Cast<TreeNode>().Select(n => n.Text));
            }
            finally
            {
                TACommon.settings.PutSetting(TACommon.strUnitsXML, TACommon.strUSUnits);
            }

            string picture = Path.Combine(folder, "logo.png");
            // An 8×8 blank PNG is enough for SetDealerLogo to store a copy at the dealer image
            // path.
            using (System.Drawing.Bitmap logo = new System.Drawing.Bitmap(8, 8))
                logo.Save(picture, System.Drawing.Imaging.ImageFormat.Png);
            using (frmDealerLogoDlg dealerLogo = new frmDealerLogoDlg())
            {
                dealerLogo.Show();
                dealerLogo.SetDealerLogo(picture);
            }
            Assert.True(File.Exists(TACommon.GetTADealerImagePath()));
            // Removed so later tests and runs start without a dealer logo.
            TACommon.DeleteFile(TACommon.GetTADealerImagePath());
        }

        [Fact]
        public void HelpContentsShowTheHelpFile()
        {
            Desktop.Use();
            using (Dialogs dialogs = new Dialogs())
            {
                Menu("mnuHelpContents").PerformClick();
                Assert.Empty(dialogs.Messages);
            }
            // The help menu item opens the English CHM from the Help folder under the program
            // location, without any message box first.
            Assert.True(Desktop.Opened(Path.Combine(TACommon.strLocation, "Help", "TAHELP_EN.CHM")));
        }

        [Fact]
        public void ReleaseNotesOpen()
        {
            Desktop.Use();
            using (Dialogs dialogs = new Dialogs())
            {
                Menu("mnuReleaseNotes").PerformClick();
                Assert.Empty(dialogs.Messages);
            }
            Assert.True(Desktop.Opened(Path.Combine(TACommon.strLocation, "Help", "TA_RELEASE_NOTES_en.TXT")));
        }

        [Fact]
        public void HelpDeskAndAboutOpen()
        {
            using (frmHelpDesk helpDesk = new frmHelpDesk())
            {
                helpDesk.Show();
                Assert.Equal("support@helpdesk.example", Ui.Find<Label>(helpDesk, "lblEmailAddress").Text);
            }
            using (frmAboutTA about = new frmAboutTA())
            {
                about.Show();
                // The About label begins with "Version " followed by the version of the assembly
                // that holds TAMainForm.
                Assert.StartsWith("Version " + typeof(TAMainForm).Assembly.GetName().Version, Ui.Find<Label>(about, "lblVersion").Text);
            }
        }

        [Fact]
        public void AddToServiceReportWritesTheFileServiceReportImports()
        {
            Assert.True(TACommon.ServiceReportIsInstalled());
            Desktop.Use();
            SavedInspection("1LW00123");
            Select("TA1", "Hydraulic System")[0]["comments"] = "Hose chafed";

            // The full inspection through the menu: written to the temp folder, opened in the program
            // associated with it and left there for it.
            string[] before = Directory.GetFiles(Path.GetTempPath(), "*.ta-to-servicereport");
            using (new Dialogs().On("frmSendToServiceReport", f => Ui.Find<Button>(f, "btnOK").PerformClick()))
            {
                Menu("mnuAddToServiceReport").PerformClick();
            }
            // The file list taken before the click makes Single pick only the file this click
            // wrote; it fails if none or several were written.
            string written = Directory.GetFiles(Path.GetTempPath(), "*.ta-to-servicereport").Except(before).Single();
            Assert.True(Desktop.Opened(written));
            string full = Path.Combine(folder, "full.ta-to-servicereport");
            // Moved into the test folder so it is deleted with that folder.
            File.Move(written, full);
            string actions = Path.Combine(folder, "actions.ta-to-servicereport");
            // Switches the content to action items only, and writes a second file directly without
            // the menu or dialog.
            TACommon.strContentToServiceReport = TACommon.strSendAARSToServRpt;
            new TAMain().WriteServiceReport(actions);

            XmlDocument document = new XmlDocument();
            document.Load(full);
            XmlNode report = document.SelectSingleNode("analysis/TAReport");
            Assert.Equal(TAHeader.dtInspectionDate.ToShortDateString(), report.SelectSingleNode("header/date").InnerText);
            // The full file lists the two TA1 tests changed in this test, Engine's "Oil leaks"
            // then Hydraulic's "Hose condition", in that order.
            Assert.Equal(new[] { "Oil leaks", "Hose condition" },
                report.SelectNodes("inspections[@type='TA1']/system/test/description").Cast<XmlNode>().Select(n => n.InnerText));
            document.Load(actions);
            // The action-items file keeps only "Oil leaks", the test whose status is Action.
            Assert.Equal(new[] { "Oil leaks" },
                document.SelectNodes("analysis/TAReport/inspections/system/test/description").Cast<XmlNode>().Select(n => n.InnerText));
        }
    }
}
