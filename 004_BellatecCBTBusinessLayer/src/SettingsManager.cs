/*
 * Copies the CBT settings dictionary into the static CBTProperties values. Loading reads the
 * stored settings and applies them. Writing common settings stores the given dictionary and then
 * applies that same dictionary, so the properties match what was just saved. ET instance settings
 * are only written, not applied. Applying sets the execution mode, the web and network paths, the
 * disc app files path with registry and folder fallbacks, and the optional ET prefix and code.
 */
using System;
using System.Collections.Generic;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.Common;

namespace Bellatec.CBT.BusinessLayer
{    
    public class SettingsManager
    {
        public void LoadCommonSettings()
        {
            Dictionary<CBTSettings, string> dictSettings = CBTDAO.GetSettings();
            
            SetCBTProperties(dictSettings);
        }

        public void WriteCommonSettings(Dictionary<CBTSettings, string> dictSettings)
        {
            CBTDAO.WriteSettings(dictSettings);
            SetCBTProperties(dictSettings);
        }

        public void WriteETInstanceSettings(Dictionary<CBTSettings, string> dictETSettings)
        {
            CBTDAO.WriteETInstanceSettings(dictETSettings);
        }

        /// <summary>
        /// The indexer throws KeyNotFoundException if any of the mode, CBT web, SIS web, network
        /// data, disc app files, network app files or SIS network keys is absent; only the two ET
        /// keys are optional.
        /// </summary>
        private void SetCBTProperties(Dictionary<CBTSettings, string> dictSettings)
        {
            //1. Set the execution mode            
            string strExecMode = dictSettings[CBTSettings.GlobalDataPref];
            // dvd is used for any mode text that is not an exact enum name, such as 'Network' or
            // '1'.
            CBTMode cbtMode = CBTMode.dvd;
            // Enum.IsDefined is case-sensitive, so a differently cased name fails it and falls
            // back to dvd, even though Parse ignores case.
            if (Enum.IsDefined(typeof(CBTMode), strExecMode))
            {
                cbtMode = (CBTMode)Enum.Parse(typeof(CBTMode), strExecMode, true);
            }
            // Every branch sets dvd, network or web, and any other defined enum value also becomes
            // dvd.
            switch (cbtMode)
            {
                case CBTMode.dvd:
                    CBTProperties.CurrentExecutionMode = CBTMode.dvd;
                    break;
                case CBTMode.network:
                    CBTProperties.CurrentExecutionMode = CBTMode.network;
                    break;
                case CBTMode.web:
                    CBTProperties.CurrentExecutionMode = CBTMode.web;
                    break;
                default:
                    CBTProperties.CurrentExecutionMode = CBTMode.dvd;
                    break;
            }

            CBTProperties.CBTWebURL = dictSettings[CBTSettings.CBTWebPath];            
            CBTProperties.SISWebURL = dictSettings[CBTSettings.SISWebPath];
            CBTProperties.CBTNetworkDataUNCPath = dictSettings[CBTSettings.CBTNetworkDataUNCPath];

            // The disc path is resolved in order: settings value, then registry value, then
            // CommonApplicationData\Bellatec\appfiles.
            if (dictSettings[CBTSettings.CBTDVDAppFilesUNCPath] != string.Empty)
            {
                // A non-empty settings value is used as given, without checking that the folder
                // exists; an empty one moves on to the registry.
                CBTProperties.SISDVDAppFilesUNCPath = dictSettings[CBTSettings.CBTDVDAppFilesUNCPath];
            }
            else
            {
                //2. Get the SIS DVD application path from registry
                string strDVDRegPath = CBTCommon.GetRegistryValue(@"SOFTWARE\Bellatec Inc.\SIS\Paths", "appfiles.path");
                if (!string.IsNullOrEmpty(strDVDRegPath))
                {
                    CBTProperties.SISDVDAppFilesUNCPath = strDVDRegPath;
                }
                else // Not found. set it to All Users Profile as the last option.
                {
                    string strAllUsersAppPath = System.Environment.GetFolderPath(System.Environment.SpecialFolder.CommonApplicationData);
                    CBTProperties.SISDVDAppFilesUNCPath = strAllUsersAppPath + @"\Bellatec\appfiles";
                }
            }            
            CBTProperties.SISNetworkAppFilesUNCPath = dictSettings[CBTSettings.CBTNetworkAppFilesUNCPath];
            CBTProperties.SISNetworkURL = dictSettings[CBTSettings.SISNetworkPath];
            
            //4. Implement CatET                        
            if (dictSettings.ContainsKey(CBTSettings.ETSNPrefix))
            {
                // The ET values are overwritten only when their keys are present, so applying a
                // dictionary without them keeps the values set earlier.
                CBTProperties.ETSNPrefix = dictSettings[CBTSettings.ETSNPrefix];
            }

            if (dictSettings.ContainsKey(CBTSettings.ETCode))
            {
                CBTProperties.ETCode = dictSettings[CBTSettings.ETCode];
            }
        }
    }
}
