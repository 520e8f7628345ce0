using System;
using System.Windows.Forms;
using System.Data;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TALanguage.
	/// </summary>
	public class TALanguage
	{
		#region Member Variables

		/// <summary>
		/// The purpose of this class is to accept a CaptionID which is stored in .xml
		/// file, look up the CaptionID in a dataset created from a .xml and make it 
		/// available to the caller. 
		/// </summary>
		
		private string strLocation; //location of TA_LANG*.xml file
		private string strLanguageXMLPath; //location of requested language file
		private static DataSet dsXML = null;
		private static string LanguageName;

		#endregion

		#region Constructors
		
		/// <summary>
		/// Every instance rereads Registry.xml and reloads the static dsXML, replacing the dataset
		/// shared by all instances. Column 2 of "language" is the file name inside the program
		/// folder.
		/// </summary>
		public TALanguage()
		{
			string strLanguageXMLLocation;
			DataSet dsRegistryXML = new DataSet();
			dsRegistryXML.ReadXml("\\Program Files\\Pocket TA\\Registry.xml");
			
			strLanguageXMLLocation = dsRegistryXML.Tables["language"].Rows[0][2].ToString();
			strLocation = "\\Program Files\\Pocket TA\\" + strLanguageXMLLocation;
			// On a load failure dsXML becomes null, and RetrieveCaption then returns an empty
			// string.
			dsXML = ReadLanguageXML();
		}	

		#endregion
		
		#region Member Functions
		
		/// <summary>
		/// Utility function to read a XML file and load the file into a dataset
		/// </summary>
		/// <returns>Utility Function returns a DataSet</returns>
		private DataSet ReadLanguageXML()
		{
			try
			{
				strLanguageXMLPath = strLocation;
				DataSet ds = new DataSet();
				ds.ReadXml(strLanguageXMLPath);
				return ds;
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToLog(1003,
					3006,
					"ReadLanguageXML",
					e.Message);

				return null;
			}
		}

		/// <summary>
		/// Searches for a specific CaptionID and returns its caption text.
		/// </summary>
		public string RetrieveCaption(string CaptionID)
		{
			DataTable dtXML = new DataTable();
			DataRow[] drChildRows = null;
			DataRow[] drXMLName = null;
			string strCaption = string.Empty;

			try
			{	
				dtXML = dsXML.Tables["TALanguage"];
				// Selecting by the first row's own name always yields that row, so captions come
				// from the first language entry in the file.
				LanguageName = dtXML.Rows[0]["Name"].ToString();
				DataRelation relUnit = dtXML.ChildRelations[0];
				drXMLName = dtXML.Select("name = '"+LanguageName+"'");
				drChildRows = drXMLName[0].GetChildRows(relUnit);

				// Only "TA:" IDs are looked up, e.g. "TA:TA-034" is searched as "TA-034". An
				// unknown ID yields an empty string. Any other text is returned unchanged.
				if(CaptionID.StartsWith("TA:"))
				{
					CaptionID = CaptionID.Remove(0,3);
					foreach (DataRow dr in drChildRows)
					{
						// Exact, case-sensitive comparison of the Number value with the stripped
						// ID.
						if(dr["Number"].Equals(CaptionID))
						{
							strCaption = dr["Caption_Text"].ToString();
							break;
						}
					}
				}
				else
				{
					strCaption = CaptionID;
				}
				return strCaption;
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToLog(1003,
					3006,
					"RetrieveCaption",
					e.Message);

				strCaption = "";
				return strCaption;
			}
		}

		/// <summary>
		/// Show Dialog Function
		/// </summary>
		public DialogResult ShowMessage(string CaptionID,MessageBoxButtons MBButtons)
		{
			try
			{
				DialogResult result = MessageBox.Show(RetrieveCaption(CaptionID),"Pocket TA",
					MBButtons,MessageBoxIcon.Exclamation,MessageBoxDefaultButton.Button1);

				return result;
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToLog(1003,
					3003,
					"ShowMessage",
					e.Message);
				
				// A failure returns DialogResult.None, which callers must treat as no answer.
				return DialogResult.None;
			}

		}

		/// <summary>
		/// Show Message Function
		/// </summary>
		public DialogResult ShowMessage(string CaptionID)
		{
			try
			{
				DialogResult result = MessageBox.Show(RetrieveCaption(CaptionID),"Pocket TA");
				return result;
			}
			catch(Exception e)
			{
				ExceptionWriter.WriteToLog(1003,
					3003,
					"ShowMessage",
					e.Message);

				return DialogResult.None;
			}
		}

		#endregion
	}
}
