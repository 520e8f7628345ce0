using System;
using System.Data;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Report window: builds the data of one of the report kinds for one inspection type (TA1,
	/// TA2, Daily, PM) from the current checklist and shows it in the report viewer, which can
	/// export it.
	/// </summary>
	public class frmReportDet : System.Windows.Forms.Form
	{
		private CrystalReportViewer crvReport;

		public frmReportDet(int intWidth, int intHeight)
		{
			InitializeComponent();
			this.Size = new Size(intWidth, intHeight);
		}

		private void InitializeComponent()
		{
			this.crvReport = new CrystalReportViewer();
			this.SuspendLayout();
			this.crvReport.Dock = System.Windows.Forms.DockStyle.Fill;
			this.crvReport.Name = "crvReport";
			this.Controls.Add(this.crvReport);
			this.Name = "frmReportDet";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.ResumeLayout(false);
		}

		public void GenerateReport(string strReportName, string strReportType)
		{
			try
			{
				IReport oReport;
				switch (strReportName)
				{
					case TACommon.strSSSR: oReport = new CSSSR(); break;
					case TACommon.strDIR: oReport = new CDIR(); break;
					case TACommon.strDIR_WSAC: oReport = new CDIR_WSAC(); break;
					case TACommon.strBPIR: oReport = new CBIR(); break;
					case TACommon.strAARSR: oReport = new CAARS(); break;
					default: oReport = new CAARS_WSAC(); break;
				}
				switch (strReportType)
				{
					case TACommon.strTA1: oReport.SetTA1InspType(); break;
					case TACommon.strTA2: oReport.SetTA2InspType(); break;
					case TACommon.strDI: oReport.SetDailyInspType(); break;
					default: oReport.SetPMInspType(); break;
				}
				DataSet dsReport = oReport.GetDataSet();
				DisplayProperties dispProp = oReport.ReportDisplayProperties;

				// What the report layout leaves out: the language captions (labels of the layout), the
				// logo settings,
				// the TA2 measurement columns outside the TA2 main section, specs and comments in
				// the "without" reports, and tech tips unless the report shows them.
				HideColumns(dsReport, TACommonDBString.strLangCaptions, null);
				HideColumns(dsReport, TACommonDBString.strTblRH, new string[] { TACommonDBString.strFldImagePath,
					TACommonDBString.strFldDisplayCompanyLogo, TACommonDBString.strFldDisplayDealerLogo });
				if (dispProp.MainSection != TACommon.strTA2)
					HideColumns(dsReport, TACommonDBString.strTblTest2, new string[] { TACommonDBString.strColUnits, TACommonDBString.strColObservation,
						TACommonDBString.strColSpecification, TACommonDBString.strColPlusTol, TACommonDBString.strColMinusTol });
				if (strReportName == TACommon.strDIR_WSAC || strReportName == TACommon.strAARSR_WSAC)
					HideColumns(dsReport, TACommonDBString.strTblTest2, new string[] { TACommonDBString.strColComments,
						TACommonDBString.strColSpecification, TACommonDBString.strColPlusTol, TACommonDBString.strColMinusTol });
				if (!dispProp.ShowTechTips)
					HideColumns(dsReport, TACommonDBString.strFldTechTip, null);

				ReportDocument rptDocument = new ReportDocument();
				rptDocument.SetDataSource(dsReport);
				crvReport.ReportSource = rptDocument;
				this.Text = strReportType + " - " + strReportName;
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToLog(2003, 3006, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		private static void HideColumns(DataSet dsReport, string strTable, string[] strColumns)
		{
			DataTable dtTable = dsReport.Tables[strTable];
			if (dtTable == null) return;
			foreach (DataColumn dc in dtTable.Columns)
				if (strColumns == null || Array.IndexOf(strColumns, dc.ColumnName) >= 0)
					dc.ColumnMapping = MappingType.Hidden;
		}
	}
}
