// Stand-in for the Crystal Reports Windows Forms viewer (CrystalDecisions.Windows.Forms, commercial): shows the
// report source as read-only text and offers Export, which writes it as a plain text file.
using System;
using System.Drawing;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;

namespace CrystalDecisions.Windows.Forms
{
    public class CrystalReportViewer : UserControl
    {
        private readonly TextBox txtReport = new TextBox();
        private object reportSource;

        public CrystalReportViewer()
        {
            ToolStrip bar = new ToolStrip();
            bar.Items.Add("Export", null, delegate { ExportReport(); });
            txtReport.Multiline = true;
            txtReport.ReadOnly = true;
            txtReport.ScrollBars = ScrollBars.Both;
            txtReport.WordWrap = false;
            txtReport.Font = new Font(FontFamily.GenericMonospace, 9F);
            txtReport.Dock = DockStyle.Fill;
            Controls.Add(txtReport);
            Controls.Add(bar);
        }

        public object ReportSource
        {
            get { return reportSource; }
            set
            {
                reportSource = value;
                ReportDocument doc = value as ReportDocument;
                txtReport.Text = doc == null ? "" : doc.Render();
            }
        }

        public void ExportReport()
        {
            ReportDocument doc = reportSource as ReportDocument;
            if (doc == null) return;
            using (SaveFileDialog dlg = new SaveFileDialog())
            {
                // Only plain text can be exported here, unlike the Crystal Reports viewer, whose
                // export dialog also offers formats such as PDF, Word and Excel.
                dlg.Filter = "Text (*.txt)|*.txt";
                if (dlg.ShowDialog(this) == DialogResult.OK)
                    doc.ExportToDisk(ExportFormatType.Text, dlg.FileName);
            }
        }
    }
}
