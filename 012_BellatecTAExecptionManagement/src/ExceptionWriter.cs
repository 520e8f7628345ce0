using System;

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

        #endregion

        #region Methods

        /// <summary>
        /// Calls return without writing anything, so no error is recorded in ErrorLog or a file.
        /// ModuleID and MessageType take the numeric values of the module and error type enums.
        /// </summary>
        public static void WriteToLog(int ModuleID, int MessageType, string MethodName, string ErrorMessage)
        {
        }

        #endregion
    }
}
