/*
 * Supplies the fixed strings the Service Report code matches against: XML element and attribute
 * names for report files and their sections, column names, preference and code-list file paths,
 * file extensions, formats, binding property names and version labels. Each internal class groups
 * the names that belong to one XML section or file, and several classes share their name with a
 * constant in XML_SECTIONS whose section they describe. Every member is a compile-time const, so
 * its value is copied into each place that uses it and no initialization order applies. XML names
 * compare case-sensitively, so the exact spelling and casing of each value, not the constant's
 * name, is what has to match.
 */
namespace Bellatec.ServiceReport.Constants
{
	/// <summary>
	/// Column names given as text, so a misspelt name is only noticed when the lookup runs, never
	/// when the code compiles.
	/// </summary>
	internal class T_RELATION
	{
		public const string TC_ID     = "ID";
		public const string TC_NAME = "Name";
		public const string TC_FILTER1 = "Filter1";
		public const string TC_FILTER2 = "Filter2";
	}

	/// <summary>
	/// Names of report sections and of the root and header attributes; sections such as SESSION,
	/// USER, PRODUCT and REPHEADER also have a same-named class below that holds their child tag
	/// names.
	/// </summary>
	internal class XML_SECTIONS
	{
		/// <summary>
		/// Defines the ID sections of the XML Sections
		/// </summary>
		public const string XS_STWSERVICEREPORT = "STWSERVICEREPORT";
		public const string XS_REPHEADER        = "REPHEADER";
		/// <summary>
		/// Two entries for one word in different case; because XML matching is case-sensitive,
		/// "version" and "VERSION" are distinct names and each has to stay exactly as written.
		/// </summary>
		public const string XA_VERSION          = "version";
		public const string XA_CAPS_VERSION     = "VERSION";
		/// <summary>
		/// The visibility attributes are lowercase, unlike the uppercase section names, and that
		/// casing is part of each name.
		/// </summary>
		public const string XA_VISIBLE          = "visible";
		public const string XA_ADOP_VISIBLE		= "adopvisible";
		public const string XA_WOCL_VISIBLE		= "woclvisible";
		public const string XA_INOUT_VISIBLE	= "inoutvisible";
		public const string XA_TRUCK_VISIBLE	= "truckvisible";
		public const string XA_REPORT_TITLE		= "reporttitle"; 
		public const string XA_DEALER			= "dealer";
		public const string XA_DEALERLOGO		= "dealerlogo";
		public const string XA_COMPANYLOGO		= "companylogo";
		public const string XA_LANGFILEPATH		= "langfilepath";
		public const string XS_SEGMENTS			= "SEGMENTS";
		public const string XS_SEGMENT			= "SEGMENT";

		// constants defined for Part Failed Block
		public const string XS_PARTFAILED		= "PARTFAILED";
		public const string XS_PARTFAILEDREC	= "PARTFAILEDREC";
	
		// constants defined for Labor Details Block
		public const string XS_LABORDETAILS		= "LABORDETAILS";
		public const string XS_LABORDETAILSREC	= "LABORDETAILSREC";

		// constants defined for MISC Cost Block
		public const string XS_MISCCOST			= "MISCCOST";
		/// <summary>
		/// The value reads MISCCOSTSREC, with an S before REC that the constant name lacks; it is
		/// this string, not the constant name, that appears in the XML.
		/// </summary>
		public const string XS_MISCCOSTREC		= "MISCCOSTSREC";

		// constants definitions for Milege Block
		public const string XS_MILEAGE          = "MILEAGE";
		public const string XS_MILEAGEREC		= "MILEAGEREC";

		// constants definition for Repair Background
		public const string XS_REPAIRBKG		= "REPAIRBKG";
		
		// constants defs for Segment Info
		public const string XS_SEGMENTINFO		= "SEGMENTINFO";
		public const string XS_OPERATIONINFO	= "OPERATIONINFO";

		// constants defs for Parts Order 
		public const string XS_PARTORDERRECS	= "PARTORDERRECS";
		public const string XS_PARTORDERREC		= "PARTORDERREC";
		public const string XS_PART				= "PART";

		// constants defs for Attachment
		public const string XS_PARTINFO			= "PARTINFO";
		public const string XS_PARTINFOREC		= "PARTINFOREC";	

		// constants defs for WorkOrderClosing
		public const string XS_WORKORDERCLOSING = "WORKORDERCLOSING";
		public const string XS_SERVICETOOLINFO  = "SERVICETOOLINFO";
        public const string XS_INFOREC          = "INFOREC";

		// constants def for  digital images
		public const string XS_DIGITALIMAGES	= "DIGITALIMAGES";
		public const string XS_DIGITALIMAGESREC	= "DIGITALIMAGESREC";

		// constants defs for Attachments 
		public const string XS_ATTACHMENTS		= "ATTACHMENTS";
		public const string XS_ATTACHMENT		= "ATTACHMENT";

		// contants for the Apps
		public const string XS_STW_SERVICEREPORTINFORMATION ="SERVICEREPORTINFORMATION";
		public const string XS_STW_SESSION		="SESSION";
		public const string XS_STW_USER			="USER";
		public const string XS_STW_PRODUCT		="PRODUCT";

		// Repair Background Repeat Rec
		public const string XS_REPAIRBKGREC		= "REPAIRBKGREC";
		public const string XS_HEADE= "HEADER";
	}

	/// <summary>
	/// Constants defs for XS_STW_SESSION
	/// </summary>
	internal class XS_STW_SESSION
	{
		/// <summary>
		/// Several of these tags, such as WORKORDER, SMU and SMUUNIT, have the same text as entries
		/// in XS_REPHEADER, so identical tag text appears under both sections.
		/// </summary>
		public const string XT_STW_SESSIONID		= "SESSIONID";
		public const string XT_STW_WORKORDER		= "WORKORDER";
		public const string XT_STW_SMU				= "SMU";
		public const string XT_STW_SMUUNIT			= "SMUUNIT";
		public const string XT_STW_SERVICEDATETIME	= "SERVICEDATETIME";
		public const string XT_STW_PROBLEMNO		= "PROBLEMNO";
		public const string XT_STW_PROBLEMDESC		= "PROBLEMDESC";
	}

	/// <summary>
	/// Constants defs for XS_STW_USER
	/// </summary>
	internal class XS_STW_USER
	{
		public const string XT_STW_EMPLOYEEID	= "EMPLOYEEID";
		/// <summary>
		/// This constant holds "DEALERCODE", the same text as XS_REPHEADER.XT_DEALERCODE; the
		/// value, not the spelling of the constant name, is what matches the tag.
		/// </summary>
		public const string XT_STW_DELEARCODE	= "DEALERCODE";
		public const string XT_STW_DEALERNAME	= "DEALERNAME";
		public const string XT_STW_USERID		= "USERID";
		public const string XT_STW_USERNAME		= "USERNAME";
		public const string XT_STW_LANGUAGEID	="LANGUAGEID";

	}

	/// <summary>
	/// Constants defs for XS_STW_PRODUCT
	/// </summary>
	internal class XS_STW_PRODUCT
	{
		public const string XT_STW_MODEL			= "MODEL";
		public const string XT_STW_SERIALNO			= "SERIALNO";
		public const string XT_STW_CUSTOMERNAME		= "CUSTOMERNAME";
	}

	/// <summary>
	/// Constants defs for XS_REPHeader
	/// </summary>
	internal class XS_REPHEADER
	{
		public const string XT_DEALERCODE		= "DEALERCODE";
		public const string XT_WORKORDER		= "WORKORDER";
		public const string XT_SERVICEDATE		= "SERVICEDATE";
		public const string XT_EMPLOYEEID		= "EMPLOYEEID";
		/// <summary>
		/// CUSTOMER here differs from CUSTOMERNAME in XS_STW_PRODUCT, so the two sections name the
		/// customer field differently and cannot share one constant.
		/// </summary>
		public const string XT_CUSTOMER			= "CUSTOMER";
		public const string XT_CUSTEQUIPNUM		= "CUSTEQUIPNUM";
		public const string XT_MANUFACTURER		= "MANUFACTURER";
		public const string XT_MODEL			= "MODEL";
		public const string XT_SERIALNUMBER		= "SERIALNUMBER";
		public const string XT_SMU				= "SMU";
		public const string XT_SMUUNIT			= "SMUUNIT";
		public const string XT_EQUIPMENTLOCATION= "EQUIPMENTLOCATION";
		public const string XT_INSTRUCTIONS		= "INSTRUCTIONS";
		public const string XT_INDATE			= "INDATE";
		public const string XT_OUTDATE			= "OUTDATE";
		public const string XT_PROMISEDATE		= "PROMISEDATE";
		public const string XT_VIN				= "VIN";
		public const string XT_CABTYPE			= "CABTYPE";
		public const string XT_VEHICLECONFIG	= "VEHICLECONFIG";
		public const string XT_DELIVERYDATE		= "DELIVERYDATE";
		public const string XT_TRUCKMAKE		= "TRUCKMAKE";
		public const string XT_TRUCKMODEL		= "TRUCKMODEL";
	}

	/// <summary>
	/// Constants defs for XS_Segment
	/// </summary>
	/// 
	internal class XS_SEGMENT
	{
		public const string XT_SEGMENT			= "SEGMENT";
		/// <summary>
		/// Unlike the lowercase XA_ values in XML_SECTIONS, the XA_ values here are uppercase, and
		/// the casing has to be matched exactly.
		/// </summary>
		public const string XA_SEGMENTNO		= "SEGMENTNO";
		public const string XA_SEGMENTDESC		= "SEGMENTDESC";
		public const string XT_OPERATION		= "OPERATION";
		public const string XA_OPERATIONNO		= "OPERATIONNO";
		public const string XA_OPERATIONDESC	= "OPERATIONDESC";
	
	}

	/// <summary>
	/// Constants defs for XS_PartFailedRec
	/// </summary>
	internal class XS_PARTFAILEDREC
	{
		public const string XT_PARTNUMBER			= "PARTNUMBER";
		public const string XT_PARTNAME				= "PARTNAME";
		/// <summary>
		/// Failed-part records use QTY for their count, while XS_PART and XS_SIS use QUANTITY, so
		/// tag names from one record type do not carry over to the other.
		/// </summary>
		public const string XT_QTY					= "QTY";
		public const string XT_PRIMARY				= "PRIMARY";
		public const string XT_SECONDARY			= "SECONDARY";
		public const string XT_GROUPNUMBER			= "GROUPNUMBER";
		public const string XT_GROUPNAME			= "GROUPNAME";
		public const string XT_PCFSMCS				= "PCFSMCS";
		public const string XT_PRODUCTINOPERABLE	= "PRODUCTINOPERABLE";
		public const string XT_CAT					= "CAT";
		public const string XT_PARTFAILURECOMMENTS	= "PARTFAILURECOMMENTS";
	}

	/// <summary>
	/// COnstants defs for XS_LaborDetailsRec
	/// </summary>
	internal class XS_LABORDETAILSREC
	{
		public const string XT_EMPLOYEEID			= "EMPLOYEEID";
		public const string XT_DATE					= "DATE";
		/// <summary>
		/// OVERTIMEINDICATOR is its own tag, separate from SHIFT; CONST_STR holds the string codes
		/// OTI_REGULAR, OTI_OVERTIME and OTI_PREMIUM, whose names match this tag.
		/// </summary>
		public const string XT_OVERTIMEINDICATOR	= "OVERTIMEINDICATOR";
		public const string XT_LABORCODE			= "LABORCODE";
		public const string XT_STARTTIME			= "STARTTIME";
		public const string XT_ENDTIME				= "ENDTIME";
		public const string XT_SHIFT				= "SHIFT";
		public const string XT_MANHOURS				= "MANHOURS";
	}

	/// <summary>
	/// Constants defs for XS_MiscCostRec
	/// </summary>
	internal class XS_MISCCOSTREC
	{
		/// <summary>
		/// Misc-cost and mileage records share EMPLOYEEID, DATE, CHARGECODE and QTY with identical
		/// text, yet each class keeps its own copy, so editing one does not change the other.
		/// </summary>
		public const string XT_EMPLOYEEID	= "EMPLOYEEID";
		public const string XT_DATE			= "DATE";
		public const string XT_CHARGECODE	= "CHARGECODE";
		public const string XT_QTY			= "QTY";
		public const string XT_COST			= "COST";
		public const string XT_DESCRIPTION	= "DESCRIPTION";
		public const string XT_COMMENTS		= "COMMENTS";

	}

	/// <summary>
	/// Constants defs for XS_MileageRec
	/// </summary>
	internal class XS_MILEAGEREC
	{
		public const string XT_EMPLOYEEID	= "EMPLOYEEID";
		public const string XT_VEHICLE		= "VEHICLE";
		public const string XT_DATE			= "DATE";
		public const string XT_CHARGECODE	= "CHARGECODE";
		public const string XT_QTY			= "QTY";
	}

	/// <summary>
	/// Constants defs for XS_SegmentInfo
	/// </summary>
	internal class XS_SEGMENTINFO
	{
		public const string XT_JOBCODE			= "JOBCODE";
		public const string XT_JOBDESC			= "JOBDESC";
		public const string XT_COMPONENTCODE	= "COMPONENTCODE";
		public const string XT_COMPONENTDESC	= "COMPONENTDESC";
		/// <summary>
		/// WOSTARTDATE and WOENDDATE are separate names from INDATE and OUTDATE in XS_REPHEADER;
		/// each section has its own pair of date tags.
		/// </summary>
		public const string XT_WOSTARTDATE		= "WOSTARTDATE";
		public const string XT_WOENDDATE		= "WOENDDATE";
		public const string XT_INSTRUCTION		= "INSTRUCTION";
	}

	/// <summary>
	/// Constants defs for XS_RepairBkg
	/// </summary>
	internal class XS_REPAIRBKG
	{
		public const string XT_CUSTOMERCOMPLAINT	= "CUSTOMERCOMPLAINT";
		public const string XT_FAILURECAUSE			= "FAILURECAUSE";
		public const string XT_DAMAGE				= "DAMAGE";
		/// <summary>
		/// COMMENTS has the same text here as in XS_MISCCOSTREC, XS_WORKORDERCLOSING and
		/// XS_DIGITALIMAGESREC, so the tag alone does not show which record it belongs to.
		/// </summary>
		public const string XT_COMMENTS				= "COMMENTS";
	}
	
	/// <summary>
	/// Constants defs for XS_PartOrderRec
	/// </summary>
	internal class XS_PARTORDERREC
	{
		public const string XT_ORDERID= "ORDERID";
		/// <summary>
		/// WORKORDER and OPERATION repeat text also used in XS_REPHEADER and XS_SEGMENT; here they
		/// name child tags of a part order record.
		/// </summary>
		public const string XT_WORKORDER="WORKORDER";
		public const string XT_OPERATION="OPERATION";
		public const string XT_ADDNOTES="ADDNOTES";
	}

	/// <summary>
	/// Constants defs for XS_Part
	/// </summary>
	internal class XS_PART
	{
		public const string XT_PARTNUMBER= "PARTNUMBER";
		public const string XT_QUANTITY	= "QUANTITY";
		public const string XT_SMCS		= "SMCS";
		public const string XT_NOTE		= "NOTE";
		public const string XT_NAME		= "NAME";
		public const string XT_GROUPID	="GROUPID";
		public const string XT_GROUPNAME	= "GROUPNAME";

	}

	/// <summary>
	/// Constants defs for XS_WorkOrderClosing
	/// </summary>
	internal class XS_WORKORDERCLOSING
	{
		public const string XT_JOBCOMPLETED				= "JOBCOMPLETED";
		public const string XT_PARTS					= "PARTS";
		public const string XT_REMAN					= "REMAN";
		public const string XT_WARRANTY					= "WARRANTY";
		public const string XT_TOOLS					= "TOOLS";
		public const string XT_SIMS						= "SIMS";
		public const string XT_ADDITIONALSERVICE		= "ADDITIONALSERVICE";
		public const string XT_QUOTEAS					= "QUOTEAS";
		public const string XT_PSSR						= "PSSR";
		public const string XT_COMMENTS					= "COMMENTS";
	}

	/// <summary>
	/// Constants defs for XS_DigitalImagesRec
	/// </summary>
	internal class XS_DIGITALIMAGESREC
	{
		/// <summary>
		/// Image and attachment records share TITLE, TIMESTAMP and IMGFILE, but images hold their
		/// content under IMGDATA and attachments under FILEDATA, so the content tag is what tells
		/// the two apart.
		/// </summary>
		public const string XT_TITLE					= "TITLE";
		public const string XT_COMMENTS					= "COMMENTS";
		public const string XT_TIMESTAMP				= "TIMESTAMP";
		public const string XT_IMGFILE					= "IMGFILE";
		public const string XT_IMGDATA					= "IMGDATA";
	}

	/// <summary>
	/// Constants defs for XS_Attachment
	/// </summary>
	internal class XS_ATTACHMENT
	{
		public const string XT_FILENAME					= "FILENAME";
		public const string XT_EXTENSION				= "EXTENSION";
		public const string XT_SIZE						= "SIZE";
		public const string XT_TIMESTAMP				= "TIMESTAMP";
		public const string XT_DESCRIPTION				= "DESCRIPTION";
		public const string XT_FILEDATA					= "FILEDATA";
		public const string XT_TITLE						= "TITLE";
		public const string XT_IMGFILE					= "IMGFILE";
	}


	/// <summary>
	/// Constants defs for XS_Inforec
	/// </summary>
	internal class XS_INFOREC
	{
		public const string APPID="APPID";
		public const string TYPE="TYPE";
		public const string DATA="DATA";
		public const string XMLDATA="XMLData";
		/// <summary>
		/// SESSIONID holds "SessionID" and SESSION holds "sessionID"; they differ only in the case
		/// of the first letter, which makes them separate names under case-sensitive matching.
		/// </summary>
		public const string SESSIONID="SessionID";
		public const string SESSION	="sessionID";
		public const string ET				= "ET";
		public const string TA				= "TA";
		public const string DT				= "DT";
        // For Analysis Reports
        public const string ANALYSIS ="analysis";
        // For updation of the images in ET file
        public const string XT_ET_IMAGE      = "Image"; 
		public const string XT_ET_IMAGE_FILE = "ImageFileName";
		/// <summary>
		/// DTDATA has the same value as XMLDATA, and XT_DT_IMAGE_FILE has the same value as
		/// XT_ET_IMAGE_FILE, so each pair compares equal even though the pairs are declared for
		/// different file kinds.
		/// </summary>
		public const string DTDATA = "XMLData";
		// For updation of the images in DT file
		public const string XT_DT_IMAGE      = "DTImage";
		public const string XT_DT_IMAGE_FILE = "ImageFileName";
		/// <summary>
		/// XT_DT_RECORD and DT_REPORT are both "DT_Record", and both image-format constants are
		/// "ImageFormat", so code using either member of a pair addresses the same element.
		/// </summary>
		public const string XT_DT_RECORD	 = "DT_Record";
		public const string XT_ET_IMAGE_FORMAT		= "ImageFormat";
		public const string XT_DT_IMAGE_FORMAT		= "ImageFormat";
		// For ET,DT,TA files
		public const string ETTYPE="STANDARD";
		public const string TATYPE="STANDARD";
		public const string DTTYPE="STANDARD";
		public const string APPNAME="APPNAME";
		public const string REPORTNAME="REPORTNAME";
		public const string CREATETIME="CREATETIME";
		/// <summary>
		/// ET_REPORT and ET_REPORTS differ only by the trailing s, and TA_REPORT is "TAReport"
		/// rather than "Report", so each file kind has its own report element name.
		/// </summary>
		public const string ET_REPORT = "Report";
		public const string ET_REPORTS = "Reports";
        public const string TA_REPORT = "TAReport";
        public const string DT_REPORT = "DT_Record";
        public const string ET_REPORT_SERVICETOOL = "ServiceTool";
		public const string ET_REPORT_FEATURE = "Feature";
		public const string ET_REPORT_DATEANDTIME = "DateAndTime";


		// TA and DT Fields
		public const string TA_REPORT_HEADER="header";            
		public const string TA_REPORT_HEADER_DATE="date";            
		public const string TA_REPORT_HEADER_TIME="time";
		// DT fields
		public const string DT_REPORT_HEADER = "header_info";        
		public const string DT_REPORT_HEADER_REPORTTYPE="ReportType";            
		public const string DT_REPORT_HEADER_DATE="Date";            
		public const string DT_REPORT_HEADER_TIME="Time";

	}

	/// <summary>
	/// Constants defs for Service Information System
	/// </summary>
	internal class XS_SIS
	{
		public const string XT_SEGMENT			= "SEGMENT";
		/// <summary>
		/// Unlike every other tag in this class, this one is mixed case, "PartNumber", so it does
		/// not match XS_PART.XT_PARTNUMBER, which is "PARTNUMBER"; NAME, QUANTITY, GROUPID, SMCS
		/// and GROUPNAME do match their XS_PART counterparts letter for letter.
		/// </summary>
		public const string XT_PART_NUMBER		= "PartNumber";
		public const string XT_NAME				= "NAME";
		public const string XT_QUANTITY			= "QUANTITY";
		public const string XT_GROUPID			= "GROUPID";
		public const string XT_SMCS				= "SMCS";
		public const string XT_GROUP_NAME		= "GROUPNAME";
	}

	internal class LABELXML
	{
		/// <summary>
		/// Lowercase attribute names, matched exactly as written.
		/// </summary>
		public const string XA_LANGUAGE = "language";
		public const string XA_CODE     = "code";
	}

	/// <summary>
	/// Constant class for single value return strings
	/// </summary>
	internal class CONST_STR
	{
		/// <summary>
		/// The string ends with "Data Source=" and no value, so a database file path has to be
		/// appended before it is a complete OLE DB connection string; Share Deny None asks that
		/// other connections are not locked out of the file.
		/// </summary>
		public const string CONNECTION_STR = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=";
		public const string NO_ANSWER = "No Answer";
		public const string YES = "Yes";
		public const string NO	= "No";
		/// <summary>
		/// The overtime codes are strings, not numbers, so they compare by string equality;
		/// OTI_REGULAR holds the same "0" as ZERO.
		/// </summary>
		public const string OTI_REGULAR="0";
		public const string OTI_OVERTIME="1";
		public const string OTI_PREMIUM="2";

		public const string ZERO = "0";
		public const string ERROR_MSG_SEPARATOR = " | ";

		/// <summary>
		/// Each extension includes the leading dot, the same form Path.GetExtension returns; a file
		/// named "a.PNG" yields ".PNG", which equals FILE_EXTN_PNG only under a case-insensitive
		/// comparison.
		/// </summary>
		public const string FILE_EXTN_XML = ".xml";
		public const string FILE_EXTN_PDF = ".pdf";
		public const string FILE_EXTN_BMP = ".bmp";
		public const string FILE_EXTN_GIF = ".gif";
		public const string FILE_EXTN_JPG = ".jpg";
		public const string FILE_EXTN_JPEG = ".jpeg";
		public const string FILE_EXTN_PNG = ".png";
		public const string FILE_EXTN_STW = ".stw";
		public const string FILE_EXTN_SIS_TO_SR = ".sis-to-servicereport";
		public const string FILE_EXTN_TA_TO_SR = ".ta-to-servicereport";
		public const string FILE_EXTN_ET_TO_SR = ".et-to-servicereport";
		public const string FILE_EXTN_DT_TO_SR = ".dt-to-servicereport";

		public const string SMUUNIT_KILOMETER = "Kilometers";
		public const string SMUUNIT_MILES = "Miles";
		public const string SMUUNIT_HOURS = "Hours";

		/// <summary>
		/// Property names given as text, so a renamed property is not caught by the compiler and
		/// only fails when the name is looked up.
		/// </summary>
		public const string NAME_VALUE_DISPLAYMEMBER = "Name";
		public const string NAME_VALUE_VALUEMEMBER = "Value";
		/// <summary>
		/// The same digits padded to four and to two characters, so a comparison has to use the
		/// width that matches the value being tested: "09" never equals "0009".
		/// </summary>
		public const string LANGUAGE_ID_ENG_04 = "0009";
		public const string LANGUAGE_ID_ENG_02 = "09";
		public const string LANGUAGE_ENGLISH = "English";

		/// <summary>
		/// DEFAULT_DEFAULT_SEGMENT_NUMBER and DEFAULT_OPERATION_VAL_01 both hold "01", two digits
		/// with a leading zero, so neither equals "1" as text.
		/// </summary>
		public const string DEFAULT_DEFAULT_SEGMENT_NUMBER = "01";
		public const string DEFAULT_DEFAULT_SEGMENT_NAME = "";
		public const string DEFAULT_OPERATION_VAL_01 = "01";
		/// <summary>
		/// FILTER_SEGMENT_01, then a segment number, then FILTER_SEGMENT_02 form a filter
		/// expression; for segment "01" it reads SegmentNo = '01', where the quotes make the number
		/// a text literal.
		/// </summary>
		public const string FILTER_SEGMENT_01 = "SegmentNo = '";
		public const string FILTER_SEGMENT_02 = "'";
		public const string DATASET_PARTS = "Parts";
		public const string BELLATEC_INC = "Bellatec Inc.";

		/// <summary>
		/// CURRENT_FILE_VERSION has the same value as VERSION_2008A. The plain labels are four
		/// digits and a letter, so their ordinal string order runs by year and then A before B;
		/// 2004B_PILOT sorts directly after 2004B because it shares that prefix and is longer.
		/// </summary>
		public const string CURRENT_FILE_VERSION = "2008A";
		public const string VERSION_2009A = "2009A";
		public const string VERSION_2008B = "2008B";
		public const string VERSION_2008A = "2008A";
		public const string VERSION_2007B = "2007B";
		public const string VERSION_2007A = "2007A";
		public const string VERSION_2006B = "2006B";
		public const string VERSION_2006A = "2006A";
		public const string VERSION_2005B = "2005B";
		public const string VERSION_2005A = "2005A";
		public const string DUMMYVERSION = "";
		public const string VERSION_2004BP = "2004B_PILOT";
		public const string VERSION_2004B = "2004B";  
		public const string VERSION_2004A = "2004A";
		public const string VERSION_2003B = "2003B";
		public const string VERSION_2003A = "2003A";
		public const string VERSION_2002B = "2002B";

		public const string SERVICE_REPORT = "Service Report";
		public const string CUSTOMER_REPORT = "Customer Report";
		/// <summary>
		/// MM is the month and mm the minutes, and HH is the 24-hour clock; DATE_FORMAT_MMDDYY
		/// writes month, day and a two-digit year, and TIME_FORMAT_HHMM writes 2:05 PM as "14:05".
		/// </summary>
		public const string DATE_FORMAT_MMDDYY = "MM-dd-yy";
		public const string DATE_TIME_FORMAT = "yyyy-MM-dd HH:mm:ss";
		public const string DATE_FORMAT_YYYYMMDD = "yyyy-MM-dd";
		public const string TIME_FORMAT_HHMM = "HH:mm";

		public const string SERVICEREPORT = "ServiceReport";
		public const string CUSTOMERREPORT = "CustomerReport";
		public const string REPORTTITLE = "ReportTitle";
		public const string LANGUAGE = "Language";
		public const string BASELANGUAGE = "BaseLanguage";
		public const string PRINTLANGUAGE = "PrintLanguage";
		public const string TITLENAME = "TitleName";
		/// <summary>
		/// The slash-separated values are paths made of two PREFERENCE_XML element names;
		/// DEFAULTSEGNO is DEFAULTSEGMENT, "/", SEGMENTNUMBER, so renaming an element there also
		/// means editing the matching path here.
		/// </summary>
		public const string DEFAULTSEGNO = "DefaultSegment/SegmentNumber";
		public const string DEFAULTSEGNAME = "DefaultSegment/SegmentName";
		public const string USEDEFAULTSAVELOCATION = "DefaultSaveLoc/UseDefaultSaveLoc";
		public const string DEFAULTSAVELOCATION = "DefaultSaveLoc/DefaultSavePath";
		public const string USEDEFAULTEXPORTLOCATION = "DefaultSaveLoc/UseDefaultExportLoc";
		public const string DEFAULTEXPORTLOCATION = "DefaultSaveLoc/DefaultExportPath";
		public const string DEFAULTEMPLOYEEID = "UserInfo/EmployeeID";
		public const string DEFAULTDEALERCODE = "UserInfo/DealerCode";
		public const string IMPORTSISHEADER = "HeaderInfo/ImportSIS";
		/// <summary>
		/// These values match PREFERENCE_XML.ADDITIONALOPPORTUNITIES and
		/// WORKORDERCLOSINGREQUIREMENTS letter for letter, and that spelling has to be kept for
		/// both to refer to the same element.
		/// </summary>
		public const string ADDITIONAL_OPPURTUNITIES = "AdditionalOpportunites";
		public const string APPLICATION_DATA = "ApplicationData";
		public const string DIGITAL_IMAGES = "DigitalImages";
		public const string LABOR = "Labor";
		public const string LABOR_IO_TIME = "LaborInOutTime";
		public const string MISC_COSTS = "MiscCosts";
		public const string MILEAGE = "Mileage";
		public const string PARTS = "Parts";
		public const string PART_CAUSING_FAILURE = "PartCausingFailure";
		public const string REPAIR_BKG = "RepairBackground";
		public const string SEGMENT_INFO = "SegmentInfo";
		public const string REPORT_HEADER = "ReportHeader";
		public const string TRUCK = "Truck";
		public const string WO_CLOSING_REQ = "WorkOrderClosingRequirments";
		public const string ATTACHMENTS = "Attachments";

		/// <summary>
		/// Control property names given as text; because they are looked up by name, a misspelling
		/// shows up only at run time.
		/// </summary>
		public const string DATA_BINDING_TEXT = "Text";
		public const string DATA_BINDING_SELECTED_VALUE = "SelectedValue";
		public const string DATA_BINDING_CHECKED = "Checked";
		public const string DATA_BINDING_VALUE = "Value";
		
		public const string HYPHEN = "-";
		public const string OPERATION_INDENT = "    ";


		public const string CABTYPE_SC = "SC";
		public const string CABTYPE_MC = "MC";
		public const string CABTYPE_BU = "BU";
		public const string CABTYPE_CO = "CO";
		public const string CABTYPE_SP = "SP";
		public const string CABTYPE_CV = "CV";
		public const string CABTYPE_MH = "MH";
		public const string CABTYPE_RV = "RV";

		// For ET,TA and DT
		public const string APPNAME_TA = "Technical Analysis";	
		public const string REPORTNAME_TA = "Detailed Inspection Report";	
		public const string APPNAME_DT = "DataTechnician";	
	}

	/// <summary>
	/// Constants defs for the Preference file PrefServiceReport.xml
	/// </summary>
	internal class PREFERENCE_XML
	{
		/// <summary>
		/// ROOT and the names below make up the element layout of the preference file; the slash
		/// paths in CONST_STR, such as "UserInfo/EmployeeID", join two of these names, here
		/// USERINFO and EMPLOYEEID.
		/// </summary>
		public const string ROOT= "STWPreference";

		public const string SERVICEREPORT = "ServiceReport";
		public const string REPORTHEADER = "ReportHeader";
		public const string CUSTOMERREPORT = "CustomerReport";
		public const string TRUCK = "Truck";
		public const string SEGMENTINFO = "SegmentInfo";
		public const string PARTCAUSINGFAILURE = "PartCausingFailure";
		public const string LABOR = "Labor";
		public const string LABORINOUTTIME = "LaborInOutTime";
		public const string MISCCOSTS = "MiscCosts";
		public const string MILEAGE = "Mileage";
		public const string REPAIRBACKGROUND = "RepairBackground";
		public const string WORKORDERCLOSINGREQUIREMENTS = "WorkOrderClosingRequirments";
		public const string ADDITIONALOPPORTUNITIES = "AdditionalOpportunites";
		public const string PARTS = "Parts";
		public const string APPLICATIONDATA = "ApplicationData";
		public const string ATTACHMENTS = "Attachments";
		
		public const string REPORTTITLE = "ReportTitle";
		public const string TITLENAME = "TitleName";
		public const string LANGUAGE = "Language";
		public const string BASELANGUAGE = "BaseLanguage";
		public const string PRINTLANGUAGE = "PrintLanguage";

		public const string DEFAULTSAVELOC = "DefaultSaveLoc";
		public const string USEDEFAULTSAVELOC = "UseDefaultSaveLoc";
		public const string DEFAULTSAVEPATH = "DefaultSavePath";
		/// <summary>
		/// The value is "UseDefaultExportLoc", the same text as in the
		/// CONST_STR.USEDEFAULTEXPORTLOCATION path, whatever the spelling of this constant's name.
		/// </summary>
		public const string USERDEFAULTEXPORTLOC = "UseDefaultExportLoc";
		public const string DEFAULTEXPORTPATH = "DefaultExportPath";

		public const string DEFAULTSEGMENT = "DefaultSegment";
		public const string SEGMENTNUMBER = "SegmentNumber";
		public const string SEGMENTNAME = "SegmentName";

		public const string USERINFO = "UserInfo";
		public const string EMPLOYEEID = "EmployeeID";
		public const string DEALERCODE = "DealerCode";

		public const string HEADERINFO = "HeaderInfo";
		public const string IMPORTSIS = "ImportSIS";
	}

	/// <summary>
	/// Constants defs for the magnetdata xml file ChargeCodes.xml
	/// </summary>
	internal class CHARGE_CODES_XML
	{
		/// <summary>
		/// All four code-list classes use the root STWServiceReport, so the kind of a code-list
		/// file shows in its child elements, not its root; XML_SECTIONS.XS_STWSERVICEREPORT is the
		/// all-uppercase form and therefore a different name.
		/// </summary>
		public const string ROOT= "STWServiceReport";
		public const string CHARGE_CODES = "ChargeCodes";
		public const string CHARGE_CODE = "ChargeCode";
	}

	/// <summary>
	/// Constants defs for the component codes xml file
	/// </summary>
	internal class COMPONENT_CODES_XML
	{
		public const string ROOT= "STWServiceReport";
		public const string COMPONENT = "Component";
		public const string COMPONENT_CODE = "ComponentCode";
		public const string COMPONENT_DESC = "ComponentDesc";
	}

	/// <summary>
	/// Constants defs for the job codes xml file
	/// </summary>
	internal class JOB_CODES_XML
	{
		public const string ROOT= "STWServiceReport";
		public const string JOB = "Job";
		public const string JOB_CODE = "JobCode";
		public const string JOB_DESC = "JobDesc";
	}

	/// <summary>
	/// Constants defs for the magnetdata xml file LaborCodes.xml
	/// </summary>
	internal class LABOR_CODES_XML
	{
		public const string ROOT= "STWServiceReport";
		/// <summary>
		/// LaborCodes and LaborCode follow the same plural and singular naming as ChargeCodes and
		/// ChargeCode in CHARGE_CODES_XML.
		/// </summary>
		public const string LABOR_CODES = "LaborCodes";
		public const string LABOR_CODE = "LaborCode";
	}
}
