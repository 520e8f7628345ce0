/*
 * Collects the application's fixed values: status words and load-state markers, header defaults
 * and choices, grid sizes, log codes and inspection positions cast from the enums in Enums,
 * caption keys for the language files, and upper-case aliases of names from DataColumns, DataNames
 * and XMLStrings. Aliases defined as const take their value from the source constant at build
 * time. lrlInValidDateFormatMsg, lrlInValidTimeFormatMsg, NUMERICNULLTEXT and ZEROSTRING are
 * static fields, not const, so any code can change them at run time.
 */
using System;

namespace TechnicalAnalysis.Literals
{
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
        /// Markers in upper case, kept apart from the status words above. NEW and FILEOPEN further
        /// down are aliases of lrlStatusNew and lrlStatusFileOpen, so each pair always holds the
        /// same text.
        /// </summary>
        public const string lrlStatusNew = "NEW";
        public const string lrlSelectedIndexNew = "FROM NEW";
        public const string lrlRowStateModified = "MODIFIED";

        public const string lrlStatusFileOpen = "FILEOPEN";
        public const string lrlStatusFromFileOpen = "FROM FILEOPEN";

        /// <summary>
        /// TANavigation.GetTA(string) treats this value, given in place of a file path, as a
        /// request to reuse the dataset already held in TACommon.dsTA instead of reading a file. A
        /// file path equal to BOOKMARK therefore cannot be read through that method.
        /// </summary>
        public const string lrlBookmark = "BOOKMARK";

        public const string lrlTempOptionC = "C";
        public const string lrlSMUOptionHrs = "Hrs";
        public const string lrlManufacturerCAT = "Sample Equipment Co.";


        public const string lrlTA = "TA:";
        public const string lrlMessageBoxTitle = "Pocket TA";

        /// <summary>
        /// An ampersand and its XML escape, the pair needed to replace one with the other in text
        /// written to or read from XML.
        /// </summary>
        public const string lrlAmpersand = "&";
        public const string lrlXMLAmpersand = "&amp;";

        public const string lrlXMLExtenstion = ".xml";

        /// <summary>
        /// These prefixes end with a newline or a colon, so the text that follows can be appended
        /// directly.
        /// </summary>
        public const string lrlTATechnicalTipTitle = "TA Technical Tips:\n";
        public const string lrlSISSearchCrit = "SIS Search Criteria:";
        public const string lrlSISSearchMan = "SIS Search Manual:";

        /// <summary>
        /// Inspection type names, reused below as the INSPECTION_..TEXT tree captions.
        /// </summary>
        public const string lrlTA1 = "TA1";
        public const string lrlTA2 = "TA2";
        public const string lrlDaily = "Daily";
        public const string lrlPM = "PM";

        /// <summary>
        /// These are static rather than const, so the messages can be replaced at run time.
        /// </summary>
        public static string lrlInValidDateFormatMsg = "Enter Valid Date";
        public static string lrlInValidTimeFormatMsg = "Enter Valid Time";
        


        public const string lrlMeasurement = "Measurement";
        public const string lrlNewLine = "\n";

        public const string lrlTADBLoc = "";

        public const string lrlTAInspector = "TestInsepctor";
        public const string lrlTADealerCode = "TestDealerCode";
        public const string lrlTAModel = "PM-465 COLD PLANER";
        public const string lrlTASerialNumber = "5ZS";
        public const string lrlTAWorkOrder = "1234";

       

        public const int TASESSIONID = 1;
        public const int TALANGUAGEID = 9;

        public static  string NUMERICNULLTEXT = "0";

        public static  string ZEROSTRING = "0.00";

        public const string ENGLISHID = "0009" ;
        public const string SPANISHID = "000a" ;


        public const string lrlEnglish = "English";
        public const string lrlSpanish= "Spanish";

        /// <summary>
        /// The column counts agree with the grid positions in DataColumns: TA2 runs from 0 to 9
        /// (ten columns) and TA1 from 0 to 3 (four).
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

        // Log codes (Enums.cs): the main form's module id and the error types it logs under.
        public const int MODULE_HEADERS = (int)UserInterface.TALaunch;
        public const int ERROR_CONTEXT = (int)ErrorTypes.General;
        public const int ERROR_CONTEXT_3 = (int)ErrorTypes.DisplayOfControls;
        public const int EM_Error_3006_SystemTest_TestEdit_Load = (int)ErrorTypes.DataOperation;

        // Inspection ids: position of the <inspections> element in a template (InspectionType).
        public const int INSPECTION_IDTA1 = (int)InspectionType.FirstTime;
        public const int INSPECTION_IDTA2 = (int)InspectionType.Active;
        public const int INSPECTION_IDDAILY = (int)InspectionType.Advanced;
        public const int INSPECTION_IDPM = (int)InspectionType.Impactation;

        public const string FONTNAME = "Tahoma";
        public const float FONTSIZE = 8.25F;

        public const string NEW = lrlStatusNew;
        public const string FILEOPEN = lrlStatusFileOpen;

        // Program files under the device's program folder.
        public const string PATHTAE = LocationXML.lrlSmartFilePath + @"TAE\";
        public const string XMLEXTENSION = lrlXMLExtenstion;
        public const string PATH_CONTENTS = LocationXML.lrlSmartFilePath + "Help.htm";
        public const string INTERNET_EXPLORER = "iexplore.exe";
        /// <summary>
        /// Three description|pattern pairs for a file dialog: .ta, .xml and all files. Under a
        /// dialog's 1-based FilterIndex they are 1, 2 and 3.
        /// </summary>
        public const string FILTER = "(*.ta)|*.ta|(*.xml)|*.xml|(*.*)|*.*";

        // Caption keys of the language files (TA_LANG_*.xml).
        public const string HEADERDESCRIPTION = "TA:TA-001";
        public const string SERIALNO = "TA:TA-002";
        public const string HEADERLABEL = "TA:TA-003";
        public const string ADDNEWTEST = "TA:TA-012";
        public const string FILLSERIALNUMBER = "TA:TA-013";
        public const string DEFAULTFORM = "TA:TA-014";
        public const string SAVE = "TA:TA-020";
        public const string NAVIGATIONLABEL = "TA:TA-021";
        public const string BEGINUSINGTA = "TA:TA-022";
        public const string SAVECHANGES = "TA:TA-023";
        public const string DEFAULTFORMDESCRIPTION = "TA:TA-024";
        public const string UPDATEWHILESAVE = "TA:TA-025";
        public const string FILE = "TA:TA-039";
        public const string OPEN = "TA:TA-040";
        public const string SAVEAS = "TA:TA-041";
        public const string EXIT = "TA:TA-042";
        public const string VIEW = "TA:TA-043";
        public const string HELP = "TA:TA-044";
        public const string PREFERENCES = "TA:TA-045";
        public const string CONTENT = "TA:TA-046";
        public const string SPECIFYOTHER = "TA:TA-049";

        // Header defaults and choices (items of the header combo boxes).
        public const string TEMPERATUREOPTION = lrlTempOptionC;
        public const string SMUOPTION = lrlSMUOptionHrs;
        public const string BELLATECINCOPTION = "Bellatec Inc.";
        public const string HOURS = "Hrs";
        public const string KILOMETER = "Kms";
        public const string MILE = "Mi";
        // SMU units as stored in a .ta file.
        public const string GHOURS = "Hours";
        public const string GKILO = "Kilometers";
        public const string GMILAGE = "Miles";

        // Tree captions: the root and the inspection types (type attribute of <inspections>).
        public const string INSPECTION_TEXT = "Inspection";
        public const string INSPECTION_TA1TEXT = lrlTA1;
        public const string INSPECTION_TA2TEXT = lrlTA2;
        public const string INSPECTION_DAILYTEXT = lrlDaily;
        public const string INSPECTION_PMTEXT = lrlPM;
        public const string OVERALLSTATUSTEXT = DataColumns.lrlOverallSystemStatus;
        // Columns of the TANavigation.GetTA table.
        public const string INSPECTION_TYPE = DataColumns.lrlType;
        public const string INSPECTION_NAMEATTRIBUTE = DataColumns.lrlNameAS;
        public const string INSPECTION_SYSTEM_ID = DataColumns.lrlSystemID;

        // Grid: table name of TAInspection.GetTests, column names and headers.
        public const string TEMPTARECORDS = DataNames.lrlTATests;
        /// <summary>
        /// TATests is the table name. These STR...COLUMNVAL values repeat the DataColumns names as
        /// literals rather than aliases, so a rename in DataColumns must be repeated here by hand.
        /// </summary>
        public const string STRSTATUSCOLUMNVAL = "status";
        public const string STRDESCRIPTIONCOLUMNVAL = "description";
        public const string STRCOMMENTSCOLUMNVAL = "comments";
        public const string STRREPAIRCOLUMNVAL = "repairrecommendation";
        public const string STRIDCOLUMNVAL = "Id";
        public const string STROBSERVATIONCOLUMNVAL = "observation";
        public const string STRSPECIFICATIONCOLUMNVAL = "specification";
        public const string STRPOSITIVETOLERENCECOLUMNVAL = "positivetolerance";
        public const string STRNEGATIVETOLERENCECOLUMNVAL = "negativetolerance";
        /// <summary>
        /// Header texts from DataColumns, shown in place of the lower-case column names above.
        /// </summary>
        public const string STATUS = DataColumns.lrlGridHeaderStatus;
        public const string DESCRIPTION = DataColumns.lrlGridHeaderDescription;
        public const string COMMENTS = DataColumns.lrlGridHeaderComments;
        public const string REPAIRRECOMMENDATION = DataColumns.lrlGridHeaderRepairRecommendation;
        public const string OBSERVATION = DataColumns.lrlGridHeaderObservation;
        public const string SPECIFICATION = DataColumns.lrlGridHeaderSpecification;
        public const string POSITIVETOLERENCE = DataColumns.lrlGridHeaderPositiveTolerance;
        public const string NEGATIVETOLERANCE = DataColumns.lrlGridHeaderNegativeTolerance;

        // Elements, attributes, tables and relations of a .ta / template file.
        public const string ANALYSIS = DataNames.lrlAnalysis;
        public const string PRODUCTDESCRIPTION = DataColumns.lrlProductDescription;
        public const string HEADER = DataNames.lrlHeader;
        public const string SERIALNUMBER = DataColumns.lrlSerialNumber;
        public const string MODEL = DataColumns.lrlModel;
        public const string DEALERCODE = DataColumns.lrlDealerCode;
        public const string INSPECTOR = DataColumns.lrlInspector;
        public const string WORKORDER = DataColumns.lrlWorkOrder;
        public const string CUSTOMER = DataColumns.lrlCustomer;
        public const string TEMPERATURE = DataColumns.lrlTemperature;
        public const string TEMPUNIT = DataColumns.lrlTempUnitAS;
        public const string TIME = DataColumns.lrlTime;
        public const string DATE = DataColumns.lrlDate;
        public const string TIME_TEXT = DataColumns.strSchemaColumnNameTime;
        public const string DATE_TEXT = DataColumns.strSchemaColumnNameDate;
        /// <summary>
        /// FORMAT is lower case and differs from lrlFormat (Format) above; the two do not match in
        /// case-sensitive comparisons.
        /// </summary>
        public const string FORMAT = "format";
        public const string SMU = DataColumns.lrlSMU;
        public const string SMUOPTIONCOLUMN = DataColumns.lrlSMUOptions;
        public const string MANUFACTURER = DataColumns.lrlManufacturer;
        public const string SPECIFY = DataColumns.lrlSpecifyOther;
        public const string INSPECTIONS = DataNames.lrlInspections;
        public const string TYPEATTRIBUTE = XMLStrings.lrlAttributeType;
        public const string COLUMNS = DataNames.lrlColumns;
        public const string COLUMN = DataNames.lrlColumn;
        /// <summary>
        /// column_Text is the column ReadXml creates for the text of a column element that also has
        /// attributes.
        /// </summary>
        public const string COLUMN_TEXT = "column_Text";
        public const string COLUMNS_IDATTRIBUTE = DataColumns.lrlColumns_IdAS;
        public const string COLUMN_IDATTRIBUTE = DataColumns.lrlColumns_IdAS;
        public const string COLUMNS_COLUMN = XMLStrings.lrlRelationColumn;
        public const string INSPECTION_SYSTEM = XMLStrings.lrlRelationInspectionsSystem;
        public const string SYSTEM = DataNames.lrlSystem;
        public const string NAME = XMLStrings.lrlAttributeName;
        public const string SYSTEM_TEST = XMLStrings.lrlRelationSystemTest;
        public const string TEST = DataNames.lrlTest;
        public const string TEST_TECHTIP = XMLStrings.lrlRelationTestTechTip;
        public const string TECHTIP = DataNames.lrlTechTip;
        public const string PARA = DataColumns.lrlPara;
        public const string SISSEARCHCRITERIA = DataColumns.lrlSISSearchCriteria;
        public const string SISSEARCHMANUAL = DataColumns.lrlSISSearchManual;
        public const string PRODUCTFAMILY = DataNames.lrlProductFamily;

    }
}
