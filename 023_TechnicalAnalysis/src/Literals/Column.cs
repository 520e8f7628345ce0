/*
 * Holds the string and integer literals that tie code to the data files: table, column, relation
 * and attribute names as DataSet.ReadXml creates them from the XML, grid column positions and
 * header texts, file names, and method names written to the error log. Lookups such as
 * dsTASystems.Tables[DataNames.lrlSystem] and the DataTable.Select filters in TANavigation use
 * these strings directly, so a value must equal the element or column name in the file. Constants
 * re-exports many of them under upper-case names, and as const aliases those follow any change
 * here on the next build.
 */
using System;

namespace TechnicalAnalysis.Literals
{
    /// <summary>
    /// The four inspection kinds use identical data column names (description, status, comments,
    /// repairrecommendation, Id), so one set of names serves the TA1, TA2, Daily and PM tables;
    /// only TA2 adds measurement columns.
    /// </summary>
    public class DataColumns
    {
        #region TA1 Columns
        //Elements for the table columns
        public const string lrlTA1Description = "description";
        public const string lrlTA1Status = "status";
        public const string lrlTA1Comments = "comments";
        public const string lrlTA1RepairRecommendation = "repairrecommendation";
        public const string lrlTA1Id = "Id";

        #endregion

        #region TA2 Columns
        //Elements for the table columns
        public const string lrlTA2Description = "description";
        public const string lrlTA2Status = "status";
        public const string lrlTA2Comments = "comments";
        public const string lrlTA2RepairRecommendation = "repairrecommendation";
        public const string lrlTA2Id = "Id";
     
        /// <summary>
        /// Measurement columns that only the TA2 table carries; upper and lower tolerance are
        /// stored under the names positivetolerance and negativetolerance.
        /// </summary>
        public const string lrlTA2Observation = "observation";
        public const string lrlTA2Type = "type";
        public const string lrlTA2Units = "units";
        public const string lrlTA2Specification = "specification";
        public const string lrlTA2UpperTolerance = "positivetolerance";
        public const string lrlTA2LowerTolerance = "negativetolerance";
        #endregion

        #region DailyInspection Columns
        //Elements for the table columns
        public const string lrlDailyDescription = "description";
        public const string lrlDailyStatus = "status";
        public const string lrlDailyComments = "comments";
        public const string lrlDailyRepairRecommendation = "repairrecommendation";
        public const string lrlDailyId = "Id";
    
     #endregion

        #region PM Columns
        //Elements for the table columns
        public const string lrlPMDescription = "description";
        public const string lrlPMStatus = "status";
        public const string lrlPMComments = "comments";
        public const string lrlPMRepairRecommendation = "repairrecommendation";
        public const string lrlPMId = "Id";
        
        #endregion

        //Integer Literals for for columns of edittest TA1 datagrid
        public const int colTA1GridStatus = 0;
        public const int colTA1GridDesc = 1;
        public const int colTA1GridComments = 2;
        public const int colTA1GridRepairRecommendation = 3;
        //end

        //Integer Literals for for columns of edittest TA2 datagrid
        public const int colTA2GridStatus = 0;
        public const int colTA2GridDesc = 1;
        public const int colTA2GridType = 2;
        public const int colTA2GridUnit = 3;
        public const int colTA2GridObservation = 4;
        public const int colTA2GridSpecificaion = 5;
        public const int colTA2PositiveTolerance = 6;
        public const int colTA2NegativeTolerance = 7;
        public const int colTA2Comments = 8;
        public const int colTA2RepairRecommendation = 9;
        //end

        //Integer Literals for for columns of edittest Daily inspection
        public const int colDailyGridStatus = 0;
        public const int colDailyGridDesc = 1;
        public const int colDailyGridComments = 2;
        public const int colDailyGridRepairRecommendation = 3;
        //end

        //Integer Literals for for columns of edittest PeriodicMaintenance inspection
        public const int colPMGridStatus = 0;
        public const int colPMGridDesc = 1;
        public const int colPMGridComments = 2;
        public const int colPMGridRepairRecommendation = 3;
        //end

        //datagridheader text

        public const string lrlGridHeaderDescription = "Description";
        public const string lrlGridHeaderStatus = "Status";
        public const string lrlGridHeaderComments = "Comments";
        public const string lrlGridHeaderRepairRecommendation = "Repair Recommendation";
        public const string lrlGridHeaderObservation = "Observation";


        /// <summary>
        /// Each data column name below is paired with its header text on the next line;
        /// lrlObservation has its header in lrlGridHeaderObservation above.
        /// </summary>
        public const string lrlUnits = "units";
        public const string lrlGridHeaderUnits = "Units";

        public const string lrlUnitType = "type";
        public const string lrlGridHeaderType = "Type";

        public const string lrlObservation = "observation";

        public const string lrlSpecification = "specification";
        public const string lrlGridHeaderSpecification = "Specification";

        public const string lrlPositiveTolerance = "positivetolerance";
        public const string lrlGridHeaderPositiveTolerance = "(+) Tolerance";

        public const string lrlNegativeTolerance = "negativetolerance";
        public const string lrlGridHeaderNegativeTolerance = "(-) Tolerance";
        //End


        //Schema Column Names as they appear in the mdb file
        public const string lrlTest_IdAS = "test_Id";
        public const string lrlInspections_Id = "Inspections_Id";
        public const string lrlColumns_IdAS = "columns_Id";
        public const string lrlSystemID = "System_Id";

        public const string lrlNameAS = "name";
        /// <summary>
        /// Constants.OVERALLSTATUSTEXT reuses this text as a tree caption.
        /// </summary>
        public const string lrlOverallSystemStatus = "Overall System Status";
        public const string lrlNumber = "Number";

        public const string lrlCaption_Text = "Caption_Text";

        public const string lrlProductDescription = "productdescription";
        public const string lrlSerialNumber = "serialnumber";
        public const string lrlModel = "model";
        public const string lrlDealerCode = "dealercode";
        public const string lrlInspector = "inspector";
        public const string lrlWorkOrder = "workorder";
        public const string lrlCustomer = "customer";



        public const string lrlTemperature = "temperature";
        public const string lrlTempUnitAS = "tempunit";
        public const string lrlTime = "time";
        public const string lrlDate = "date";

        public const string lrlPara = "para";



        public const string lrlSISSearchCriteria = "sissearchcriteria";
        public const string lrlSISSearchManual = "sissearchmanual";

        /// <summary>
        /// Type names the inspection type column of the TANavigation.GetTA table, while that
        /// table's name column uses the lower-case lrlNameAS.
        /// </summary>
        public const string lrlType = "Type";
        public const string lrlName = "Name";



        public const string lrlLastSavePath = "lastsavepath";


        /// <summary>
        /// The _Text suffix is the column DataSet.ReadXml creates for the text of an element that
        /// also has attributes, so these hold the text of the time and date elements.
        /// </summary>
        public const string strSchemaColumnNameTime = "time_Text";
        public const string strSchemaColumnNameDate = "date_Text";

        //For updateing common dataset - period_maintenace
        public const string lrlManufacturer = "manufacturer";
        public const string lrlSpecifyOther = "specify";
        public const string lrlSMU = "smu";
        public const string lrlSMUOptions = "smuoption";

        public const string strStatusColumnHeader = "status";

        /// <summary>
        /// These four names contain spaces, so a DataTable.Select or RowFilter expression must
        /// enclose them in brackets, e.g. [Part No].
        /// </summary>
        public const string lrlPMPartNo = "Part No";
        public const string lrlPMPartQty = "Part Qty";
        public const string lrlPMPartDesc = "Part Desc";
        public const string lrlPMAdditionalNotes = "Additional Notes";
    }

    /// <summary>
    /// Table names as DataSet.ReadXml derives them from element names; note the singular Inspection
    /// beside the plural inspections table that TANavigation reads.
    /// </summary>
    public class DataNames
    {
        //Constants for the dataset table names
        public const string lrlSystem = "system";
        public const string lrlAnalysis = "analysis";
        public const string lrlTest = "test";
        public const string lrlTATests = "TATests";
        public const string lrlColumns = "columns";
        public const string lrlColumn = "column";
        public const string lrlTALanguage = "TALanguage";

        public const string lrlInspections = "inspections";
        public const string lrlInspection = "Inspection";
        public const string lrlHeader = "header";
        public const string lrlTechTip = "techtip";

        public const string lrlProductFamily = "ProductFamily";
    }

    public class XMLStrings
    {
        //Constants for the open file dialog
        public const string lrlFilterExpression = "XML Files|*.xml";

        //Constants for the root for the xml
        public const string lrlRootStartTag = "<analysis sessionID = '";
        public const string lrlRootEndTag = "' > </analysis>";

        //Constants for the relationship naming format
        public const string lrlAttributeType = "type";                           // "type" -> no need to change
        public const string lrlRelationColumn = "columns_column";                // (parent_child) -> no need to change
        public const string lrlRelationInspectionsSystem = "inspections_system"; // (parent_child) -> no need to change
        public const string lrlRelationSystemTest = "system_test";               // (parent_child) -> no need to change
        public const string lrlRelationTestTechTip = "test_techtip";             // (parent_child) -> no need to change


        public const string lrlAttributeName = "name";                             //"name" -> no need to change

        public const string lrlProductFamily = "ProductFamily";
    }

    public class LocationXML
    {
        public const string lrlLanguageXML = "TA_LANG_";
        /// <summary>
        /// Verbatim path with no drive letter and a trailing backslash, so file names are appended
        /// directly; Constants.PATHTAE and PATH_CONTENTS build on it. TAProductFamily writes the
        /// same folder out in full for ProductFamily.xml.
        /// </summary>
        public const string lrlSmartFilePath = @"\Program Files\Pocket TA\";

        //Path for Registry XML
        public const string lrlRegistryXML = "Registry.xml";

        public const string lrlBulletClGif = "bullet_close2.gif";
        public const string lrlBulletOpGif = "bullet_open2.gif";
        public const string lrlBulletGif = "bullet.bmp";
    }

    /// <summary>
    /// Method names passed as the third argument of ExceptionWriter.WriteToLog. TAXMLAccess logs
    /// both ReadXML and ReadUnitsXML under lrlReadXML, so a log entry alone does not tell them
    /// apart.
    /// </summary>
    public class MethodName
    {
        public const string lrlGetTest = "GetTests";
        public const string lrlReadLanguageXML = "ReadLanguageXML";

        public const string lrlRetrieveCaption = "RetrieveCaption";
        public const string lrlShowMessage = "ShowMessage";

        public const string lrlGetTA = "GetTA";

        public const string lrlPopulateProductFamily = "PopulateProductFamily";
        public const string lrlReadXML = "ReadXML";

        public const string lrlPopulateProductCombo = "PopulateProductCombo";

        public const string lrlUpdateTestsAtMain = "UpdateTestsAtMain";

        public const string lrlPopulateDataFileOpen = "PopulateDataFileOpen";

        public const string lrlSaveFile = "SaveFile";

        public const string lrlReadRegistry = "ReadRegistry";
        public const string lrlWriteRegistry = "WriteRegistry";

        public const string lrlUpdateCommonDataset = "UpdateCommonDataset";
        public const string lrlPaintScreenControlsEditTests = "PaintScreenControlsEditTests";
        public const string lrlShowTechTip = "ShowTechTip";

        public const string lrlPaintScreenMenuItems = "PaintScreenMenuItems";
        public const string lrlPaintScreenControlsHeader = "PaintScreenControlsHeader";
    }

}
