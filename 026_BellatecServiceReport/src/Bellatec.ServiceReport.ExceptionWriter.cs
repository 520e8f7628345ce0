using System;
using System.Diagnostics;
using System.IO;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Forms;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport
{
	/// <summary>
	/// Summary description for ExceptionWriter.
	/// </summary>
	/// 
	public partial class ExceptionWriter
	{
		/// <summary>
		/// Fragments that are joined into one header line for each log entry.
		/// </summary>
		private const string METHOD_NAME            = " Method:";
		private const string MODULE_ID              = " ModuleID:";
		private const string LOG_FOOTER_TXT         = "--------------------------------------------------------- ";
		private const string LOG_TIME_FORMAT        = "yyyy-MM-dd HH:mm:ss.fffffff";
		private const string LOG_INFO_TYPE          = " [INFO]";
		private const string LOG_ERROR_TYPE         = " [ERROR]";
		private const string LOG_MESSAGE            = "Message:";
		private const string LOG_MESSAGE_TYPE       = " MessageType:";
		private const string LOG_STACK_TRACE        = "Stack trace:";
		/// <summary>
		/// {0:00} pads the log number to two digits. For example, 7 gives ServiceReportLog07.log,
		/// and MAX_LOG_FILES of 100 keeps the number between 00 and 99.
		/// </summary>
		private const string LOG_FILE_FORMAT        = "ServiceReportLog{0:00}.log";
		private const int    MAX_LOG_FILES          = 100;
		/// <summary>
		/// Label keys for messages, not the message text itself.
		/// </summary>
		private const string ERR_MSG_LOG_DIR_EXIST  = "str-10416";
		private const string ERR_MSG_LOG_DIR_RETRIEVE="str-10417";
		private const string ERR_MSG_LOG_OPEN       = "str-10418";

		/// <summary>
		/// Shared by every caller; write calls return false until Initialize succeeds.
		/// </summary>
		private static bool isInitialized;
		private static StreamWriter swLog;

		private static string logFileName;
	
		//Constructor
		static ExceptionWriter()
		{
			isInitialized = false;
			logFileName = String.Empty;
		}


		/// <summary>
		/// Initializes private variables for further use in exceptionwriter
		/// This method has to be called once before writing any exceptions using this class
		/// </summary>
		/// <returns></returns>
		public static bool Initialize()
		{
			// The path is worked out only once for each process, so calling this again keeps the
			// same file and does not move the rotation on.
			if (logFileName == string.Empty)
			{
				logFileName = GetNewLogFilePath();
				if (logFileName == string.Empty)
				{
					return false;
				}
			}

			// Clears whatever this slot held from an earlier rotation, so each run starts an empty
			// file; failures are ignored and the open test below reports them.
			try
			{
				//Delete current file
				File.Delete(logFileName);
			}
			catch (Exception) {}

			//Test log file open/write
			//We don't want to open this log file for several days,
			//so close it!
			if (!OpenCurrentLogFile()) return false;
			// This only tests that the file can be written. Each write reopens the file in Append
			// mode and closes it again, so no handle stays open between entries.
			swLog.Close();

			
			isInitialized = true;
			return true;
		}


		/// <summary>
		/// Generates a log file path with a rotating log number
		/// </summary>
		/// <returns></returns>
		private static string GetNewLogFilePath()
		{
			// Get the Log number
			int nLogNumber=RegHelper.GetLogNumber();
			// Returns an empty string when the folder cannot be found or read, and Initialize
			// treats that as failure.
			String logFolder = String.Empty;
			try
			{
				logFolder = RegHelper.GetLogsFolder();
			}
			catch (DirectoryNotFoundException)
			{
				MsgBox.Show(ERR_MSG_LOG_DIR_EXIST, MsgBoxButtons.OK);
				return String.Empty;
			}
			if (logFolder.Length == 0)
			{
				MsgBox.Show(ERR_MSG_LOG_DIR_RETRIEVE, MsgBoxButtons.OK);
				return String.Empty;
			}
			String logName = String.Format(LOG_FILE_FORMAT, nLogNumber);
			// Plain concatenation, so the folder value must already end in a path separator.
			String newLogFileName = logFolder + logName;

			//Increment log number and save it in the preferences
			nLogNumber = (nLogNumber+1)%MAX_LOG_FILES;
			RegHelper.SetLogNumber(nLogNumber);
			return newLogFileName;
		}

		/// <summary>
		/// Opens the Log file
		/// </summary>
		/// <returns></returns>
		private static bool OpenCurrentLogFile()
		{
			try
			{
				//Create the file appending lines
				//Open the file for writing sharing with all
				FileStream fs = new FileStream(logFileName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite);

				//Create a StreamWriter
				swLog = new StreamWriter(fs);
				return true;
			}
			catch (Exception)
			{
				// The text comes from the base-language label and the file path is appended to it.
				String exMessage = LanguageManager.GetBaseLanguageLabel(ERR_MSG_LOG_OPEN);
				exMessage += logFileName;
				MsgBox.Show(exMessage, "Service Report", MsgBoxButtons.OK);
				return false;
			}
		}

		/// <summary>
		/// This method logs the ErrorMessages into the log file
		/// </summary>
		/// <param name="ModuleID">
		/// Module in which exception occured
		/// </param>
		/// <param name="MessageType">
		/// Defined based on error type
		/// </param>
		/// <param name="MethodName">
		/// Name of the method in which exception occurred
		/// </param>
		/// <param name="ErrorMessage">
		/// Message thrown by exception
		/// </param>
		/// <returns>
		/// false in the case where log file is not open
		/// true in other cases
		/// </returns>
		public static bool WriteToDBLog(int ModuleID, int MessageType, string MethodName, string ErrorMessage)
		{
			// Every failure is reported as false and nothing is thrown to the caller.
			try 
			{
				//Check if buffer is initialized
				if (!isInitialized)
				{
					return false;
				}

				//Create the file and open it for writing
				if (!OpenCurrentLogFile())
				{
					return false;
				}
			
				//Write information
				swLog.WriteLine(System.DateTime.Now.ToString(LOG_TIME_FORMAT)+LOG_ERROR_TYPE+MODULE_ID+ModuleID+LOG_MESSAGE_TYPE+MessageType+METHOD_NAME+MethodName);
				swLog.WriteLine(ErrorMessage);

				// add the stack trace to this
				StackTrace st=new StackTrace();
				// Records the stack of this logging call itself, not the stack where the caller's
				// exception was thrown.
				StackFrame[] sf=st.GetFrames();
	
				swLog.WriteLine(LOG_STACK_TRACE);

				foreach(StackFrame s in sf)
				{
					// Write is used rather than WriteLine, which relies on each frame's ToString
					// ending with a line break.
					swLog.Write("\t"+s.ToString());
				}

				//Write the footer and close the file
				swLog.WriteLine(LOG_FOOTER_TXT);
				// Close flushes the entry to disk. If an exception is thrown before this line, the
				// writer is not closed.
				swLog.Close();
			}
			catch(System.Exception)
			{
				return false;
			}
			return true;
		}

		/// <summary>
		/// Same open, write and close cycle as WriteToDBLog, but it has no message type or stack
		/// trace and returns false when the logger is not initialized.
		/// </summary>
		public static bool WriteInfoToDBLog(int ModuleID, string Message)
		{
			try 
			{
				//Check if buffer is initialized
				if (!isInitialized)
				{
					return false;
				}
				
				//Create the file and open it for writing
				if (!OpenCurrentLogFile())
				{
					return false;
				}
			
				//Write information
				swLog.WriteLine(System.DateTime.Now.ToString(LOG_TIME_FORMAT)+LOG_INFO_TYPE+MODULE_ID+ModuleID);
				swLog.WriteLine(Message);
				
				//Write the footer and close the file
				swLog.WriteLine(LOG_FOOTER_TXT);
				swLog.Close();
			}
			catch(System.Exception)
			{
				return false;
			}
			return true;
		}
	}
}
