/*
 * Loads a language-specific XML caption table and looks up display strings by caption ID, mainly
 * for message boxes. The constructor reads the install and language-file folders from a
 * LocalMachine registry key, takes the current culture's two-letter language code, and loads the
 * matching file into a static DataSet. RetrieveCaption searches the child rows of the table's
 * first language row for the requested caption. Both ShowMessage overloads use it for the message
 * body and for the title. Failures are logged and become null, an empty string or
 * DialogResult.None.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Reflection;
using System.Data;
using Microsoft.Win32;
using System.Globalization;

namespace TechnicalAnalysis
{
    public class TALanguage
    {
        private String strLocation = "";
        private String strLangID = "en";
        private String strLangXMLLoc = "";
        private String strLangXMLPath = "";
        /// <summary>
        /// Static, so each new TALanguage replaces the table that every instance reads; it is null
        /// when loading failed.
        /// </summary>
        private static DataSet dsTALangXML = null;
        private static String strLangeName = "";
        private Microsoft.Win32.RegistryKey regTA;

        /// <summary>
        /// return a language code which consists of two letter.
        /// it is equal to the TwoLetterISOLanguageName.
        /// </summary>
        /// <returns></returns>
        public string GetLanguageCode()
        {
            return strLangID;
        }

        public TALanguage()
        {
            // The registry key must exist: if OpenSubKey returns null, the next GetValue call
            // throws out of the constructor.
            regTA = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(TACommon.strTARegGen);
            strLocation = Convert.ToString(regTA.GetValue(TACommon.strTARegLoc));
            strLangXMLLoc = Convert.ToString(regTA.GetValue(TACommon.strTARegLangLoc));

            // Taken from the current culture, for example "en" or "de", and used to build the
            // language file name.
            strLangID = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName;
            dsTALangXML = ReadLanguageXML();
        }

        /// <summary>
        /// this is to read the XML file which is language dependent.
        /// </summary>
        private DataSet ReadLanguageXML()
        {
            try
            {
                // The file name is the prefix, then the language code, then the XML extension, so
                // code "de" gives prefix + "de" + extension.
                StringBuilder strBuildBuffer = new StringBuilder(TACommon.strTALangFilePreStr);
                strBuildBuffer.Append(strLangID).Append(TACommon.strXMLExt);
                string strLangXML = strBuildBuffer.ToString();

                ExceptionWriter.WriteToLog(1003, 3005, MethodBase.GetCurrentMethod().Name, "OS Language: " + strLangID);

                strLangXMLPath = strLangXMLLoc + Path.DirectorySeparatorChar + strLangXML;  
                ExceptionWriter.WriteToLog(1003, 3005, MethodBase.GetCurrentMethod().Name, "XML Language Filepath: " + strLangXMLPath);
                // Falls back to the English file; if that file is also missing, ReadXml throws and
                // the catch returns null.
                if (!File.Exists(strLangXMLPath))
                {
                    ExceptionWriter.WriteToLog(1003, 3005, MethodBase.GetCurrentMethod().Name, "Cannot locate: " + strLangXMLPath);

                    // if there's no language file for current culture, use english file.
                    strLangXMLPath = strLangXMLLoc + Path.DirectorySeparatorChar + TACommon.strTAEngLangFile;
                }
                
                DataSet dsTALangXML = new DataSet();
                dsTALangXML.ReadXml(strLangXMLPath);

                return dsTALangXML;
            }
            catch (Exception e)
            {
                // A null result makes every later RetrieveCaption call end in its catch and return
                // "".
                ExceptionWriter.WriteToLog(1003, 3006, MethodBase.GetCurrentMethod().Name, e.Message);

                return null;
            }
        }

        /// <summary>
        /// look up the resource string according to each language.
        /// </summary>
        /// <param name="strCaptionID">ex) label = "TA"</param>
        /// <returns></returns>
        public string RetrieveCaption(string strCaptionID)
        {
            string strResult = "";

            try
            {
                DataTable myTable = new DataTable();
                myTable = dsTALangXML.Tables[TACommonDBString.strTblLang];
                // The language name always comes from the first row of the language table,
                // whatever the culture.
                strLangeName = myTable.Rows[0][TACommonDBString.strFldName].ToString();

                DataRelation myRelation = myTable.ChildRelations[0];
                DataRow[] rows = myTable.Select(TACommonDBString.strDBSelectname + strLangeName + TACommon.strEndQuote);
                // Needs at least one row to match the name filter; otherwise rows[0] throws and
                // the caption is "".
                DataRow[] Childrows = rows[0].GetChildRows(myRelation);

                if (strCaptionID.StartsWith(TACommon.strTALangPreStr))
                {
                    // Removes the first three characters, which assumes the prefix is exactly
                    // three characters long.
                    strCaptionID = strCaptionID.Remove(0, 3);

                  int RowCount = Childrows.Length;
                  for (int i = 0; i < RowCount; i++)
                    {
                        // Equals compares the stored column value with the ID string. If no row
                        // matches, the result stays "".
                        if (Childrows[i][TACommonDBString.strFldNumber].Equals(strCaptionID))
                        {
                            strResult = Childrows[i][TACommonDBString.strFldCapText].ToString();
                            break;
                        }
                    } 
                }
                else // if there's no caption ID.
                {
                    // IDs without the prefix are returned unchanged, so callers can pass literal
                    // text.
                    strResult = strCaptionID;
                }
                return strResult;
            }
            catch (Exception e)
            {
                // Any lookup failure, such as a null DataSet, a missing table or an empty result,
                // is logged and yields "".
                ExceptionWriter.WriteToLog(1003, 3006, MethodBase.GetCurrentMethod().Name, e.Message);
                strResult = "";
                return strResult;
            }
        }
        
        /// <summary>
        /// to display messages
        /// </summary>
        /// <param name="CaptionID"></param>
        /// <param name="MBButtons"></param>
        /// <returns></returns>
        public DialogResult ShowMessage(string CaptionID, MessageBoxButtons MBButtons)
        {
            try
            {
                // Both texts go through RetrieveCaption, which catches its own errors, so this
                // catch handles only failures of MessageBox.Show.
                DialogResult result = MessageBox.Show(RetrieveCaption(CaptionID),RetrieveCaption(TACommonLangString.strTA), MBButtons);
                return result;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToLog(1003, 3003, MethodBase.GetCurrentMethod().Name, e.Message);
                // DialogResult.None tells the caller the box could not be shown.
                return DialogResult.None;
            }
        }

        /// <summary>
        /// to display messages
        /// </summary>
        /// <param name="CaptionID"></param>
        /// <returns></returns>
        public DialogResult ShowMessage(string CaptionID)
        {
            try
            {
                // Same as the overload above, but MessageBox.Show uses its default OK button.
                DialogResult result = MessageBox.Show(RetrieveCaption(CaptionID), RetrieveCaption(TACommonLangString.strTA));
                return result;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToLog(1003, 3003, MethodBase.GetCurrentMethod().Name, e.Message);
                return DialogResult.None;
            }
        }
    }
}
