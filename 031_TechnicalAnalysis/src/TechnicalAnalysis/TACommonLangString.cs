/*
 * Holds the application's user interface string codes as public static fields, grouped by use:
 * form titles, status and tooltip text, header fields, the search form, buttons, messages, ratings
 * and release-note menu items. Each value is a code made of the prefix "TA:TA-" and a three-digit
 * number, not readable text. Because the fields are static and not readonly, any code can reassign
 * one at run time, and every later reader sees the new value. The numbering has gaps: 079, 085,
 * 086, 099, 100, 110 and 111 belong to no field.
 */
namespace TechnicalAnalysis
{
	/// <summary>
	/// This class contains all the language strings used in TA Application.
	/// </summary>
	public class TACommonLangString
	{
		//Form text
        public static string strTA = "TA:TA-001";
        public static string strOpen = "TA:TA-002";
        public static string strSave = "TA:TA-003";
        public static string strSaveAs = "TA:TA-004";
        public static string strTASearch = "TA:TA-005";
        public static string strTAReports = "TA:TA-006";
        public static string strSSS = "TA:TA-007";
        public static string strDI = "TA:TA-008";
        public static string strAARS = "TA:TA-009";
        public static string strBPI = "TA:TA-010";
        public static string strTA1_SSSR = "TA:TA-011";
        public static string strTA2_SSSR = "TA:TA-012";
        public static string strTA1_DIR = "TA:TA-013";
        public static string strTA2_DIR = "TA:TA-014";
        public static string strTA1_AARSR = "TA:TA-015";
        public static string strTA2_AARSR = "TA:TA-016";
        public static string strTA1_BPIR = "TA:TA-017";
        public static string strTA2_BPIR = "TA:TA-018";

        //Tooltip strings
        public static string strOpenStatus = "TA:TA-019";
        public static string strSaveStatus = "TA:TA-020";
        public static string strSearchStatus = "TA:TA-021";
        public static string strOpenToolTip = "TA:TA-022";
        public static string strSaveToolTip = "TA:TA-023";
        public static string strSearchToolTip = "TA:TA-024";

        //General
        public static string strHeaderInfo = "TA:TA-025";
        public static string strSerialNumber = "TA:TA-026";
        public static string strModel = "TA:TA-027";
        public static string strDealerCode = "TA:TA-028";
        public static string strInspector = "TA:TA-029";
        public static string strWO = "TA:TA-030";
        public static string strCustomer = "TA:TA-031";
        public static string strTemp = "TA:TA-032";
        public static string strTime = "TA:TA-033";
        public static string strDate = "TA:TA-034";
        public static string strSelectPF = "TA:TA-035";
        public static string strMsgSaveData = "TA:TA-036";
        public static string strDefaultForm = "TA:TA-037";
        public static string strMsgUseTA = "TA:TA-038";
        public static string strMsgClickInsp = "TA:TA-039";
        public static string strMsgClickTA = "TA:TA-040";
        public static string strSelectSystem = "TA:TA-041";
         
        //frmTASearch 
		public static string strSearchTAInspRpt = "TA:TA-042";
		public static string strSearchAny = "TA:TA-043";
		public static string strSearchIn = "TA:TA-044";
		public static string strBrowse = "TA:TA-045";
		public static string strDateModified = "TA:TA-046";
		public static string strFrom = "TA:TA-047";
		public static string strTo = "TA:TA-048";
		public static string strClear = "TA:TA-049";
		public static string strClose = "TA:TA-050";
        public static string strHelp = "TA:TA-051";
        public static string strFN = "TA:TA-052";
        public static string strFLoc = "TA:TA-053";
        public static string strMsgNoFF = "TA:TA-054";
        public static string strMsgSaveWork = "TA:TA-055";
        public static string strMsgClearAll = "TA:TA-056";
 		//Buttons
		public static string strYes = "TA:TA-057";
		public static string strNo = "TA:TA-058";
        public static string strMsgFailedArg = "TA:TA-059";
		public static string strOK = "TA:TA-060";
        public static string strMsgInvalidPath = "TA:TA-061";
		public static string strMsgNotEmpty = "TA:TA-062";
        public static string strMsgInvalidFeat = "TA:TA-063";
		//Miscellaneous
		public static string strMsgMoreArg = "TA:TA-064";
		public static string strChooseDir = "TA:TA-065";
		public static string strMsgSelectDir = "TA:TA-066";
		public static string strMsgSearchProg = "TA:TA-067";
		public static string strCancel = "TA:TA-068";
		public static string strCancelSearch = "TA:TA-069";
		public static string strContents = "TA:TA-070";
		public static string strAboutTA = "TA:TA-071";
		public static string strMsgFindHelp = "TA:TA-072";
		public static string strAboutTAStatus = "TA:TA-073";
		public static string strMsgEnterCriteria = "TA:TA-074";
		public static string strSearch = "TA:TA-075";
		public static string strTA1 = "TA:TA-076";
		public static string strTA2 = "TA:TA-077";
        public static string strMsgFailSRPath = "TA:TA-078";
        /// <summary>
        /// The code jumps from 078 to 080 here, so 079 has no field.
        /// </summary>
        public static string strMsgInvalidSC = "TA:TA-080";
        public static string strMsgAddSRSuccess = "TA:TA-081";
        public static string strTAVer = "TA:TA-082";
        public static string strCopyRight = "TA:TA-083";
		public static string strFileNotFound = "TA:TA-084";
		/// <summary>
		/// Codes 085 and 086 are skipped between strFileNotFound and strMsgRptSelectPF.
		/// </summary>
		public static string strMsgRptSelectPF = "TA:TA-087";
		public static string strMsgSRSelectPF = "TA:TA-088";
		/// <summary>
		/// Four EnterSN message codes, 089 to 092, exist, one each for the Rpt, Navig, Save and SR
		/// contexts.
		/// </summary>
		public static string strMsgRptEnterSN = "TA:TA-089";
		public static string strMsgNavigEnterSN = "TA:TA-090";
		public static string strMsgSaveEnterSN = "TA:TA-091";
		public static string strMsgSREnterSN = "TA:TA-092";
        public static string strMsgEnterPF = "TA:TA-093";
        public static string strMsgErrSRDir = "TA:TA-094";
        public static string strMsgValidDealerCode = "TA:TA-095";
        public static string strManufacturer = "TA:TA-096";
        public static string strSpecifyOther = "TA:TA-097";
        public static string strSMU = "TA:TA-098";
        /// <summary>
        /// After 098 the numbering resumes at 101. The Daily set has DIR, AARSR and BPIR codes, and
        /// the PM set adds an SSSR code, forming two sets beside the TA1 and TA2 report codes.
        /// </summary>
        public static string strDaily = "TA:TA-101";
        public static string strDaily_DIR = "TA:TA-102";
        public static string strDaily_AARSR = "TA:TA-103";
        public static string strDaily_BPIR = "TA:TA-104";
        public static string strPM_SSSR = "TA:TA-105";
        public static string strPM_DIR = "TA:TA-106";
        public static string strPM_AARSR = "TA:TA-107";
        public static string strPM_BPIR = "TA:TA-108";
        public static string strPM = "TA:TA-109";
        /// <summary>
        /// Codes 110 and 111 are skipped before strSaveAsTemplate.
        /// </summary>
        public static string strSaveAsTemplate = "TA:TA-112";
        public static string strDealerLogo = "TA:TA-113";
        public static string strPreferences = "TA:TA-114";
        /// <summary>
        /// The _WSAC variants give DI and AARS a second title code each, separate from strDI and
        /// strAARS.
        /// </summary>
        public static string strDI_WSAC = "TA:TA-115";
        public static string strAARS_WSAC = "TA:TA-116";
        public static string strStatus = "TA:TA-117";
        public static string strDesc = "TA:TA-118";
        public static string strComments = "TA:TA-119";
        public static string strRR = "TA:TA-120";
        public static string strUnits = "TA:TA-121";
        public static string strObserv = "TA:TA-122";
        public static string strSpecified = "TA:TA-123";
        public static string strPlusTol = "TA:TA-124";
        public static string strNegTol = "TA:TA-125";
        public static string strSystemName = "TA:TA-126";
        public static string strAction = "TA:TA-127";
        public static string strMonitor = "TA:TA-128";
        public static string strNormal = "TA:TA-129";
        public static string strResolved = "TA:TA-130";
        public static string strNoRecordsFound = "TA:TA-131";
        public static string strSelectFileType = "TA:TA-132";
        public static string strFileTypeChoices = "TA:TA-133";
        //SSS Ratings
        public static string strCharN = "TA:TA-134";
        public static string strCharM = "TA:TA-135";
        public static string strCharA = "TA:TA-136";
        public static string strCharR = "TA:TA-137";

        public static string strItemNo = "TA:TA-138";
        public static string strAdditComments = "TA:TA-139";
        public static string strTechTips = "TA:TA-140";
        public static string strBlank = "TA:TA-141";
        public static string strNotApplicable = "TA:TA-142";
        public static string strSendToServiceReportToolTip = "TA:TA-143";
        public static string strHelpToolTip = "TA:TA-144";
        
        //Release Notes
        public static string strFile = "TA:TA-145";
        public static string strExit = "TA:TA-146";
        public static string strHelpDesk = "TA:TA-147";
        public static string strView = "TA:TA-148";
        public static string strHelpNotFound = "TA:TA-149";
        public static string strReleaseNotes = "TA:TA-150";

		/// <summary>
		/// All fields are static, so an instance of this class carries no state. The fields are
		/// reached through the class name.
		/// </summary>
		public TACommonLangString()
		{
		}
	}
}
