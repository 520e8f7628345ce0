using System;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Header of the inspection being edited, shared by the whole program. The header controls of
	/// TAHeaderInformation write it; saving, reports and the service report read it.
	/// </summary>
	public class TAHeader
	{
		public static string strSerialNo = string.Empty;
		public static string strInspector = string.Empty;
		/// <summary>Null while the temperature box is empty.</summary>
		public static decimal? decTemparature = null;
		public static string strModel = string.Empty;
		public static string strWorkOrder = string.Empty;
		public static string strDealer = string.Empty;
		public static string strCustomer = string.Empty;
		public static long intSessionID = 0;
		public static string strTempOption = string.Empty;
		public static string strCboManufacturer = string.Empty;
		public static string strSpecifyOtherManufacturer = string.Empty;
		public static decimal? decSMU = null;
		public static string strSMUOption = string.Empty;
		public static DateTime dtInspectionDate = DateTime.Now;
		public static DateTime dtInspectionTime = DateTime.Now;
	}
}
