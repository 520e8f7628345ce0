namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// The sections of the report; each section control names its own for the log.
	/// </summary>
	public enum UserInterface
	{
		ReportHeader = 2101, Truck, SegmentInfo, PartCausingFailure, Labor, MiscCosts, Mileage, RepairBackground,
		WorkOrderClosing, AdditionalOpportunities, Parts, ApplicationData, Attachments, Expenses
	}

	internal partial class BaseUserCtrl
	{
		/// <summary>
		/// The section this control shows, used as the module code of its log entries.
		/// </summary>
		protected virtual UserInterface UserInterfaceModule
		{
			get { return default(UserInterface); }
		}
	}
}
