using System;

namespace TechnicalAnalysis.Literals
{
    /// <summary>
    /// Shared literals for row statuses, units, dialog titles and grid sizes; the string values are
    /// compared and stored, so changing one changes what existing data matches.
    /// </summary>
    public class Constants
    {
        //String Literals for rowstate
        public const string lrlStatusAction = "Action";
        public const string lrlStatusMonitor = "Monitor";
        public const string lrlStatusNormal = "Normal";
        public const string lrlStatusResolved = "Resolved";
        public const string lrlStatusBlank = "Blank";
        //end

        public const string lrlUnitEnglish = "English";
        public const string lrlUnitMetric = "Metric";
        public const string lrlFormat = "Format";

        /// <summary>
        /// The "FROM" forms pair with the plain status names, so keep each pair in step when
        /// renaming.
        /// </summary>
        public const string lrlStatusNew = "NEW";
        public const string lrlSelectedIndexNew = "FROM NEW";
        public const string lrlRowStateModified = "MODIFIED";

        public const string lrlStatusFileOpen = "FILEOPEN";
        public const string lrlStatusFromFileOpen = "FROM FILEOPEN";

        /// <summary>
        /// GetTA compares its path argument to this value to choose the cached dataset over reading
        /// a file, so no real file path may equal it.
        /// </summary>
        public const string lrlBookmark = "BOOKMARK";

        public const string lrlTempOptionC = "C";
        public const string lrlSMUOptionHrs = "Hrs";
        public const string lrlManufacturerCAT = "Sample Equipment Co.";


        public const string lrlTA = "TA:";
        public const string lrlMessageBoxTitle = "Pocket TA";

        public const string lrlAmpersand = "&";
        /// <summary>
        /// Escaped form of the ampersand above, for text written into XML.
        /// </summary>
        public const string lrlXMLAmpersand = "&amp;";

        public const string lrlXMLExtenstion = ".xml";

        public const string lrlTATechnicalTipTitle = "TA Technical Tips:\n";
        public const string lrlSISSearchCrit = "SIS Search Criteria:";
        public const string lrlSISSearchMan = "SIS Search Manual:";

        public const string lrlTA1 = "TA1";
        public const string lrlTA2 = "TA2";
        public const string lrlDaily = "Daily";
        public const string lrlPM = "PM";

        /// <summary>
        /// These messages are static fields, not const, so code can reassign them at run time.
        /// </summary>
        public static string lrlInValidDateFormatMsg = "Enter Valid Date";
        public static string lrlInValidTimeFormatMsg = "Enter Valid Time";
        


        public const string lrlMeasurement = "Measurement";
        public const string lrlNewLine = "\n";

        /// <summary>
        /// An empty location, so the database path resolves relative to the current directory.
        /// </summary>
        public const string lrlTADBLoc = "";

        public const string lrlTAInspector = "TestInsepctor";
        public const string lrlTADealerCode = "TestDealerCode";
        public const string lrlTAModel = "PM-465 COLD PLANER";
        public const string lrlTASerialNumber = "5ZS";
        public const string lrlTAWorkOrder = "1234";

       

        public const int TASESSIONID = 1;
        public const int TALANGUAGEID = 9;

        /// <summary>
        /// Static and writable like the zero string below, so any caller can change the shared
        /// value for all.
        /// </summary>
        public static  string NUMERICNULLTEXT = "0";

        public static  string ZEROSTRING = "0.00";

        public const string ENGLISHID = "0009" ;
        public const string SPANISHID = "000a" ;


        public const string lrlEnglish = "English";
        public const string lrlSpanish= "Spanish";

        /// <summary>
        /// Column counts must match the column index literals in DataColumns: TA2 uses indexes 0 to
        /// 9, TA1 uses 0 to 3.
        /// </summary>
        public const int TA2COLUMNS = 10;
		public const int TA1COLUMNS = 4;

        // Grif width constants
        public const int StatusColumnWidth = 60;
        public const int TA1CommonColumnWidth = 200;

        //TA2 grid column widths
		public const int TA2CommonColumnWidth1 = 50;
		public const int TA2CommonColumnWidth2 = 150;
		public const int TA2ToleranceColumnWidth = 25;

    }
}
