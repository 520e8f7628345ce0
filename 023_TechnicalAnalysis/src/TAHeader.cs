using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TAHeader.
	/// </summary>
	public class TAHeader
	{
		#region Member Variables

		/// <summary> 
		/// The purpose of this class is to collect the Multiple instances of
		/// Header Information as and when User re-enters information on header
		/// form. Along with the Header Form properties, XSLT File/XML data file 
		/// will also be refreshed.
		/// </summary>
		public static string strSerialNo = string.Empty;
		/// <summary>
		/// All header fields are static, so the app holds one header, and each form that writes it
		/// overwrites the values for every reader.
		/// </summary>
		public static string strInspector = string.Empty;
		public static decimal decTemparature = 0;
		public static string strModel = string.Empty;
		public static string strWorkOrder = string.Empty;
		public static string strDealer = string.Empty;
		public static string strCustomer = string.Empty;
		public static long intSessionID = 0;
		public static string strTempOption = string.Empty;
		public static long intLanguageID = 0;

		public static string strManufacturer = string.Empty; 
		public static string strSpecifyOtherManufacturer = string.Empty; 
		public static decimal decSMU=0; 
		public static string strSMUOption = string.Empty; 

		/// <summary>
		/// Date and time start as null, unlike the other strings, which start empty.
		/// </summary>
		public static string strInspectionDate; 
		public static string strInspectionTime;

		#endregion

		#region Constructors


		#endregion

		#region Functions


		#endregion
	}
}
