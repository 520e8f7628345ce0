using System.IO;
using System.Security;
using Microsoft.Win32;
using System.Security.Permissions;
using Bellatec.CBT.ExceptionManagement;
using System;
using System.Collections.Generic;

namespace Bellatec.CBT.Common
{
    /// <summary>
    /// This class contains common methods used within CBT.
    /// </summary>
    public static class CBTCommon
    {
        /// <summary>
        /// Gets the current CBT execution mode.
        /// </summary>
        /// <returns>Returns the current execution mode (DVD or Network mode).</returns>
        public static CBTMode GetCurrentExecutionMode()
        {
            // Web and unset both fall back to DVD, so mode-dependent lookups such as
            // GetSISAppFilesUNCPath take the DVD branch for them.
            if (CBTProperties.CurrentExecutionMode == CBTMode.web || CBTProperties.CurrentExecutionMode == 0)
            {
                return CBTMode.dvd;
            }

            return CBTProperties.CurrentExecutionMode;
        }

        /// <summary>
        /// Gets the SISWeb URL.
        /// </summary>
        /// <returns></returns>
        public static string GetSISWebURL()
        {
            if (CBTProperties.SISWebURL != string.Empty)
            {
                return CBTProperties.SISWebURL;
            }

            throw new CBTMsgException(CBTMessages.SISWebURLNotFound);
        }

        /// <summary>
        /// Gets the CBT Web URL.
        /// </summary>
        /// <returns></returns>
        public static string GetCBTWebURL()
        {
            if (CBTProperties.CBTWebURL != string.Empty)
            {
                return CBTProperties.CBTWebURL;
            }

            throw new CBTMsgException(CBTMessages.CBTWebURLNotFound);
        }

        /// <summary>
        /// Gets the CBT Network data path in UNC format.
        /// </summary>
        /// <returns></returns>
        public static string GetCBTNetworkDataUNCPath()
        {
            // The folder must exist at call time, so an unreachable share raises the same message
            // as an empty setting.
            if (CBTProperties.CBTNetworkDataUNCPath != string.Empty && Directory.Exists(CBTProperties.CBTNetworkDataUNCPath))
            {
                string strNetworkDataPath = RemoveSlashAtEndOfPath(CBTProperties.CBTNetworkDataUNCPath);
                return strNetworkDataPath;
            }

            throw new CBTMsgException(CBTMessages.CBTNetworkDataPathNotFound);
        }

        /// <summary>
        /// Gets the SISWEB URL for network mode.
        /// </summary>
        /// <returns></returns>
        public static string GetSISNetworkURL()
        {
            if (CBTProperties.SISNetworkURL != string.Empty)
            {
                string strNetworkURL = RemoveSlashAtEndOfPath(CBTProperties.SISNetworkURL);
                return strNetworkURL;
            }

            throw new CBTMsgException(CBTMessages.SISNetworkURLNotFound);
        }

        /// <summary>
        /// Gets the SIS application files path in UNC format in either
        /// DVD mode or network mode.
        /// </summary>
        /// <returns></returns>
        public static string GetSISAppFilesUNCPath()
        {
            CBTMode mode = CBTCommon.GetCurrentExecutionMode();
            if (mode == CBTMode.dvd)
            {
                return GetSISDVDAppFilesUNCPath();
            }
            else if (mode == CBTMode.network)
            {
                return GetSISNetworkAppFilesUNCPath();
            }
            // Reached only when the mode is none or web, and GetCurrentExecutionMode never returns
            // either, so in practice one of the branches above is taken.
            return string.Empty;
        }

        /// <summary>
        /// Gets the path for application files in UNC in DVD mode.
        /// </summary>
        /// <returns></returns>
        public static string GetSISDVDAppFilesUNCPath()
        {
            // The resolved path is cached in CBTProperties, so the registry and the fallback
            // folder are consulted only while the stored value is empty.
            if (CBTProperties.SISDVDAppFilesUNCPath == string.Empty)
            {
                string strSISDVDAppFilesPath = GetRegistryValue(CBTConstants.SISPathRegistryKey, CBTConstants.SISRegKey_AppFilesPath);
                if (!string.IsNullOrEmpty(strSISDVDAppFilesPath))
                {
                    CBTProperties.SISDVDAppFilesUNCPath = strSISDVDAppFilesPath;
                }
                else
                {
                    //search in new location also - c:\ProgarmData\Bellatec\appfiles
                    string strCommonDataFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
                    // Plain concatenation relies on AppFilesRelativePath beginning with a
                    // backslash, so the result joins as folder plus relative path without a
                    // doubled or missing separator.
                    string strExpectedSISDVDAppFilesPath = strCommonDataFolderPath +
                                    CBTConstants.AppFilesRelativePath;
                    CBTProperties.SISDVDAppFilesUNCPath = strExpectedSISDVDAppFilesPath;
                }
            }

            // The fallback path is stored even when it does not exist, so later calls skip the
            // lookup and throw here until the setting is changed.
            if (Directory.Exists(CBTProperties.SISDVDAppFilesUNCPath))
            {
                string strDVDAppFilesUNCPath = RemoveSlashAtEndOfPath(CBTProperties.SISDVDAppFilesUNCPath);
                return strDVDAppFilesUNCPath;
            }

            throw new CBTMsgException(CBTMessages.SISDVDAppFilesPathNotFound);
        }


        /// <summary>
        /// Gets the path for application files in UNC in network mode.
        /// </summary>
        /// <returns></returns>
        public static string GetSISNetworkAppFilesUNCPath()
        {
            if (CBTProperties.SISNetworkAppFilesUNCPath != string.Empty && Directory.Exists(CBTProperties.SISNetworkAppFilesUNCPath))
            {
                string strNetworkAppsFilesUNCPath = RemoveSlashAtEndOfPath(CBTProperties.SISNetworkAppFilesUNCPath);
                return strNetworkAppsFilesUNCPath;
            }

            throw new CBTMsgException(CBTMessages.CBTNetworkAppFilesPathNotFound);
        }

        /// <summary>
        /// Gets the specified registry key value
        /// </summary>
        /// <param name="strKeyPath">Key path in the registry</param>
        /// <param name="strKey">Key whose value has to be retreived</param>
        /// <returns>Returns the current value of the specified key.</returns>
        public static string GetRegistryValue(string strKeyPath, string strKey)
        {
            string strValue;
            // Opened read-only under HKEY_LOCAL_MACHINE; a missing key gives null, while a missing
            // value under an existing key gives an empty string through Convert.ToString.
            RegistryKey regKey = Registry.LocalMachine.OpenSubKey(strKeyPath, false);
            if (regKey == null)
            {
                return null;
            }

            strValue = Convert.ToString(regKey.GetValue(strKey));
            return strValue;
        }

        /// <summary>
        /// Determines whether there is write access on the file.
        /// </summary>
        /// <param name="strFile">full path of the file</param>
        /// <returns></returns>
        public static bool IsWriteAccessToFile(string strFile)
        {
            // File.GetAttributes throws if the file does not exist, so callers must pass an
            // existing file; failures are reported by exceptions and the method never returns
            // false.
            bool blnRO = (File.GetAttributes(strFile) & FileAttributes.ReadOnly) == FileAttributes.ReadOnly;
            if (blnRO)
            {
                throw new CBTMsgException(string.Format(CBTMessages.ReadOnlyFile, strFile));
            }

            FileIOPermission filePer = new FileIOPermission(FileIOPermissionAccess.Write, strFile);
            bool blnGranted = SecurityManager.IsGranted(filePer);
            if (!blnGranted)
            {
                throw new CBTMsgException(string.Format(CBTMessages.FileWriteAccessDenied, strFile));
            }

            return true;
        }

        /// <summary>
        /// Returns path without slash at end if there is any slash
        /// at end of the input path.
        /// </summary>
        /// <param name="strPath">path that needs to be modified which.</param>
        /// <returns>Returns path without slash at end of path</returns>
        private static string RemoveSlashAtEndOfPath(string strPath)
        {
            // Each pass shortens the path while the character at position i is a slash, so
            // "\\srv\data\\" becomes "\\srv\data"; a path made only of slashes becomes empty.
            if (strPath.Length > 0)
            {
                //Remove all forward or backward slashes at end of strPath
                for (int i = strPath.Length - 1;
                    (strPath.IndexOf(CBTConstants.BackSlash, i) != -1) ||
                    (strPath.IndexOf(CBTConstants.ForwardSlash, i) != -1); i--)
                {
                    strPath = strPath.Substring(0, i);
                }
            }

            return strPath;
        }

        /// <summary>
        /// Method to keep logs only for specified number of months from current month and purge old logs
        /// </summary>
        public static void PurgeOlderLogFiles()
        {
            //get the max count from registry
            string strBackLogMonths = CBTCommon.GetRegistryValue(CBTConstants.CBTLoggingRegistryPath, CBTConstants.Log_MaxLogNum);
            int backLogMonths = 0;
            // A missing key or value leaves backLogMonths at zero and nothing is deleted; a
            // non-numeric value makes Convert.ToInt32 throw.
            if (strBackLogMonths != null && strBackLogMonths != String.Empty)
            {
                //convert the backlog months string to int
                backLogMonths = Convert.ToInt32(strBackLogMonths);

                List<string> logFilesToKeep = new List<string>();

                //crazing up a list of file to keep
                DateTime dtToday = DateTime.Now;
                // Builds names for the current month and the backLogMonths - 1 before it, so 3 in
                // March gives January, February and March; zero or a negative count keeps none and
                // deletes every file.
                for (int i = 0; i >= -(backLogMonths - 1); i--)
                {
                    DateTime dtFutureDate = dtToday.AddMonths(i);

                    //create the name for the xth log file
                    string strLogFileForTheMonth = GetLogFileNameForTheDate(dtFutureDate);

                    logFilesToKeep.Add(strLogFileForTheMonth);
                }

                //gettin the directory where all logs are created i.e from registry
                string strLogFileLocation = CBTCommon.GetRegistryValue(CBTConstants.CBTLoggingRegistryPath, CBTConstants.Log_Location);

                //go through each file in the directory
                foreach (string file in Directory.GetFiles(strLogFileLocation))
                {
                    string strFileInDir = Path.GetFileName(file);

                    // Only monthly log files (CBTLOG_*.log) not in the keep list are deleted, and
                    // the comparisons are case sensitive.
                    if (strFileInDir.StartsWith("CBTLOG_", StringComparison.Ordinal) &&
                        strFileInDir.EndsWith(".log", StringComparison.Ordinal) &&
                        !logFilesToKeep.Contains(strFileInDir))
                    {
                        File.Delete(file);
                    }
                }
            }
            
        }

        /// <summary>
        /// Gets the log File Name for the supplied date
        /// format : CBTLOG_MMyyyy.log
        /// </summary>
        /// <param name="dtNewDate">date for which log sholuld be created</param>
        /// <returns></returns>
        public static string GetLogFileNameForTheDate(DateTime dtNewDate)
        {
            // Month is two digits, then the full year, so a date in March gives "CBTLOG_03" plus
            // the four digit year plus ".log".
            string strNewLogFileName = "CBTLOG_" + dtNewDate.ToString("MM") + dtNewDate.Year.ToString() + ".log";

            return strNewLogFileName;
        }
    }
}
