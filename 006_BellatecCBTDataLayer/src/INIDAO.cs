using System;
using System.IO;
using Bellatec.CBT.ExceptionManagement;
using Bellatec.CBT.Common;

namespace Bellatec.CBT.DataLayer
{
    /// <summary>
    /// Ini File functions
    /// </summary>
    class INIDAO
    {
        #region Constants

        /// <summary>
        /// Section names are stored without brackets; callers wrap them in m_OpeningBracket and
        /// m_ClosingBracket, so the match is against the whole "[PATHS]" line.
        /// </summary>
        public const String m_PATHS = "PATHS";
        public const String m_DataLocationsList = "data.locations.list";
        public const String m_spacereq = "spacereq";
        public const String m_version = "version";
        public const String m_minsw = "minsw";
        public const String m_currdata = "currdata";
        public const char m_OpeningBracket = '[';
        public const char m_ClosingBracket = ']';

        #endregion

        /// <summary>
        /// Method to return SIS data locations
        /// </summary>
        /// <returns></returns>
        public String[] GetSISDataLocations()
        {
            Boolean isFailure = false;
            // Locations are joined with ';' in the INI value, e.g. "C:\a;D:\b" becomes two
            // entries. An empty segment from a trailing ';' is kept as an empty string.
            char[] splitSIS = ";".ToCharArray();

            //get the config file path
            String strJoinedLocations = String.Empty;
            // Throws if the registry path does not point to an existing file, so the value lookup
            // below never sees a missing file.
            String strConfigFilePath = GetSISConfigFilePath();
            strJoinedLocations = GetValueFromINIFile(m_OpeningBracket + m_PATHS + m_ClosingBracket, m_DataLocationsList, strConfigFilePath);
            
            //throw an exception if data location is not found.
            if (strJoinedLocations == null)
            {
                isFailure = true;
            }
            else if (strJoinedLocations.Trim() == String.Empty)
            {
                isFailure = true;
            }

            // A missing key and a value of only whitespace are treated alike and both raise
            // CBTMsgException instead of returning an empty array.
            if (isFailure)
            {
                throw new CBTMsgException(String.Format("SIS Data Location not included in {0}", strConfigFilePath));
            }

            // At this point there is one or more path need to parse the strings and set an array.
            return strJoinedLocations.Split(splitSIS);

        }

        /// <summary>
        /// Method to get the SIS config file path
        /// </summary>
        /// <returns></returns>
        public String GetSISConfigFilePath()
        {
            // The registry value names the config file itself, not a folder.
            String strSISConfigFilePath = CBTCommon.GetRegistryValue("SOFTWARE\\Bellatec Inc.\\SIS\\Paths", "Path.to.config");

            if (File.Exists(strSISConfigFilePath))
            {
                return strSISConfigFilePath;
            }

            throw new CBTMsgException(String.Format("SIS Config file {0} not found", strSISConfigFilePath));
        }

        /// <summary>
        /// Method to get the CBTData file path
        /// </summary>
        /// <returns></returns>
        private String GetCBTDataFilePath()
        {
            String strSISDataUNCPath = CBTCommon.GetSISDVDAppFilesUNCPath();
            // The INI sits under the DVD app-files share. This is not the same share the database
            // path in DBDAO is built from.
            String strCBTDataFilePath = strSISDataUNCPath + "\\cbt\\cbtdata.ini";

            if (File.Exists(strCBTDataFilePath))
            {
                return strCBTDataFilePath;
            }
            
            // Every version and space lookup goes through here, so a missing cbtdata.ini stops all
            // of them with this message.
            throw new CBTMsgException(String.Format("CBTData.ini file not found. Please copy this file to {0} folder and then restart CBT.", strCBTDataFilePath));
        }

        /// <summary>
        /// Method that returns the space required for CBT data
        /// </summary>
        /// <param name="lngBytesPerCluster"></param>
        /// <returns></returns>
        public Int64 GetSpaceReqdForCBTData(long lngBytesPerCluster)
        {
            String sectionValue = String.Empty;
            // The key is the cluster size written as a decimal string, e.g. 4096 looks up "4096="
            // under [spacereq].
            sectionValue = GetValueFromINIFile(m_OpeningBracket + m_spacereq + m_ClosingBracket, lngBytesPerCluster.ToString(), GetCBTDataFilePath());

            // A missing key gives 0 rather than an error. A non-numeric value makes
            // Convert.ToInt64 throw FormatException.
            if (sectionValue != null)
            {
                return Convert.ToInt64(sectionValue);
            }
            
            return 0;
        }

        /// <summary>
        /// Method that returns the Minimum Data version for CBT
        /// </summary>
        /// <returns></returns>
        public String GetMinimumDataVersion()
        {
            return GetValueFromINIFile(m_OpeningBracket + m_version + m_ClosingBracket, m_minsw, GetCBTDataFilePath());
        }

        /// <summary>
        /// Method that returns the current data version for CBT
        /// </summary>
        /// <returns></returns>
        public String GetCurrentDataVersion()
        {
            return GetValueFromINIFile(m_OpeningBracket + m_version + m_ClosingBracket, m_currdata, GetCBTDataFilePath());
        }

        /// <summary>
        /// Method to get the value from ini file
        /// </summary>
        /// <param name="strSection"></param>
        /// <param name="strKey"></param>
        /// <param name="strINIFilePath"></param>
        /// <returns></returns>
        private String GetValueFromINIFile(String strSection, String strKey, String strINIFilePath)
        {
            // Stays null when the file, the section or the key is missing, or when the key has an
            // empty value. Callers cannot tell these cases apart.
            String strRetVal = null;

            if (!File.Exists(strINIFilePath))
                return null;

            StreamReader oreader = new StreamReader(strINIFilePath);

            String strLine = oreader.ReadLine();

            while (strLine != null)
            {
                //find the [*****] set pattern
                if ((strLine.IndexOf(m_OpeningBracket) != -1) && (strLine.IndexOf(m_ClosingBracket) != -1))
                {
                    //Found a set.strLine holds the set name
                    String strSectionName = strLine;

                    //Now find out the key [request.path]
                    if (strSectionName == strSection)
                    {
                        //find the string key. 
                        strLine = oreader.ReadLine();
                        while (strLine != null)
                        {
                            //now find pattern = 
                            String[] arrWords = strLine.Split(new char[] { '=' });
                            // Keys must match exactly, with no spaces around '='. Only the text
                            // between the first and second '=' is returned, so "a=b=c" yields "b".
                            if (arrWords[0] == strKey)
                            {
                                // A line with no '=' gives a one-element array, and arrWords[1]
                                // would throw. This is only reached when that line's first field
                                // equals the key.
                                if (arrWords[1] == String.Empty)
                                {
                                    // Both branches leave strLine on the matched key line, so the
                                    // outer loop resumes scanning from the line after it.
                                    break;
                                }
                                else
                                {
                                    strRetVal = arrWords[1];
                                    break;
                                }
                            }
                            else
                            {
                                strLine = oreader.ReadLine();
                                //next set start found, break out
                                if ((strLine != null) && (strLine.IndexOf(m_OpeningBracket) != -1) && (strLine.IndexOf(m_ClosingBracket) != -1))
                                    break;
                            }
                        }
                    }

                }
                // The first matching section wins; later duplicates of the section are never read.
                if (strRetVal != null)
                    break;
                strLine = oreader.ReadLine();
            }
            //Close the file
            oreader.Close();

            return strRetVal;
        }

        /// <summary>
        /// This overload returns the whole line that follows a matching header. It does not parse
        /// key=value pairs.
        /// </summary>
        private String GetValueFromINIFile(String strKey, String strINIFilePath)
        {
            String strRetVal = null;

            if (!File.Exists(strINIFilePath))
                return null;

            StreamReader oreader = new StreamReader(strINIFilePath);

            String strLine = oreader.ReadLine();

            while (strLine != null)
            {
                //find the [*****] set pattern
                if ((strLine.IndexOf(m_OpeningBracket) != -1) && (strLine.IndexOf(m_ClosingBracket) != -1))
                {
                    //Found a set.strLine holds the set name
                    String strSectionName = strLine;
                    // This read happens before the compare, so the line after every header is
                    // consumed. A header directly after another header is skipped.
                    strLine = oreader.ReadLine();

                    //Now find out the key [request.path]
                    if (strSectionName == strKey)
                    {
                        strRetVal = strLine;
                        break;
                    }
                }

                strLine = oreader.ReadLine();
            }
            //Close the file
            oreader.Close();

            return strRetVal;
        }
    }
}
