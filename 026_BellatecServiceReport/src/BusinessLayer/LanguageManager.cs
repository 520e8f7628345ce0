/*
 * Loads label translations and language lists from XML files whose folders come from the registry
 * helper, and serves label lookups through static state shared by the whole program. Two label
 * tables are kept, current and base, each keyed by label ID and filled from the child elements of
 * its file's root; the static constructor asks both to load suffix 0009 before first use. Lookups
 * return the label ID itself when nothing is loaded or the ID is not found. A third table, rebuilt
 * by each list request, holds the languages named in a language name file and records whether
 * their files exist.
 */
using System;
using System.IO;
using System.Xml;
using System.Data;
using System.Windows.Forms;

using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Describes one language; FileSuffix is the part used to build its file names and the key
    /// looked up by IsLanguageAvailable.
    /// </summary>
    internal struct Language
    {
        public string Name;
        public string Code;
        public string FileSuffix;
        public bool   IsBaseLanguage;

        public Language(string name, string code, string fileSuffix, bool isBaseLanguage)
        {
            this.Name           = name;
            this.Code           = code;
            this.FileSuffix     = fileSuffix;
            this.IsBaseLanguage = isBaseLanguage;
        }
    }

    internal class LanguageManager
    {
        #region "Declaration"
        
        /// <summary>
        /// Each prefix plus a suffix and ".xml" names one kind of file: the label file, the
        /// language name file and the base language file.
        /// </summary>
        const string LANG_LABEL_FILE_PREFIX = "SERVICE_REPORT_LABEL_";
        const string LANG_NAME_FILE_PREFIX  = "SERVICE_REPORT_LANG_NAME_";
        const string LANG_FILE_PREFIX       = "SERVICE_REPORT_LANG_";

        //current language XML elements
        const string XML_LABEL_ID           = "LabelID";
        const string XML_LABEL_STRING       = "Label";
        const string XML_ROOT_ELEM_NAME     = "STRINGS";
        const string XML_ROOT_ELEM_ATTRIB_LANG  = "language";
        const string XML_ROOT_ELEM_ATTRIB_CODE  = "code";

        //all languages XML elements
        const string XML_LANG_ID        = "LanguageID";
        const string XML_LANG_NAME      = "LanguageName";
        const string XML_LANG_CODE      = "Code";
        const string XML_LANG_BASE      = "IsBase";
        const string XML_LANG_AVAILABLE = "IsAvailable";

        //Language DataTable Table Names
        const string DT_BASE_LANGUAGE   = "BaseLanguage";
        const string DT_ALL_LANGUAGES   = "AllLanguages";
        const string DT_CURRENT_LANGUAGE = "CurrentLanguage";

        const string XML_FILTER_TRUE    = " = true ";
        
        /// <summary>
        /// Static, so every caller in the process sees the same current and base language and the
        /// same tables.
        /// </summary>
        static DataTable m_dtCurrentLanguage;
        static Language m_langCurrentLanguage;

        static DataTable m_dtBaseLanguage;
        static Language m_langBaseLanguage;
        static DataTable m_dtAllLanguages;

        
        #endregion

        //Load default language 
        static LanguageManager()
        {
            // Both calls run once before any member is used; an exception thrown from them makes
            // the type unusable for the rest of the process.
            SetCurrentLanguage("0009");
            SetBaseLanguage("0009");
        }

        #region "Current Language Methods/Propsoition"
        /// <summary>
        /// Create a table to hold the Current Language
        /// </summary>
        private static void CreateCurrentLanguageTable()
        {
            m_dtCurrentLanguage = new DataTable(DT_CURRENT_LANGUAGE);
            m_dtCurrentLanguage.Columns.Add(XML_LABEL_ID, typeof(string));
            m_dtCurrentLanguage.Columns.Add(XML_LABEL_STRING, typeof(string));
            m_dtCurrentLanguage.PrimaryKey = new DataColumn[1] { m_dtCurrentLanguage.Columns[0] };
        }

        static public Language CurrentLanguage
        {
            get { return m_langCurrentLanguage; }
        }

        /// <summary>
        /// Defualt langauge to address the user
        /// </summary>
        /// <param name="FileSuffix"></param>
        static public void SetCurrentLanguage(string FileSuffix)
        {
            //Only if we are changing the language, update the language
            if (m_langCurrentLanguage.FileSuffix != FileSuffix)
            {
                // The default struct has a null FileSuffix, so the first call always loads; later
                // calls with the same suffix do nothing, even if the file has changed.
                CreateCurrentLanguageTable();

                XmlDocument xmlDocLangLabels = new XmlDocument();
                // Clearing the resolver stops Load from fetching external resources such as DTDs
                // referenced by the file.
                xmlDocLangLabels.XmlResolver = null;

                {
                    // There is no existence check here, so a missing file makes Load throw to the
                    // caller after the label table has already been replaced by an empty one.
                    xmlDocLangLabels.Load(GetLabelFileName(FileSuffix));
                }

                //Copy the language information
                m_langCurrentLanguage.Name = xmlDocLangLabels.DocumentElement.Attributes[XML_ROOT_ELEM_ATTRIB_LANG].Value;
                // The root element must carry both the language and code attributes; a missing one
                // makes the indexer return null and this access throw.
                m_langCurrentLanguage.Code = xmlDocLangLabels.DocumentElement.Attributes[XML_ROOT_ELEM_ATTRIB_CODE].Value;
                m_langCurrentLanguage.FileSuffix = FileSuffix;
                m_langCurrentLanguage.IsBaseLanguage = true;
                //Copy new translations
                m_dtCurrentLanguage.Rows.Clear();
                DataRow dr;
                // Each child element's tag name becomes the label ID; other nodes are skipped and a
                // repeated tag keeps its first occurrence.
                foreach (XmlNode node in xmlDocLangLabels.DocumentElement.ChildNodes)
                {
                    if (node.NodeType != XmlNodeType.Element || m_dtCurrentLanguage.Rows.Find(node.Name) != null)
                    {
                        continue;
                    }
                    dr = m_dtCurrentLanguage.NewRow();
                    dr[XML_LABEL_ID] = node.Name;
                    dr[XML_LABEL_STRING] = node.InnerText;
                    m_dtCurrentLanguage.Rows.Add(dr);
                }
            }
        }

        /// <summary>
        /// Get the string for the current language
        /// </summary>
        /// <param name="LabelID"></param>
        /// <returns></returns>
        static public string GetCurrentLanguageLabel(string LabelID)
        {
            // Name is null until a label file has loaded, and until then the ID itself is returned
            // unchanged.
            if (m_langCurrentLanguage.Name == null)
                return LabelID;

            try
            {
                DataRow dr = m_dtCurrentLanguage.Rows.Find(LabelID);

                if (dr != null)
                {
                    return dr[XML_LABEL_STRING].ToString();
                }
                else
                {
                    // A missing label is thrown only to reach the catch, which logs it and returns
                    // the ID, so "str-OTIREGULAR" with no entry comes back as "str-OTIREGULAR".
                    throw new Exception("Label string not found: " + LabelID);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BASE_CLASSES,
                    ErrorLevel.ERROR,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, 
                    ex.Message);
                return LabelID;
            }
        }

        #endregion

        #region "Base Language Methods/Propsoition"

        /// <summary>
        /// Create a table to hold the Base Language
        /// </summary>
        private static void CreateBaseLanguageTable()
        {
            m_dtBaseLanguage = new DataTable(DT_BASE_LANGUAGE);
            m_dtBaseLanguage.Columns.Add(XML_LABEL_ID, typeof(string));
            m_dtBaseLanguage.Columns.Add(XML_LABEL_STRING, typeof(string));
            m_dtBaseLanguage.PrimaryKey = new DataColumn[1] { m_dtBaseLanguage.Columns[0] };
        }

        /// <summary>
        /// Returns the current Base Language - Read-Only
        /// </summary>
        static public Language BaseLanguage
        {
            get { return m_langBaseLanguage; }
        }

        /// <summary>
        /// Defualt langauge to address the user
        /// </summary>
        /// <param name="FileSuffix"></param>
        static public void SetBaseLanguage(string FileSuffix)
        {
            //Only if we are changing the language, update the language
            if (m_langBaseLanguage.FileSuffix != FileSuffix)
            {
                // Base labels come from the language folder with their own prefix; if that file
                // does not exist the call returns and the previous base language stays in place.
                string strFileName = GetLanguageFileName(FileSuffix);
                if (!File.Exists(strFileName))
                    return;
                
                CreateBaseLanguageTable();

                XmlDocument xmlDocLangLabels = new XmlDocument();
                xmlDocLangLabels.XmlResolver = null;
                xmlDocLangLabels.Load(strFileName);

                //Copy the language information
                m_langBaseLanguage.Name = xmlDocLangLabels.DocumentElement.Attributes[XML_ROOT_ELEM_ATTRIB_LANG].Value;
                m_langBaseLanguage.Code = xmlDocLangLabels.DocumentElement.Attributes[XML_ROOT_ELEM_ATTRIB_CODE].Value;
                m_langBaseLanguage.FileSuffix = FileSuffix;
                m_langBaseLanguage.IsBaseLanguage = true;
                //Copy new translations
                m_dtBaseLanguage.Rows.Clear();
                DataRow dr;
                // Fills the base table the same way as the current language table.
                foreach (XmlNode node in xmlDocLangLabels.DocumentElement.ChildNodes)
                {
                    if (node.NodeType != XmlNodeType.Element || m_dtBaseLanguage.Rows.Find(node.Name) != null)
                    {
                        continue;
                    }
                    dr = m_dtBaseLanguage.NewRow();
                    dr[XML_LABEL_ID] = node.Name;
                    dr[XML_LABEL_STRING] = node.InnerText;
                    m_dtBaseLanguage.Rows.Add(dr);
                }
            }
        }

        /// <summary>
        /// Get the string for the base language
        /// </summary>
        /// <param name="LabelID"></param>
        /// <returns></returns>
        static public string GetBaseLanguageLabel(string LabelID)
        {
            // Same fallbacks as GetCurrentLanguageLabel, against the base table.
            if (m_langBaseLanguage.Name == null)
                return LabelID;

            try
            {
                DataRow dr = m_dtBaseLanguage.Rows.Find(LabelID);

                if (dr != null)
                {
                    return dr[XML_LABEL_STRING].ToString();
                }
                else
                {
                    throw new Exception("Label string not found: " + LabelID);
                }
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToDBLog(
                    Modules.BASE_CLASSES,
                    ErrorLevel.ERROR,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, 
                    ex.Message);
                return LabelID;
            }
        }
        #endregion

        #region "All Languages Methods/Propsoition"
        /// <summary>
        /// Create a table to hold all the Languages
        /// </summary>
        private static void CreateAllLanguageTable()
        {
            m_dtAllLanguages = new DataTable(DT_ALL_LANGUAGES);
            m_dtAllLanguages.Columns.Add(XML_LANG_ID, typeof(string));
            m_dtAllLanguages.Columns.Add(XML_LANG_NAME, typeof(string));
            m_dtAllLanguages.Columns.Add(XML_LANG_CODE, typeof(string));
            m_dtAllLanguages.Columns.Add(XML_LANG_BASE, typeof(bool));
            m_dtAllLanguages.Columns.Add(XML_LANG_AVAILABLE, typeof(bool));
            m_dtAllLanguages.PrimaryKey = new DataColumn[1] { m_dtAllLanguages.Columns[0] };

        }
        /// <summary>
        /// Create the Language table from the Languages Resource File
        /// </summary>
        private static void SetAllLanguagesList(string strBaseLangFileSuffix)
        {
            // The table is built on first use and then cleared and refilled on each call, so it
            // reflects the last name file read.
            if (m_dtAllLanguages == null)
            {
                CreateAllLanguageTable();
            }

            m_dtAllLanguages.Clear();

            {
                XmlDocument xmlDocLangNames = new XmlDocument();
                xmlDocLangNames.XmlResolver = null;
                // Loads the name file for the given suffix; a missing file makes Load throw.
                xmlDocLangNames.Load(GetLangNameFileName(strBaseLangFileSuffix));

                m_dtAllLanguages.Rows.Clear();
                DataRow dr;
                foreach (XmlNode node in xmlDocLangNames.DocumentElement.ChildNodes)
                {
                    //All langs
                    dr = m_dtAllLanguages.NewRow();
                    // The ID is the tag name from its fifth character on and the code from its
                    // seventh: a tag "abcdefghij" gives ID "efghij" and code "ghij". A name
                    // shorter than six characters throws here, and two tags with the same ID break
                    // the primary key.
                    dr[XML_LANG_ID] = node.Name.Substring(4);
                    dr[XML_LANG_NAME] = node.InnerText;
                    dr[XML_LANG_CODE] = node.Name.Substring(6);
                    // IsBase is true when a name file exists for this ID, IsAvailable when a label
                    // file exists for it.
                    dr[XML_LANG_BASE] = File.Exists(GetLangNameFileName(node.Name.Substring(4)));
                    dr[XML_LANG_AVAILABLE] = File.Exists(GetLabelFileName(node.Name.Substring(4)));
                    m_dtAllLanguages.Rows.Add(dr);
                }
            }
        }

        /// <summary>
        /// Get the list of available languages
        /// </summary>
        /// <returns></returns>
        static public NameValueList GetAvailableLanguageList(string strBaseLangFileSuffix)
        {
            // Rebuilds the language table on every call.
            SetAllLanguagesList(strBaseLangFileSuffix);

            NameValueList LangList = new NameValueList();
            DataView dv = m_dtAllLanguages.DefaultView;
            // Keeps only languages with a label file, sorted by name; this filter stays on the
            // shared default view until another list call changes it.
            dv.RowFilter = XML_LANG_AVAILABLE + XML_FILTER_TRUE;
            dv.Sort = XML_LANG_NAME;
            for(int i=0; i < dv.Count; i ++)
            {
                // The ID becomes the FileSuffix of each Language, which is the form
                // SetCurrentLanguage takes.
                Language LangInfo = new Language(
                    dv[i][XML_LANG_NAME].ToString(),
                    dv[i][XML_LANG_CODE].ToString(),
                    dv[i][XML_LANG_ID].ToString(),
                    (bool)dv[i][XML_LANG_BASE]);

                LangList.Add(
                    new NameValuePair(LangInfo.Name, LangInfo)
                    );
            }
            return LangList;
        }

        static public NameValueList GetAllLanguageList(string strBaseLangFileSuffix)
        {
            SetAllLanguagesList(strBaseLangFileSuffix);
            
            NameValueList LangList = new NameValueList();
            DataView dv = m_dtAllLanguages.DefaultView;
            // Clears any filter left by GetAvailableLanguageList so every listed language is
            // returned.
            dv.RowFilter = "";
            dv.Sort = XML_LANG_NAME;
            for (int i = 0; i < dv.Count; i++)
            {
                Language LangInfo = new Language(
                    dv[i][XML_LANG_NAME].ToString(),
                    dv[i][XML_LANG_CODE].ToString(),
                    dv[i][XML_LANG_ID].ToString(),
                    (bool)dv[i][XML_LANG_BASE]);

                LangList.Add(
                    new NameValuePair(LangInfo.Name, LangInfo)
                    );
            }
            return LangList;
        }

        static public bool IsLanguageAvailable(Language language)
        {
            // Looks the suffix up in the table built by the last list call; before any list call
            // that table is null and this throws. An unknown suffix gives false.
            DataRow dr = m_dtAllLanguages.Rows.Find(language.FileSuffix);

            if (dr != null)
                return (bool)dr[XML_LANG_AVAILABLE];
            
            

            return false;
        }
        #endregion

        #region "File Access Methods/Propsoition"
        /// <summary>
        /// Returns the file name with the complete path
        /// </summary>
        /// <param name="FileSuffix"></param>
        /// <returns></returns>
        static public string GetLabelFileName(string FileSuffix)
        {
            // The folder must exist, otherwise DirectoryNotFoundException is thrown; the file
            // itself is not checked.
            string strLangLabelPath = RegHelper.GetLanguageLabelPath();

            if (!Directory.Exists(strLangLabelPath))
            {
                throw new DirectoryNotFoundException(strLangLabelPath  + " is not a valid path");
            }

            //Add "\\" if it is not there
            if (!strLangLabelPath.EndsWith("\\"))
            {
                strLangLabelPath += "\\";
            }

            // Example: folder "D:\Labels" and suffix "0009" give
            // "D:\Labels\SERVICE_REPORT_LABEL_0009.xml".
            string strLabelFilePath = strLangLabelPath + LANG_LABEL_FILE_PREFIX + FileSuffix + ".xml";

            return strLabelFilePath;
        }
        
        /// <summary>
        /// Returns the language file name with the complete path
        /// </summary>
        /// <param name="FileSuffix"></param>
        /// <returns></returns>
        static public string GetLanguageFileName(string FileSuffix)
        {
            // Same rules as GetLabelFileName, using the language folder and the
            // SERVICE_REPORT_LANG_ prefix.
            string strLangPath = RegHelper.GetLanguagePath();

            if (!Directory.Exists(strLangPath))
            {
                throw new DirectoryNotFoundException(strLangPath + " is not a valid path");
            }

            //Add "\\" if it is not there
            if (!strLangPath.EndsWith("\\"))
            {
                strLangPath += "\\";
            }

            string strLangFilePath = strLangPath + LANG_FILE_PREFIX + FileSuffix + ".xml";

            return strLangFilePath;
        }


        /// <summary>
        /// Returns the language name file with the complete path
        /// </summary>
        /// <param name="FileSuffix"></param>
        /// <returns></returns>
        static public string GetLangNameFileName(string FileSuffix)
        {
            // Same rules again, with the language name folder and the SERVICE_REPORT_LANG_NAME_
            // prefix.
            string strLangPath = RegHelper.GetLangNamePath();

            if (!Directory.Exists(strLangPath))
            {
                throw new DirectoryNotFoundException(strLangPath + " is not a valid path");
            }

            //Add "\\" if it is not there
            if (!strLangPath.EndsWith("\\"))
            {
                strLangPath += "\\";
            }

            string strLangNameFilePath = strLangPath + LANG_NAME_FILE_PREFIX + FileSuffix + ".xml";

            return strLangNameFilePath;
        }

        #endregion
    }//end of class LanguageManager
}//end of namespace Bellatec.ServiceReport.BusinessLayer
