namespace Bellatec.ServiceReport.Utility
{
	/// <summary>
	/// Which set of sections the report shows: the full service report or the customer's report.
	/// </summary>
	public enum ReportView
	{
		ServiceReport,
		CustomerReport
	}

	public partial class Preferences
	{
		/// <summary>
		/// STW: hosted by the Service Tooling Workbench (ReportUserPref.xml); Windows: the
		/// stand-alone program (ReportStandAlonePref.xml).
		/// </summary>
		public enum enumExecutionMode
		{
			STW = 0,
			Windows = 1
		}
	}
}
