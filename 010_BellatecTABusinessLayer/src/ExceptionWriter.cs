namespace Bellatec.TA.BusinessLayer
{
	/// <summary>
	/// Logging entry point of the TA program (031): writes through the exception management
	/// module (012) into the TALOG_*.log files of the TA log folder.
	/// </summary>
	public class ExceptionWriter
	{
		public static void WriteToLog(int ModuleID, int MessageType, string MethodName, string ErrorMessage)
		{
			Bellatec.TA.ExecptionManagement.ExceptionWriter.WriteToLog(ModuleID, MessageType, MethodName, ErrorMessage);
		}

		public static void WriteToLog(enumApplicationsId ApplicationId, LogLevel Level, string MethodName, string ErrorMessage)
		{
			WriteToLog((int)ApplicationId, (int)Level, MethodName, ErrorMessage);
		}
	}

	/// <summary>Named by the TA program's using aliases only.</summary>
	public class ExceptionHandler
	{
	}

	/// <summary>Module ids of the program's helper classes (TAXMLAccess, TAProductFamily).</summary>
	public enum enumApplicationsId
	{
		TA = 1007,
		Tools = 1006
	}

	public enum LogLevel
	{
		Error = 3006
	}

	/// <summary>Module id and error type TAInspection logs with.</summary>
	public enum ErrorLogMessage
	{
		eProgramError = 1002
	}

	public enum ErrorLogOption
	{
		Error = 3006
	}

	/// <summary>Module id and error type TANavigation logs with.</summary>
	public class TACommonMsgID
	{
		public const int INT_MSGID_1005 = 1005;
		public const int INT_EVENTID_3006 = 3006;
	}
}
