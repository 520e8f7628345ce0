/*
 * Gathers string constants shared across the business layer: an exception-handling policy name, a
 * service name, a file-dialog filter, registry and executable names for locating the report
 * server, and command-line and message fragments.
 */
namespace Bellatec.SR.IntegratorApp.BusinessLayer {
    internal class Constants {
        /// <summary>
        /// LanguageManager passes this to ExceptionPolicy.HandleException, so it has to name a
        /// policy present in the exception-handling configuration.
        /// </summary>
        public const string srIntegratorPolicyCons = "SRIntegratorPolicy";
        public const string Expression = @"Name=";
        public const string StartSingleQuote = @"'";
        public const string EndSingleQuote = @"'";
        public const string SRUniqueIdEquals = @"SRUniqueId='";
        public const string ServiceName = "SRIntegratorService";
        /// <summary>
        /// Entries alternate description and pattern, separated by '|', and patterns within one
        /// entry are joined by ';': both extensions, then .stw only, then .xml only.
        /// </summary>
        public const string FileFilter = @"All Service Report Files (*.stw; *.xml)|*.stw;*.xml|Service Report Files (*.stw)|*.stw|Service Report XML Files (*.xml)|*.xml||";

        // Registry Read for RptServer.exe location
        public const string RptServerExePath = @"RptServer.exe";
        public const string Success = "success";
        public const string RegistryLocation = "Location";
        public const string RptExeName = @"RptServer.exe";
        public const string RegistryKey = @"SOFTWARE\BELLATEC INC.\SERVICE REPORT";
        public const string BackSlash = @"\";
        public const string Null = "";
        public const string CommandLineParam1 = @" """;
        public const string CommandLineParam2 = @"  /a:""";
        public const string Caption = "STW";
        public const string SERVICE_REPORT = @"Service Report";
        public const string RunningSRNotAvail = @"There is no service report running on this machine ";
    }
}
