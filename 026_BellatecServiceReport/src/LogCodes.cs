/*
 * Groups the numeric codes that the report sections pass to ExceptionWriter into small classes of
 * int or long constants, one class per naming scheme a caller uses. ConstHelper gives the
 * application data record names second names tied to the Constants namespace. Several classes
 * reuse one number under different names: 3001 appears as ErrorLevel.ERROR, MsgLevel.Error,
 * TraceId.TC_ERROR, ExceptionLogType.Error and ExceptionWriter.Severity.Error. A log entry
 * therefore carries only the number, not the name that produced it. The partial ExceptionWriter
 * part adds nested code classes and a long overload of WriteToDBLog.
 */
using Bellatec.ServiceReport.Constants;

namespace Bellatec.ServiceReport
{
	// Module and message codes the sections pass to ExceptionWriter. Each is an int constant set, as
	// the log writes the numbers; modules are 1000-4999, message types 3000-3099.

	internal class ExceptionCategories { public const int CONFIGURATION_EXE = 1002; public const int REPORT_UTILITY_EXE = 1003; }
	internal class ExceptionTypes { public const int RPT_CONFIG_RegHelper = 3010; }
	internal class ERR_CODES { public const int CANNOT_CREATE_FILE = 3012; public const int CANNOT_DELETE_FILE = 3013; public const int CANNOT_FIND_DATA = 3014; public const int CANNOT_LOAD_FILE = 3015; }
	internal class ErrorTypes { public const int ERR_DATAPROCESSING = 3016; public const int ERR_WINDOWSFORM = 3017; public const int ERR_XMLPROCESSING = 3018; }
	/// <summary>
	/// ApplicationID.Segment and MsgSource.Segment share 1014, so entries written under either name
	/// carry the same module code.
	/// </summary>
	internal class ApplicationID { public const int Segment = 1014; }
	/// <summary>
	/// ERROR is 3001, the same as LogLevel.ERROR, and SAVE_ERROR is 3002, the same number as
	/// LogLevel.GENERAL_ERROR, so in the log these names cannot be told apart from their twins.
	/// </summary>
	internal class ErrorLevel { public const int Critical = 3019; public const int DATA_ERROR = 3020; public const int ERROR = 3001; public const int READ_ERROR = 3009; public const int SAVE_ERROR = 3002; public const int Warning = 3021; public const int XML_ERROR = 3008; }
	internal class Modules { public const int BASE_CLASSES = 1004; public const int BUSINESS_LAYER = 1005; }
	internal class ModuleId { public const int WorkOrderBObj = 1006; public const int WorkOrderClosingBObj = 1008; }
	internal class ErrorCode { public const int ConstructorError = 3022; public const int DataGenError = 3023; public const int DataReadError = 3024; public const int SaveErrorToDB = 3025; }
	internal class SRApplicationModule { public const int PartCausingFailureManager = 2009; }
	internal class Errors { public const int ControlDataBindingError = 3026; public const int GeneralError = 3027; }
	internal class MsgSource { public const int Segment = 1014; public const int UI = 2001; public const int UserAction = 2002; }
	internal class MsgLevel { public const int Debug = 3028; public const int Error = 3001; public const int Warning = 3021; }
	internal class TraceId { public const int TC_ERROR = 3001; }
	internal class SpringAndChiveControlID { public const int SPRING_SEGMENTDELETE = 2003; public const int SPRING_SEGMENTMANAGER = 2004; }
	internal class ChiveControlID { public const int CC_USERCONTROL = 2005; }
	/// <summary>
	/// These two classes hold long constants; they reach the log through the long overload of
	/// WriteToDBLog below.
	/// </summary>
	internal class ServiceReportExceptionType { public const long DataLevelException = 1015; public const long EmailException = 1016; }
	internal class LogTypeConstants { public const long SERVICE_REPORT_DAL = 3029; }
	internal class ExceptionSeverityLevel { public const int SevNone = 3030; }
	internal class EventId { public const int NEWFORMSATLEASTONE_ITEM = 3031; public const int SENDTODBLOG_EVENT = 3032; }
	internal class ExceptionLogType { public const int CriticalError = 3019; public const int Error = 3001; public const int FatalError = 3033; }
	internal class ErrorType { public const int UICTRL = 2006; }
	internal class ErrorSubType { public const int ATTACH_UserCtrl = 3034; }
	/// <summary>
	/// The nested classes are reached as ErrorEvent.eObject and ErrorEvent.eMethod.
	/// </summary>
	internal class ErrorEvent
	{
		internal class eObject { public const int UI_SEGMENT_INFO = 2007; }
		internal class eMethod { public const int CHECK_SPELLING = 3035; public const int READ_INF_DB = 3036; public const int UPDATE_TABLE = 3037; }
	}
	internal class Module { public const int ReportHeader = 3038; public const int UserInterface = 2008; }
	internal class FUNCTION_CODE { public const int AD_ADD_FILE = 3039; public const int AD_DELETE = 3040; public const int AD_INIT_DATA_TABLE = 3041; }
	internal class MODULE_ID { public const int MODULE_REPORT_PREPARATION = 2010; }
	internal class ExceptionLog { public const int ServiceReportException = 3042; }

	/// <summary>
	/// Names of the application data (ET/TA/DT) records, joined to the constants of
	/// Constants/Constant.cs and Constants/Constants.cs.
	/// </summary>
	internal class ConstHelper
	{
		public const int INT_MIDDLE_TIER = 1017;
		/// <summary>
		/// Each string from here on is bound at compile time to a constant of the Constants
		/// namespace, which must itself stay const; changing a value there changes the matching
		/// value here too.
		/// </summary>
		public const string TABLE_APPLICATIONDATAOBJECTS = DBTABLES.T_APPLICATIONDATAOBJECTS;
		public const string COL_APPLICATIONDATA_APPLICATION = T_APPLICATIONDATA.TC_APPLICATION;
		public const string COL_APPLICATIONDATA_APPLICATIONID = T_APPLICATIONDATA.TC_APPID;
		public const string COL_APPLICATIONDATA_ATTACHMENTOID = T_APPLICATIONDATA.TC_ATTACHMENT_OID;
		public const string COL_APPLICATIONDATA_CREATETIME = T_APPLICATIONDATA.TC_CREATETIME;
		public const string COL_APPLICATIONDATA_REPORTNAME = T_APPLICATIONDATA.TC_REPORTNAME;
		public const string COL_APPLICATIONDATA_REPORTTYPE = T_APPLICATIONDATA.TC_TYPE;
		public const string SERVICETOOLINFO = XML_SECTIONS.XS_SERVICETOOLINFO;
		public const string INFOREC = XML_SECTIONS.XS_INFOREC;
		public const string APPID = XS_INFOREC.APPID;
		public const string TYPE = XS_INFOREC.TYPE;
		public const string DATA = XS_INFOREC.DATA;
		public const string APPNAME = XS_INFOREC.APPNAME;
		public const string REPORTNAME = XS_INFOREC.REPORTNAME;
		public const string CREATETIME = XS_INFOREC.CREATETIME;
		/// <summary>
		/// STR_ET, STR_TA and STR_DT name the three record kinds of the summary; only ET and DT get
		/// image format and image file names below.
		/// </summary>
		public const string STR_ET = XS_INFOREC.ET;
		public const string STR_TA = XS_INFOREC.TA;
		public const string STR_DT = XS_INFOREC.DT;
		public const string ET_IMAGEFORMAT = XS_INFOREC.XT_ET_IMAGE_FORMAT;
		public const string ET_IMAGEFILENAME = XS_INFOREC.XT_ET_IMAGE_FILE;
		public const string DT_IMAGEFORMAT = XS_INFOREC.XT_DT_IMAGE_FORMAT;
		public const string DT_IMAGEFILENAME = XS_INFOREC.XT_DT_IMAGE_FILE;
	}

	/// <summary>
	/// Codes nested in ExceptionWriter, passed by MiscCosts and Parts.
	/// </summary>
	public partial class ExceptionWriter
	{
		/// <summary>
		/// Nested in ExceptionWriter, Modules and ErrorCode hide the namespace-level classes of the
		/// same name. Code inside ExceptionWriter that writes Modules or ErrorCode gets these
		/// classes, not the ones holding BASE_CLASSES or ConstructorError.
		/// </summary>
		internal class Severity { public const int Error = 3001; }
		internal class ExceptionScope { public const int BusinessLogic = 3043; public const int DataAccess = 3044; public const int DataRetrieval = 3045; public const int Preferences = 3046; public const int XmlProcessing = 3008; }
		internal class ErrorCode { public const int InfoForUtil = 1018; }
		internal class ErrorPriority { public const int Level07 = 3047; public const int Level08 = 3048; }
		internal class Modules { public const int ServiceReport = 1000; }
		internal class ProductAreas { public const int Database = 3049; public const int Parts = 3050; }

		/// <summary>
		/// The same entry as the int form, for callers that pass their codes as long.
		/// </summary>
		public static bool WriteToDBLog(long ModuleID, long MessageType, string MethodName, string ErrorMessage)
		{
			// The casts keep the value only while it fits in an int; every long code in this file
			// does, for example 3029 and 1016.
			return WriteToDBLog((int)ModuleID, (int)MessageType, MethodName, ErrorMessage);
		}
	}
}

namespace Bellatec.ServiceReport.Constants
{
	/// <summary>
	/// Sits in the Constants namespace, so callers reach it through that namespace rather than
	/// beside the other code classes.
	/// </summary>
	internal class ERROR_CODES { public const int ERR_DATAGRIDVIEW = 3051; public const int ERR_DATAGRIDVIEW_EXCEPTION = 3052; }
}
