using System.Data;

namespace TechnicalAnalysis
{
	/// <summary>What a report needs to know of one inspection type (TA1, TA2, Daily, PM).</summary>
	public interface IReportInspType
	{
		string GetInspType();
		string GetInspTypeHdrValue();
		string InspTypeFilterExpr { get; }
		void AssignInspTypeTestValues(DataRow drRptTest, DataRow drCommonTest);
		void ModifyDisplayProperties(DisplayProperties objDisplayProperties);
	}

	/// <summary>Raised by DataGridComboBoxColumn when the status of a grid row is picked.</summary>
	public delegate void ComboValueChanged(int intRowNum, string strValue);

	/// <summary>What Save As writes: an inspection (.ta) or a template (.tat).</summary>
	public enum SaveFileTypes
	{
		TAInspection,
		TATemplate
	}
}
