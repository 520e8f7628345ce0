namespace TechnicalAnalysis
{
	/// <summary>
	/// Element and attribute names of the .ta/.tat files, the service report file and the report
	/// data set, and the DataTable filters built on them.
	/// </summary>
	public class TACommonXMLString
	{
		// Root of an inspection file: start tag + session id (+ template attribute) + end tag.
		public static string strXMLRoot = "<?xml version=\"1.0\" encoding=\"utf-8\"?>";
		public static string strXMLStartAlyTag = "<analysis sessionID = '";
		public static string strXMLTemplateAtt = "' template = 'true";
		public static string strXMLEndAlyTag = "' > </analysis>";
		public static string strDIXMLHdr = "<analysis></analysis>";
		public static string strEleReport = "TAReport";

		// Header elements.
		public static string strEleHeader = "header";
		public static string strEleSN = "serialnumber";
		public static string strEleHeaderSN = "serialnumber";
		public static string strEleModel = "model";
		public static string strEleDlrCode = "dealercode";
		public static string strEleInspector = "inspector";
		public static string strEleWO = "workorder";
		public static string strEleCust = "customer";
		public static string strEleCustName = "customername";
		public static string strEleTemp = "temperature";
		public static string strEleTempUnit = "tempunit";
		public static string strEleTU = "tempunit";
		public static string strEleTime = "time";
		public static string strEleDate = "date";
		public static string strAttrFormat = "format";
		public static string strEleManufacturer = "manufacturer";
		public static string strEleSpecifyOther = "specify";
		public static string strEleSMU = "smu";
		public static string strEleSMUOptions = "smuoption";
		public static string strEleNoRecordsFound = "norecordsfound";

		// Checklist elements.
		public static string strAttType = "type";
		public static string strEleCol = "column";
		public static string strEleSystem = "system";
		public static string strEleTest = "test";
		public static string strXMLParaTag = "para";
		public static string strXMLSISSCTag = "sissearchcriteria";
		public static string strXMLSISSMTag = "sissearchmanual";
		public static string strInspSelect = "inspections[@type='";

		// Columns of the database segment and category rows.
		public static string strDISegmentName = "SEGMENT_NAME";
		public static string strDICategoryName = "CATEGORY_NAME";

		// Filters on the system table: the inspection type of the parent row, with or without the
		// Overall System Status system.
		public static string strInspIDTA1 = "Parent(inspections_system).type = 'TA1'";
		public static string strInspIDTA2 = "Parent(inspections_system).type = 'TA2'";
		public static string strInspIDDI = "Parent(inspections_system).type = 'Daily'";
		public static string strInspIDPM = "Parent(inspections_system).type = 'PM'";
		public static string strSystemNotOSS = "name <> 'Overall System Status'";
		public static string strOSSInspIDTA1 = strInspIDTA1 + " And name = 'Overall System Status'";
		public static string strOSSInspIDTA2 = strInspIDTA2 + " And name = 'Overall System Status'";
		public static string strOSSInspIDDI = strInspIDDI + " And name = 'Overall System Status'";
	}
}
