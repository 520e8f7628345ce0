/*
 * Fills in a new report in the editor and saves it as an .stw XML file. It then clears the editor
 * with another new report and opens the file again to check that the values came back. Finally it
 * reads the file itself to check the version attribute and the work order element. The editor
 * comes from the shared collection's fixture, and every step on the controls runs inside its Ui
 * call.
 */
using System.IO;
using System.Windows.Forms;
using System.Xml;
using Xunit;
using static ServiceReport.Tests.RptServerFixture;

namespace ServiceReport.Tests
{
    /// <summary>The report editor (ParentUC of servicereport.dll) hosted in RptServer's main window.</summary>
    [Collection("RptServer")]
    public class EditorTests
    {
        private readonly RptServerFixture fx;

        public EditorTests(RptServerFixture fx)
        {
            this.fx = fx;
        }

        /// <summary>Types into a field and leaves it, which writes the text to the report's data (validation).</summary>
        internal static void Type(TextBox box, string text)
        {
            box.Text = text;
            // Setting Text alone does not reach the bound report data until the field is
            // validated. WriteValue pushes the text to the data source at once, as leaving the
            // field would.
            box.DataBindings["Text"].WriteValue();
        }

        [Fact]
        public void NewReport_FilledSection_SavesStwThatOpensAgainWithTheSameValues()
        {
            string file = Path.Combine(fx.Dir, "new.stw");
            fx.Ui(() =>
            {
                var ed = fx.Editor;
                Assert.True(ed.CreateReport());
                Type(Section<TextBox>(ed, "mReportHeaderUC", "txtWorkOrder"), "WO-4711");
                Type(Section<TextBox>(ed, "mReportHeaderUC", "txtCustomer"), "Acme Haulage");
                Type(Section<TextBox>(ed, "mRepairBackgroundUC", "txtCustomerComplaint"), "Engine stalls when hot");
                Assert.True(ed.SaveAsXML(file));

                Assert.True(ed.CreateReport());
                // The new report must clear the field, so the values checked next can only have
                // come from the file.
                Assert.Equal("", Section<TextBox>(ed, "mReportHeaderUC", "txtWorkOrder").Text);

                Assert.True(ed.OpenReport(file));
                Assert.Equal("WO-4711", Section<TextBox>(ed, "mReportHeaderUC", "txtWorkOrder").Text);
                Assert.Equal("Acme Haulage", Section<TextBox>(ed, "mReportHeaderUC", "txtCustomer").Text);
                Assert.Equal("Engine stalls when hot", Section<TextBox>(ed, "mRepairBackgroundUC", "txtCustomerComplaint").Text);
            });
            XmlDocument doc = new XmlDocument();
            doc.Load(file);
            Assert.Equal("2008A", doc.DocumentElement.GetAttribute("version"));
            Assert.Equal("WO-4711", doc.SelectSingleNode("/STWSERVICEREPORT/REPHEADER/WORKORDER").InnerText);
        }
    }
}
