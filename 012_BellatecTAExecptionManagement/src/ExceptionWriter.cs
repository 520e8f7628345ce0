using System;
using System.IO;
using Microsoft.Win32;

namespace Bellatec.TA.ExecptionManagement
{
    /// <summary>
    /// Holds the error log insert query, publishing format strings and the Jet connection prefix
    /// used by the exception management module.
    /// </summary>
    public class ExceptionWriter
    {
        #region Fields

        //Logging event string
        private const string INSERT_QRY = "INSERT INTO ErrorLog (ModuleID, MessageType, ErrorMessage) values ( ? , ? , ? );";

        //Publishing file name string
        private const string PUBLISH_FILENAME = "fileName";
        //General information string
        private const string PUBLISH_GEN_INFO = "{0}General Information{0}";
        //ArrayList of exception is appended with additional information string
        private const string PUBLISH_ADD_INFO = "{0}Additonal Info:";
        //ArrayList of exceptions info formatting string
        private const string PUBLISH_EXCEP_STR = "{0}{1}: {2}";
        //Exception string including general and additional info
        private const string PUBLISH_EXCEPTION_INFO = "{0}{0}Exception Information{0}{1}";
        private const string WRITETOERRLOG_ERROR_TXT01 = "Error occured in method: ";
        private const string WRITETOERRLOG_ERROR_TXT02 = " - ";
        /// <summary>
        /// Ends at "Data Source=", so the database file path must be appended before opening a
        /// connection.
        /// </summary>
        public const string CONNECTION_STR = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=";
        // The TA program's install key (TechnicalAnalysis.TACommon.strTARegGen).
        private const string TA_REG_KEY = @"SOFTWARE\Bellatec Inc.\STW\APP_0D\General";

        #endregion

        #region Methods

        /// <summary>
        /// Appends one line to TALOG_yyyyMMdd.log in the TA log folder (registry value Log_Location
        /// of the TA key, else &lt;CommonApplicationData&gt;\Bellatec\TA\log). A failing write is ignored.
        /// ModuleID and MessageType take the numeric values of the module and error type enums.
        /// </summary>
        public static void WriteToLog(int ModuleID, int MessageType, string MethodName, string ErrorMessage)
        {
            try
            {
                string logFolder = null;
                using (RegistryKey key = Registry.LocalMachine.OpenSubKey(TA_REG_KEY))
                    if (key != null) logFolder = Convert.ToString(key.GetValue("Log_Location"));
                if (string.IsNullOrEmpty(logFolder))
                    logFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec", "TA", "log");
                Directory.CreateDirectory(logFolder);
                string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " [" + ModuleID + "/" + MessageType + "] "
                    + MethodName + WRITETOERRLOG_ERROR_TXT02 + ErrorMessage + Environment.NewLine;
                File.AppendAllText(Path.Combine(logFolder, "TALOG_" + DateTime.Now.ToString("yyyyMMdd") + ".log"), line);
            }
            catch (Exception)
            {
            }
        }

        #endregion
    }
}
