/*
 * Holds shared string constants: element paths into a report header, the application title, file
 * type descriptions, and registry key and value names for search settings.
 */
namespace Bellatec.ServiceReportSearch
{
    public sealed class AppConstants
    {
        /// <summary>
        /// Each path names one child element under REPHEADER, with slashes separating the element
        /// steps.
        /// </summary>
        public const string DEALERCODE = "REPHEADER/DEALERCODE";
        public const string WORKORDER = "REPHEADER/WORKORDER";
        public const string EMPLOYEEID = "REPHEADER/EMPLOYEEID";
        public const string SERIALNUMBER = "REPHEADER/SERIALNUMBER";
        public const string MODEL = "REPHEADER/MODEL";
        public const string CUSTOMER = "REPHEADER/CUSTOMER";
        public const string EQUIPMENTLOCATION = "REPHEADER/EQUIPMENTLOCATION";


        public const string APP_NAME = "Search for Service Report";
        public const string FILE_TYPE_STW = "Service Report Files (*.stw)";
        /// <summary>
        /// Covers both extensions, listed as semicolon-separated wildcard patterns inside the
        /// parentheses.
        /// </summary>
        public const string FILE_TYPE_STW_XML = "All Service Report Files (*.stw; *.xml)";
        public const string FILE_TYPE_XML = "Service Report XML Files (*.xml)";

        /// <summary>
        /// Ends in a backslash, so appending REGISTRY_KEY_SEARCH gives SOFTWARE\Bellatec\Service
        /// Report\Search.
        /// </summary>
        public const string REGISTRY_ROOT_KEY_HKCU = @"SOFTWARE\Bellatec\Service Report\";
        public const string REGISTRY_KEY_SEARCH = "Search";
        public const string REGISTRY_VALUE_NAME_SEARCHPATH = "SearchPath";
        public const string REGISTRY_VALUE_NAME_FILEEXTENSION = "FileExtension";

    }
}
