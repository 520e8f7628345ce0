/*
 * Loads label strings from an XML language file under the common application data folder into a
 * static DataTable and looks them up by label ID. The static constructor loads the default suffix.
 * SetBaseLanguage builds the file path through GetLanguageFileName, GetLanguagePath and
 * GetCommonAppDataFolder, rebuilds the table from the root's child elements, and records the
 * language name and code from the root attributes. GetBaseLanguageLabel reads that shared table
 * and returns the label ID itself when no language is loaded or the label is missing. Missing
 * folders and labels are reported through the Enterprise Library exception policy named in
 * Constants.
 */
using System;
using System.Data;
using System.IO;
using System.Xml;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;


namespace Bellatec.SR.IntegratorApp.BusinessLayer
{
	#region Structures

	/// <summary>
	/// Describes the loaded language; SetBaseLanguage fills the static copy from the root element's
	/// attributes and the requested suffix.
	/// </summary>
	internal struct Language
	{
		public string Name;
		public string Code;
		public string FileSuffix;
		public bool IsBaseLanguage;

		//----------------------------------------------------------------------
		public Language( string name, string code, string fileSuffix, bool isBaseLanguage )
		{
			Name = name;
			Code = code;
			FileSuffix = fileSuffix;
			IsBaseLanguage = isBaseLanguage;
		}
	}

	#endregion

	internal class LanguageManager
	{
		#region Constructors

		static LanguageManager()
		{
			// Runs on first use of the class and loads suffix "0009". The stored suffix starts out
			// null, so the comparison in SetBaseLanguage never skips this call. Any exception that
			// escapes here surfaces as a TypeInitializationException.
			SetBaseLanguage( LANGUAGE_ID_ENG_04 );
		}

		//----------------------------------------------------------------------
		private static void CreateBaseLanguageTable()
		{
			// LabelID is the primary key, so Rows.Find looks labels up by ID, and adding a second
			// row with the same ID would throw; that is why the load loop checks Find first. The
			// table is not case-sensitive by default, so "Title" and "TITLE" count as the same ID.
			m_dtBaseLanguage = new DataTable( DT_BASE_LANGUAGE );
			m_dtBaseLanguage.Columns.Add( XML_LABEL_ID, typeof( string ) );
			m_dtBaseLanguage.Columns.Add( XML_LABEL_STRING, typeof( string ) );

			// Set the primary key
			m_dtBaseLanguage.PrimaryKey = new DataColumn[] { m_dtBaseLanguage.Columns[0] };
		}

		#endregion

		#region Private Members

		// Strings
		private const string LANG_FILE_PREFIX = "SERVICE_REPORT_LANG_";
		private const string XML_ROOT_ELEM_NAME = "STRINGS";
		private const string XML_ROOT_ELEM_ATTRIB_LANG = "language";
		private const string XML_ROOT_ELEM_ATTRIB_CODE = "code";
		private const string XML_LABEL_ID = "LabelID";
		private const string XML_LABEL_STRING = "Label";
		private const string XML_LANG_ID = "LanguageID";
		private const string XML_LANG_NAME = "LanguageName";
		private const string XML_LANG_CODE = "Code";
		private const string XML_LANG_BASE = "IsBase";
		private const string XML_LANG_AVAILABLE = "IsAvailable";
		private const string DT_BASE_LANGUAGE = "BaseLanguage";
		private const string XML_FILTER_TRUE = " = true ";
		private const string FILE_EXTN_XML = ".xml";
		/// <summary>
		/// Default suffix, used at startup and as the fallback when a requested file is missing.
		/// </summary>
		private const string LANGUAGE_ID_ENG_04 = "0009";

		private const string APP_DATA_COMPANY = "Bellatec";
		private const string APP_DATA_APPLICATION = "Service Report";
		private const string APP_DATA_LANGXML = "LangXML";

		// XMl Language file parsing
		private const string XA_LANGUAGE = "language";
		private const string XA_CODE = "code";

		// Language database, used to contain the base (or Master) language of
		// the program, which can be changed at runtime.
		private static DataTable m_dtBaseLanguage;
		
		// Information about the current base language
		private static Language m_langBaseLanguage;

		#endregion

		#region Public Properties

		//----------------------------------------------------------------------
		public static Language BaseLanguage
		{
			get{ return m_langBaseLanguage; }
		}

		#endregion

		#region Public Methods
		
		//------------------------------------------------------------------
		public static void SetBaseLanguage( string FileSuffix )
		{
			// Check that the language is not already base
			if ( m_langBaseLanguage.FileSuffix != FileSuffix )
			{
                // Reached only when the suffix differs from the stored one, so asking again for
                // the current suffix rereads nothing.
                string languageFileName = GetLanguageFileName(FileSuffix);
                if (!File.Exists(languageFileName))
			    {
                    // Fallback case: the stored FileSuffix still becomes the requested value.
                    // After asking for "0007" with no such file, the table holds the "0009"
                    // strings, and a second request for "0007" is skipped.
                    languageFileName = GetLanguageFileName(LANGUAGE_ID_ENG_04);
			    }

				// Create a new table in memory
				CreateBaseLanguageTable();

                XmlDocument xmlDoc = new XmlDocument();
                // With no resolver, Load does not fetch external DTDs or entities that the file
                // refers to.
                xmlDoc.XmlResolver = null;
                xmlDoc.Load(languageFileName);

                // Nothing here catches exceptions. A file that fails to parse, or that lacks the
                // language or code attribute, throws to the caller after the table has already
                // been replaced by an empty one.
                m_langBaseLanguage.Name = xmlDoc.DocumentElement.Attributes[XA_LANGUAGE].Value;
                m_langBaseLanguage.Code = xmlDoc.DocumentElement.Attributes[XA_CODE].Value;
                m_langBaseLanguage.FileSuffix = FileSuffix;
                m_langBaseLanguage.IsBaseLanguage = true;

                DataRow oRow;
                m_dtBaseLanguage.Rows.Clear();
                // Each child element becomes one row keyed by its element name; other nodes are
                // skipped and a repeated name keeps its first occurrence.
                foreach (XmlNode oNode in xmlDoc.DocumentElement.ChildNodes)
                {
                    if (oNode.NodeType != XmlNodeType.Element || m_dtBaseLanguage.Rows.Find(oNode.Name) != null)
                    {
                        continue;
                    }
                    oRow = m_dtBaseLanguage.NewRow();
                    oRow[XML_LABEL_ID] = oNode.Name;
                    oRow[XML_LABEL_STRING] = oNode.InnerText;
                    m_dtBaseLanguage.Rows.Add(oRow);
                }
           	}
		}

		//----------------------------------------------------------------------
		public static string GetBaseLanguageLabel( string LabelID )
		{
			if ( m_langBaseLanguage.Name == null )
			{
				// A language has not ben selected yet! So, just return the LabelID
				// as itself
				return LabelID;
			}

            //Returned when any exception occurs.
		    string errText = LabelID;
			try
			{
				DataRow oRow = m_dtBaseLanguage.Rows.Find( LabelID );
				if ( oRow != null )
				{
					return oRow[ XML_LABEL_STRING ].ToString();
				}
				// The missing label is thrown and caught at once only so it is reported through
				// the policy. HandleException's return value is ignored, so unless the policy
				// itself throws, the caller gets the ID back unchanged.
				throw new Exception ( "Label string not found: " + LabelID );
			}
			catch ( Exception ex )
			{
				ExceptionPolicy.HandleException( ex, Constants.srIntegratorPolicyCons );
			}
            return errText;
		}

		//----------------------------------------------------------------------
		public static string GetLanguageFileName( string FileSuffix )
		{
			string strPath = GetLanguagePath();
			if ( !Directory.Exists( strPath ) )
			{
				// Unlike CheckFolderExists, which only reports a missing folder, this check throws
				// to the caller.
				throw new DirectoryNotFoundException( strPath + " is not a valid path" );
			}
			if ( !strPath.EndsWith( "\\" ) )
			{
				strPath += "\\";
			}
            // Example: suffix "0009" gives ...\LangXML\SERVICE_REPORT_LANG_0009.xml.
            string strFileName = strPath + LANG_FILE_PREFIX + FileSuffix +FILE_EXTN_XML;
			return strFileName;
		}
		#endregion

		#region Private Methods

		//----------------------------------------------------------------------
		private static string GetLanguagePath()
		{
			// The result is, for example, "C:\ProgramData\Bellatec\Service Report\LangXML\" when
			// common application data sits at C:\ProgramData.
			string strPath = GetCommonAppDataFolder() + AppendBackslash( APP_DATA_LANGXML );

			// Check if the directory exists
			return CheckFolderExists( strPath );
		}

		//----------------------------------------------------------------------
		private static string GetCommonAppDataFolder()
		{
            //Used to get common application data folder path.
			string commonFolder = Environment.GetFolderPath( Environment.SpecialFolder.CommonApplicationData );
			// Builds <common app data>\Bellatec\Service Report\. If that folder is missing it is
			// reported through the policy, but the path is returned anyway.
			commonFolder = AppendBackslash( commonFolder ) +
				AppendBackslash( GetAppDataCompanyName() ) +
				AppendBackslash( GetAppDataAppName() );

			return CheckFolderExists( commonFolder );
		}

		//----------------------------------------------------------------------
		private static string AppendBackslash( string strFolder )
		{
			// Adds a trailing backslash when absent, then collapses every doubled backslash
			// anywhere in the string. For example, "LangXML" becomes "LangXML\" and
			// "C:\ProgramData\\" becomes "C:\ProgramData\"; a leading "\\" also becomes "\".
			if ( !strFolder.EndsWith( "\\" ) )
				strFolder += "\\";

			// Check double backslash
			strFolder = strFolder.Replace( "\\\\", "\\" );

			return strFolder;
		}
	
		//----------------------------------------------------------------------
		private static string GetAppDataCompanyName()
		{
			return APP_DATA_COMPANY;
		}

		//----------------------------------------------------------------------
		private static string GetAppDataAppName()
		{
			return APP_DATA_APPLICATION;
		}

		//----------------------------------------------------------------------
		private static string CheckFolderExists( string strFolderName )
		{
			try
			{
				// The exception is thrown and caught here only so the missing folder is logged
				// through the policy; the name is returned whether or not the folder exists.
				if ( !Directory.Exists( strFolderName ) )
				{
                    string strRetMess = "Directory not found: " + strFolderName;
					throw new DirectoryNotFoundException( strRetMess );
				}
			}
			catch ( DirectoryNotFoundException ex )
			{
				ExceptionPolicy.HandleException( ex, Constants.srIntegratorPolicyCons );
			}
			return strFolderName;
		}

		#endregion
	}
}
