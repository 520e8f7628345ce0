using System;
using System.Data;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TACommon.
	/// </summary>
	/// 
	public class TACommon
	{
		#region Member Variables

		/// <summary>
		/// All misc common varaibles, functions, properties etc
		/// to be made available for other classes, should be added here.
		/// </summary>
		/// 
		
		public static DataSet dsTA;

		/// <summary>
		/// Stores the unit details for this Application
		/// </summary>
		public static DataSet dsUnits;

		/// <summary>
		/// Strng to hold Location
		/// </summary>
		public static string strLocation;

		/// <summary>
		/// String to store Temporary
		/// </summary>
		public static string strTempXMLLocation;

		/// <summary>
		/// Language File location
		/// </summary>
		public static string strLanguageXMLLocation;
		
		/// <summary>
		/// image directory
		/// </summary>
		public static string strImages;

		/// <summary>
		/// Authored File location
		/// </summary>
		public static string strAuthoredXMLLocation;
		
		public static string strLastSaveFilePath;
		
		public static string strServiceReport;

		public static int intProductFamilyOpened;

		public static string strPrefixPartNo = "Part-no: ";
		public static string strPrefixPartQty = "Part-qty: ";
		public static string strPrefixPartDesc = "Part-desc: ";
		public static string strPrefixPartNotes = "Additional-notes: ";
		/// <summary>
		/// These separators are char, not string, despite the str prefix.
		/// </summary>
		public static char strSplitCharPipe = '|';
		public static char strSplitChar = '\t';
		public static char strNewLine = '\n';

		public static string strPrefixPMNotes = "Note: ";
		public static string strPrefixPMCompCode = "Comp-code: ";
		public static string strPrefixPMJobCode = "Job-code: ";
		public static string strPrefixPMModCode = "Mod-code: ";
		#endregion

		#region Constructor
		
		/// <summary>
		/// These fields are static, so creating any instance clears these paths for every user.
		/// dsTA, dsUnits, strServiceReport and intProductFamilyOpened are left untouched.
		/// </summary>
		public TACommon()
		{
			strLocation = string.Empty;
			strTempXMLLocation = string.Empty;
			strImages = string.Empty;
			strAuthoredXMLLocation = string.Empty;
			strLanguageXMLLocation = string.Empty;
			strLastSaveFilePath = string.Empty;
		}

		#endregion

		#region Member Functions

		/// <summary>
		/// Maps a display header to its column name, e.g. "Repair Recommendation" gives
		/// "repairrecommendation". The tolerance headers need explicit cases because stripping
		/// spaces would give "(+)tolerance". A null name reaches the default case and throws.
		/// </summary>
		public static string XMLColumnName(string DisplayName)
		{
			string ReturnDisplayName;

			switch (DisplayName)
			{
				case "(+) Tolerance":
					ReturnDisplayName = "positivetolerance";
					break;
				case "(-) Tolerance":
					ReturnDisplayName = "negativetolerance";
					break;
				default:
					ReturnDisplayName = DisplayName.Replace(" ","").ToLower();
					break;
			}

			return ReturnDisplayName;
		}
		#endregion
	}
}
