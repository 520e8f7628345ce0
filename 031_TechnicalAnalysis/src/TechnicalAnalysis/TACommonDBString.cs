/*
 * Holds the table names, column names and filter-expression fragments used to read the
 * application's DataSets and XML data. Each entry is a static string that can be changed at
 * runtime. Some names exist in several spellings that differ only in case, so callers depend on
 * picking the exact one.
 */
using System;

using System.Resources;
using ExceptionHandler = Bellatec.TA.BusinessLayer.ExceptionHandler;
namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TACommonDBString.
	/// </summary>
	public class TACommonDBString
	{
		public TACommonDBString()
		{
		}
		public static  string strColItemNo = "ItemNo";
		public static  string strColStatus = "status";
		public static  string strColDesc = "description";
		public static  string strColComments = "comments";
		public static  string strColRepairRec = "repairrecommendation";
		public static  string strColUnits = "units";
		public static  string strColUnitsType = "type";
		public static  string strColObservation = "observation";
		public static  string strColSpecification = "specification";
		/// <summary>
		/// XMLColumnName returns this value and strColMinusTol for the two tolerance display names.
		/// strFldPT has the same letters but different capitalization.
		/// </summary>
		public static  string strColPlusTol = "positivetolerance";
		public static  string strColMinusTol = "negativetolerance";
		public static  string strColID = "Id";
		public static  string strTemplateData = "TemplateData";		
		public static  string strTblTATests = "TATests";
		public static  string strTblTest = "Test";
		public static  string strTblLang = "talanguage";
		public static  string strTblAnalysis = "analysis";		
		public static  string strTblInsp = "inspections";		
		public static  string strTblCols  = "columns";
		public static  string strFldSessionID = "sessionID";		
		public static  string strFldPD = "productdescription";		
		public static  string strFldName = "name";
		public static  string strFldNumber = "Number";
		public static  string strFldCapText = "caption_Text";
		public static  string strFldColsCol = "columns_column";
		public static  string strFldInspSys = "inspections_system";
		public static  string strTestID = "test_Id";
		public static  string strTblTest2 = "test";
		public static  string strTblAdditionalComments = "AdditionalComments";
		public static  string strTblSystem = "system";
		/// <summary>
		/// Fragments ending in "= " expect a numeric value to be appended directly. For example,
		/// strSystemID + 5 gives "system_Id = 5".
		/// </summary>
		public static  string strSystemID = "system_Id = ";
		public static  string strSystemName = "systemname";
		public static  string strTestTD2 = "test_Id = ";
		public static  string strInspectionID = "Inspections_Id";
		public static  string strColumnID = "columns_Id";
		public static  string strInspectionID2 = "Inspections_Id = ";
		/// <summary>
		/// Fragments ending in "= '" expect a value and then a closing quote. For example,
		/// strDBSelectname + "Engine" + TACommon.strEndQuote gives "name = 'Engine'".
		/// </summary>
		public static  string strColumnID2 = "Columns_Id = '";
		public static  string strDBSelectname = "name = '";
		public static  string strFldSysTest = "system_test";
        public static string strColType = "Type";
        public static string strColname = "Name";
        public static string strColSysID = "System_Id";
		public static  string strTblPF =  "ProductFamily";
		public static  string strFldPara = "para";
		public static  string strFldSISSC = "sissearchcriteria";
		public static  string strFldSISSM = "sissearchmanual";
		public static  string strFldTestTechTip =  "test_techtip";
		public static  string strFldTechTip = "techtip";
		public static  string strTblHeader = "header";
		public static  string strFldDate = "Date";
		public static  string strFldModel =  "Model";
		public static  string strDSAlyType = "analysistype";
        public static  string strTblRH = "reportheader";
        public static string strFldTA = "ta";
        public static string strFldTAMode = "tamode";
      
		public static  string strFldReportType = "reporttype";
        
		public static  string strFldImagePath =  "imagepath";
		public static  string strFldStatus = "Status";
		public static  string strFldDescrip = "Description";
		public static  string strFldComments = "Comments";
		public static  string strFldRR = "RepairRecommendation";
        /// <summary>
        /// This value keeps the space found in the display name, while strFldRR is the same words
        /// without the space.
        /// </summary>
        public static string strFldColRR = "Repair Recommendation"; 

		public static  string strFldUnits = "Units";
		public static  string strFldObs = "Observation";
		public static  string strFldSpec = "Specification";
		public static  string strFldPT = "positiveTolerance";
		
		public static  string strFldProdFamily = "productfamily";
		public static  string strFldDealerLogo = "dealerlogo";
		public static  string strFldCompanyLogo = "companylogo";
		public static  string strFldDisplayDealerLogo =  "DispDealerLogo";
		public static  string strFldDisplayCompanyLogo = "DispCompanylogo";

		public static  string strDIHdr = "Daily";
		/// <summary>
		/// These field names are uppercase with underscores, unlike the lowercase element and
		/// column names elsewhere in this class.
		/// </summary>
		public static  string strFldDtlNo = "DETAIL_NO";
		public static  string strColTime = "time_Text";
		public static  string strColDate = "date_Text";
		public static  string strFldPartNo =  "MDL_PART_NO";
		public static  string strFldPartQty = "MDL_PART_QTY";
		public static  string strFldPartDesc = "MDL_PART_DESC";
		public static  string strFldPartNotes = "MDL_PART_NOTES";
		public static  string strFldColUnitType = "Type";
        /// <summary>
        /// This matches strFldColUnitType except for the capital letter, and strTblType repeats the
        /// lowercase spelling as a table name.
        /// </summary>
        public static string strFldUnitType = "type";
		public static  string strFldValue = "value";
		public static  string strFldUnitText =  "unit_Text";
		public static  string strFldTypeId = "type_id";
		public static  string strTblType = "type";
		public static  string strTblUnit = "unit";
	    public static  string strFldValueFilter =  "value = '";
		/// <summary>
		/// Unlike strFldValueFilter, this fragment has no opening quote, so the type id is appended
		/// as a bare number.
		/// </summary>
		public static  string strFldTypeFilter = "type_id = ";
		public static  string strFldTemplate = "template";
		public static  string strLangCaptions =  "LanguageCaptions";
	}
}
