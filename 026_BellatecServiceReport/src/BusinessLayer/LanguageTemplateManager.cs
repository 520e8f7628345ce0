/*
 * Loads the label strings of a base language and a target language into one in-memory table keyed
 * by label ID, so each label's base text and translated text sit side by side, and writes the
 * translated set back out as a label XML file. Setting BaseLanguage reloads every row from that
 * language's label file and, when a new language already has a name, reapplies it. Setting
 * NewLanguage fills the translation column from its own file, but only for label IDs that the base
 * file supplied. ExecutionMode reads user preferences to pick the suffix used when listing
 * languages.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Reflection;
using System.Xml;
using System.IO;

using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
	internal class LanguageTemplateManager
	{
		const string DEFAULT_LANGUAGE="English";
		const string DEFAULT_CODE="09";
		const string FILE_PREFIX="RPT_UTIL_LABEL_";

		
		//XML Node Names relevante to the Language template XML file
		const string XML_LABEL_ID="LabelID";
		const string XML_BASE_LANG_STRING="BaseString";
		const string XML_NEW_LANG_STRING="NewString";

		//XML File element name
		const string XML_ROOT_ELEM_NAME="STRINGS";
		
		//XML File attributes
		const string XML_ROOT_ELEM_ATTRIB_LANG="language";
		const string XML_ROOT_ELEM_ATTRIB_CODE="code";
		
		//Language Data Table
		const string DT_LANGUAGE="Language";

		private DataTable m_dtLanguage;
		private Language m_langBaseLanguage;
		private Language m_langNewLanguage;
		private NameValueList m_objAvailLangList;
		private NameValueList m_objAllLangList;

        
		public int ExecutionMode
		{
			set
			{
				Preferences tmpPreferences = Preferences.Instance;
				// Loads the preference file for the given mode and takes its language setting as
				// the suffix passed to the language-list lookups; the property has no getter.
				tmpPreferences.ReadPreferenceXML(Bellatec.ServiceReport.Utility.RegHelper.GetUserPreferenceFileName(value));
				strBaseLangSuffix = tmpPreferences.STWLanguage;
			}
		}

		/// <summary>
		/// Default suffix used by the language lists until ExecutionMode is set.
		/// </summary>
		string strBaseLangSuffix = "009";

		public LanguageTemplateManager ()
		{
			CreateLanguageTable();
		}

		/// <summary>
		/// The label ID column is the primary key so Rows.Find can look labels up by ID; a base
		/// file with two elements of the same name would make Rows.Add throw a constraint
		/// exception.
		/// </summary>
		void CreateLanguageTable()
		{
			this.m_dtLanguage = new DataTable(DT_LANGUAGE);
			this.m_dtLanguage.Columns.Add(XML_LABEL_ID,typeof(string));
			this.m_dtLanguage.Columns.Add(XML_BASE_LANG_STRING,typeof(string));
			this.m_dtLanguage.Columns.Add(XML_NEW_LANG_STRING,typeof(string));
			
			//set the label id column as primary key
			this.m_dtLanguage.PrimaryKey=
				new DataColumn[]{this.m_dtLanguage.Columns[0]};
		}

		public DataTable LanguageTable
		{
			get
			{
				return this.m_dtLanguage;
			}
		}	
		
		public Language BaseLanguage
		{
			get
			{
				return this.m_langBaseLanguage;
			}
			
			set
			{
				this.m_langBaseLanguage = value;
				
				//load the language template ito the Language Table 
				//corresponding to the base languge
				SetBaseLanguage();
			}
		}

		public Language NewLanguage
		{
			get
			{
				return this.m_langNewLanguage;
			}
			set
			{
				this.m_langNewLanguage=value;
				//set the new language
				SetNewLanguage();
			}
		}

		void SetBaseLanguage()
		{
            XmlDocument xdoc = new XmlDocument(); 

            xdoc.Load(LanguageManager.GetLabelFileName(m_langBaseLanguage.FileSuffix));
			
			// Clearing first keeps labels from a previously chosen base language from lingering in
			// the table.
			m_dtLanguage.Rows.Clear();
			//move the labels to the Data Table
			foreach(System.Xml.XmlNode node in xdoc.ChildNodes[0].ChildNodes)
			{
                       // Each child of the document's first node becomes one row: the element name
                       // is the label ID and its inner text is the base string.
                       DataRow aRow = this.m_dtLanguage.NewRow();
				aRow[XML_LABEL_ID]=node.Name;
				aRow[XML_BASE_LANG_STRING]=node.InnerText;
				this.m_dtLanguage.Rows.Add(aRow);
			}
			
			// Fresh rows have no translation yet, so the current new language is reapplied to fill
			// that column again.
			if(m_langNewLanguage.Name != null)
			{
				SetNewLanguage();
			}
		}

		void SetNewLanguage()
		{
			// When the new language has no template, the translation column is only blanked.
			if(LanguageManager.IsLanguageAvailable(m_langNewLanguage))
			{
                XmlDocument xdoc = new XmlDocument(); 

				xdoc.Load(LanguageManager.GetLabelFileName(m_langNewLanguage.FileSuffix));
				
				// Blanking before loading makes labels that are absent from the new file show as
				// empty rather than keep earlier values.
				foreach(DataRow aRow in m_dtLanguage.Rows)
				{
					if(aRow.RowState != DataRowState.Deleted)
						aRow[XML_NEW_LANG_STRING]="";
				}
				
				//move the labels to the Data Table
				for(int index=0;index < xdoc.ChildNodes[0].ChildNodes.Count;index++)
				{
					XmlNode node = xdoc.ChildNodes[0].ChildNodes[index];
					
					// Labels in the new file whose IDs are not in the base table are ignored.
					DataRow aRow = m_dtLanguage.Rows.Find(node.Name);
					if(aRow != null)
					{
						aRow[XML_NEW_LANG_STRING]=node.InnerText;
					}

				}
			}
			else
			{
				foreach(DataRow aRow in m_dtLanguage.Rows)
				{
					if(aRow.RowState != DataRowState.Deleted)
						aRow[XML_NEW_LANG_STRING]="";

				}
			}
		}

		public void SaveLanguageXML()
		{			
			//create an XMlDocument
			XmlDocument doc = new XmlDocument();

			//create the root element
			XmlElement RootElem=doc.CreateElement(XML_ROOT_ELEM_NAME);
			
			//create the language attribute
			XmlAttribute attrLanguage=doc.CreateAttribute(XML_ROOT_ELEM_ATTRIB_LANG);
			// The root element records the new language's name and code as attributes.
			attrLanguage.Value=m_langNewLanguage.Name;
			RootElem.Attributes.Append(attrLanguage);
			
			//create the code attribute
			attrLanguage=doc.CreateAttribute(XML_ROOT_ELEM_ATTRIB_CODE);
			attrLanguage.Value=m_langNewLanguage.Code;
			RootElem.Attributes.Append(attrLanguage);
			
			//append the Root element to the document
			doc.AppendChild(RootElem);
			XmlElement entryElem;
			//loop through the labels 
			foreach(DataRow entryRow in m_dtLanguage.Rows)
			{
				if(entryRow.RowState != DataRowState.Deleted)
				{
					//create the entry element with the label Id as 
					//the name of the element
					entryElem = doc.CreateElement(entryRow[XML_LABEL_ID].ToString());

					// An empty translation falls back to the base text; for example, a row with
					// NewString "" and BaseString "Date" is saved as "Date". A DBNull value also
					// yields "" from ToString, so it falls back too.
					entryElem.InnerText = entryRow[XML_NEW_LANG_STRING].ToString() != ""?
						entryRow[XML_NEW_LANG_STRING].ToString() : entryRow[XML_BASE_LANG_STRING].ToString();

					//append the entry element to the root element
					RootElem.AppendChild(entryElem);
				}
			}
			
			// Overwrites the label file that belongs to the new language's suffix.
			doc.Save(LanguageManager.GetLabelFileName(m_langNewLanguage.FileSuffix));

			m_objAvailLangList = LanguageManager.GetAvailableLanguageList(this.strBaseLangSuffix);
			m_objAllLangList= LanguageManager.GetAllLanguageList(this.strBaseLangSuffix);
		}

		public void DeleteLanguageTemplate()
		{
			// Deletes the file of BaseLanguage, not of NewLanguage, and only when that language is
			// not flagged as a base language. A missing file is skipped silently; a failed delete
			// is logged and rethrown with the message attached.
			if(!this.BaseLanguage.IsBaseLanguage)
			{
				string strFileName = LanguageManager.GetLabelFileName(this.BaseLanguage.FileSuffix);
				
				if (File.Exists(strFileName))
				{
					try
					{
						File.Delete(strFileName);
					}
					catch(Exception exc)
					{
						//////////////////////////////////log
                        ExceptionWriter.WriteToDBLog(1007,
                            3008,
                            MethodBase.GetCurrentMethod().Name, exc.Message); 

                        throw new Exception("Unable to delete Language Template.\n" + exc.Message);
					}
				}				
			}											
		}

		/// <summary>
		/// An unknown ID throws inside the try block, so the caller always receives the wrapping
		/// "Error in getting label string" exception, with the original exception as its inner
		/// exception.
		/// </summary>
		string GetLanguageLabel(string LabelID,bool IsBaseLanguageLabel)
		{
			try
			{
				DataRow aRow = m_dtLanguage.Rows.Find(LabelID);
                
				if(aRow != null)
				{
					if(IsBaseLanguageLabel)
					{
						return aRow[XML_BASE_LANG_STRING].ToString();
					}
					else
					{
						return aRow[XML_NEW_LANG_STRING].ToString();
					}
				
				}
                
				throw new Exception("Label string not found: " + LabelID + " Module" + this.ToString());
			}
			catch(Exception e)
			{
			
				////////////////////////log
                ExceptionWriter.WriteToDBLog(1007,
                    3008,
                    MethodBase.GetCurrentMethod().Name, e.Message);

                throw new Exception("Error in getting label string",e);
			}
		}

		public NameValueList AvailableLanguageList
		{
			get
			{
				// Every read queries LanguageManager again; the field only keeps the last result.
				m_objAvailLangList = LanguageManager.GetAvailableLanguageList(this.strBaseLangSuffix);
				return m_objAvailLangList;
			}
		}
		
		public NameValueList AllLanguageList
		{
			get
			{
				// As with the available list, each read rebuilds the list using the current
				// suffix.
				m_objAllLangList= LanguageManager.GetAllLanguageList(this.strBaseLangSuffix);
				return m_objAllLangList;
			}
		}

	}
}
