using System;
using System.Collections.Generic;
using Bellatec.CBT.Common;
using Bellatec.CBT.ExceptionManagement;
using System.Transactions;

namespace Bellatec.CBT.DataLayer
{
    /// <summary>
    /// Class containing Public methods to interact with the database and ini file
    /// </summary>
    public static class CBTDAO
    {
        #region Public DB Methods

        /// <summary>
        /// Method to Check if SN Prefix is covered in CBT or not
        /// </summary>
        /// <returns></returns>
        public static bool IsSNPrefixCoveredInCBT(String strSNPrefix)
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.IsSNPrefixCoveredInCBT(strSNPrefix);
        }

        /// <summary>
        /// Method to get DatasetIDs
        /// </summary>
        /// <returns></returns>
        public static List<String> GetDatasetIDs(String strSNPrefix)
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetDatasetIDs(strSNPrefix);
        }

        /// <summary>
        /// Method to get Product Family
        /// </summary>
        /// <param name="strSNPrefix"></param>
        /// <returns></returns>
        public static String GetProductFamily(String strSNPrefix)
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetProductFamily(strSNPrefix);
        }

        /// <summary>
        /// Method to get Code Page
        /// </summary>
        /// <param name="strDatasetID"></param>
        /// <param name="strCode"></param>
        /// <returns></returns>
        public static String GetCodePage(String strDatasetID, String strCode)
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetCodePage(strDatasetID, strCode);
        }

        /// <summary>
        /// Method to get the Picklist Root
        /// </summary>
        /// <returns></returns>
        public static String GetPickListRoot()
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetPickListRoot();
        }


        /// <summary>
        /// Method to get the DVD Dataset relative Root
        /// </summary>
        /// <returns></returns>
        public static String GetDVDDatasetRelativeRoot()
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetDVDDatasetRelativeRoot();
        }


        /// <summary>
        /// Method to get the Picklist Index
        /// </summary>
        /// <returns></returns>
        public static String GetPickListIndex()
        {
            DBDAO dbdao = new DBDAO();
            return dbdao.GetPickListIndex();
        }

        #endregion

        #region Public XML Methods

        /// <summary>
        /// Method to get the DVD Volume Label
        /// </summary>
        /// <param name="strAppFilesPath"></param>
        /// <param name="strSNPrefix"></param>
        /// <returns></returns>
        public static String GetDVDVolumeLabel(String strAppFilesPath, String strSNPrefix)
        {
            XMLDAO xmldao = new XMLDAO();
            return xmldao.GetDVDVolumeLabel(strAppFilesPath, strSNPrefix);
        }

        /// <summary>
        /// Method that gets the SIS Exe Path
        /// </summary>
        /// <returns></returns>
        public static String GetSISExePath()
        {
            XMLDAO xMLDAO = new XMLDAO();
            return xMLDAO.GetSISExePath();
        }

        #endregion

        #region Public INI file methods
        /// <summary>
        /// Method to get the SIS Data locations
        /// </summary>
        /// <returns></returns>
        public static string[] GetSISDataLocations()
        {
            INIDAO inidao = new INIDAO();
            return inidao.GetSISDataLocations();
        }

        /// <summary>
        /// Method that returns the space required for CBT data
        /// </summary>
        /// <param name="lngBytesPerCluster"></param>
        /// <returns></returns>
        public static Int64 GetSpaceReqdForCBTData(long lngBytesPerCluster)
        {
            INIDAO inidao = new INIDAO();
            return inidao.GetSpaceReqdForCBTData(lngBytesPerCluster);
        }

        /// <summary>
        /// Method that returns the Minimum Data version for CBT
        /// </summary>
        /// <returns></returns>
        public static String GetMinimumDataVersion()
        {
            INIDAO inidao = new INIDAO();
            return inidao.GetMinimumDataVersion();
        }

        /// <summary>
        /// Method that returns the current data version for CBT
        /// </summary>
        /// <returns></returns>
        public static String GetCurrentDataVersion()
        {
            INIDAO inidao = new INIDAO();
            return inidao.GetCurrentDataVersion();
        }
        #endregion

        #region methods to read and write settings from xml's

        /// <summary>
        /// Method to return the desired settings
        /// </summary>
        public static Dictionary<CBTSettings, String> GetSettings()
        {
            // The scope is never completed, so it rolls back on dispose. Any enlisted resource
            // read inside it is not committed.
            using (TransactionScope scope = new TransactionScope())
            {
                XMLDAO xmlDAO = new XMLDAO();
                Dictionary<CBTSettings, String> dictSetting = xmlDAO.GetCBTSettings();
                Dictionary<CBTSettings, String> stwSettings = xmlDAO.GetSTWSettings();
                foreach (KeyValuePair<CBTSettings, string> setting in stwSettings)
                {
                    // Add throws ArgumentException if the STW settings hold a key that the CBT
                    // settings already have. Keys must therefore be disjoint across the two files.
                    dictSetting.Add(setting.Key, setting.Value);
                }

                return dictSetting;
            }
        }

        /// <summary>
        /// Method to Write the settings from Dictionary to settings XML
        /// </summary>
        public static void WriteSettings(Dictionary<CBTSettings, String> dictSettings)
        {
            // Complete is never called on this scope. The two XML updates run in sequence, so a
            // failure in the second leaves the first already applied.
            using (TransactionScope scope = new TransactionScope())
            {
                XMLDAO xmlDAO = new XMLDAO();
                xmlDAO.UpdateCBTSettingsXML(dictSettings);
                xmlDAO.UpdateSTWSettingsXML(dictSettings);
            }
        }

        /// <summary>
        /// Unlike WriteSettings, this runs outside a TransactionScope and updates only the ET
        /// instance settings.
        /// </summary>
        public static void WriteETInstanceSettings(Dictionary<CBTSettings, String> dictETSettings)
        {
            XMLDAO xmlDAO = new XMLDAO();
            xmlDAO.UpdateETCBTSettings(dictETSettings);
        }


        #endregion

    }
}
