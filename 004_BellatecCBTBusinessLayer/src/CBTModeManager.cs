using System.Collections.Generic;
using Bellatec.CBT.Common;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.ExceptionManagement;

namespace Bellatec.CBT.BusinessLayer
{
    /// <summary>
    /// Base for the disc and network launch modes. Subclasses supply the app-files root, the SIS
    /// link format and the dataset home page. m_blnIsSplit and m_strDatasetID are set as a side
    /// effect of IsSplitEffectivityPresent, so later calls depend on ProcessSNP having run first.
    /// </summary>
    public abstract class CBTModeManager
    {
        protected bool m_blnIsSplit;
        protected string m_strDatasetID;

        /// <summary>
        /// Builds "&lt;app-files&gt;\&lt;pick list index&gt;?CBTEXE=Y". This is the fallback page
        /// whenever no serial-number prefix is given.
        /// </summary>
        public string GetCBTHomePagePath()
        {
            string strPath;            
            string strName;
            string strPathCBTHome;
            string strAppFilesPath;

            strAppFilesPath = GetAppFilesPath();
            strName = CBTDAO.GetPickListIndex();

            strPath = strAppFilesPath + "\\" + strName;
            strPathCBTHome = strPath + "?CBTEXE=Y";

            return strPathCBTHome;
        }

        /// <summary>
        /// This will get called whenever the user wants to launch CBT through the  SIS pick list window or directly with SNP through the "Start" page
        /// </summary>
        /// <param name="strSNPrefix">SNP to be searched in either the SIS DVD supplemental data or SIS network supplemental data</param>
        /// <returns>If effectivity contains a document, then this function returns the appropriate html path
        /// else throws CBTMsgException if no matching SNP found in SIS Data 
        /// No matching effectivity means no document exists for this effectivity</returns>
        public string ProcessSNP(string strSNPrefix)
        {
            // A null prefix is treated like an empty one, so both open the CBT home page instead
            // of failing.
            strSNPrefix = strSNPrefix ?? string.Empty;

            if (strSNPrefix.Length == 0)
            {
                return GetCBTHomePagePath();
            }

            // An uncovered prefix throws below. Only covered prefixes reach the split check, which
            // indexes the dataset list.
            bool blnIsSNPCovered = CBTDAO.IsSNPrefixCoveredInCBT(strSNPrefix);

            if (blnIsSNPCovered)
            {
                // This call also sets m_blnIsSplit or m_strDatasetID. The non-split branch relies
                // on m_strDatasetID being set here.
                bool blnIsSplitEffectivityPresent = IsSplitEffectivityPresent(strSNPrefix);
                if (blnIsSplitEffectivityPresent)
                {
                    return GetSplitEffPagePath(strSNPrefix);
                }
                else
                {
                    return GetDatasetHomePagePath(strSNPrefix, m_strDatasetID);
                }
            }
            else
            {
                throw new CBTMsgException("The specified Serial Number is not covered in CBT");
            }
        }      

        /// <summary>
        /// Called on "Maintenance" and "Troubleshooting" links clicked in the SIS Pick List screen
        /// </summary>
        /// <param name="strLink">link to navigate</param>
        /// <returns>List containing one/two entries - SIS Exe path and URL param eg. /SIS_URL=/sisweb/sisweb/, doc link eg. path of CTBOverview.htm</returns>
        public List<string> ProcessSISLink(string strLink)
        {
            List<string> lstSISPathParamDocLink = new List<string>();
            //construct sis.exe path with URL parameter
            lstSISPathParamDocLink = GetSISPathAndParameters(strLink);

            return lstSISPathParamDocLink;
        }

        /// <summary>
        /// Called on the Datasynopsis page to launch appropriate doc associated with the dataset
        /// </summary>
        /// <param name="strDatasetID">dataset id</param>
        /// <param name="strSNPrefix">sn prefix</param>
        /// <param name="strHref">link to doc</param>
        /// <returns></returns>
        public string ProcessCBTLink(string strDatasetID, string strSNPrefix, string strHref)
        {
            strDatasetID = strDatasetID ?? string.Empty;
            strSNPrefix = strSNPrefix ?? string.Empty;
            strHref = strHref ?? string.Empty;

            // An empty prefix wins over a dataset ID: with no prefix, the home page is returned
            // even if a dataset is given.
            if (strSNPrefix.Length == 0)
            {
                return GetCBTHomePagePath();
            }

            // An explicit dataset ID skips the coverage and split checks. Without one, the full
            // ProcessSNP lookup runs, which can throw.
            if (strDatasetID.Length > 0)
            {
                return GetDatasetHomePagePath(strSNPrefix, strDatasetID);
            }
            else
            {
                return ProcessSNP(strSNPrefix);
            }
        }

        /// <summary>
        /// Get called whenever a component is launched from ET
        /// The singular link constructed here would then be used from within the component to navigate to datssynopsis based on cat serial number
        /// </summary>
        /// <param name="strSNPrefix">SNP to be searched in either the SIS DVD supplemental data or SIS network supplemental data</param>
        /// <param name="strCode">code argument passed from ET</param>
        /// <returns>Returns dictionary with key (indicating navigation intent) and value(link to be launched)
        /// If CBT not able to find Serial Num match, it throws CBTMsgException
        /// If CBT finds a match, it cotninues picklist page. No need to error out if a document associated with codes does not exist for the selected SNP (or dataset)</returns>
        public Dictionary<ETCBTNavigData, string> ProcessCATETIntegration(string strSNPrefix, string strCode)
        {
            Dictionary<ETCBTNavigData, string> dictFolderAndCodePages;

            dictFolderAndCodePages = new Dictionary<ETCBTNavigData, string>();

            string strDataSynopsisLink;

            //1. get the link to datasynopsis
            strDataSynopsisLink = ProcessSNP(strSNPrefix);

            //2. prepare dictionary entries
            if (m_blnIsSplit)
            {
                //2.1 if SNP spans multiple datasets, inform chooseDataSIDPage to mask the aforementioned msg
                strDataSynopsisLink += "&CATET=Y";              

                // For a split prefix no single dataset is known, so only the synopsis link is
                // returned and no code page is looked up.
                dictFolderAndCodePages.Add(ETCBTNavigData.NavigPath, strDataSynopsisLink);                
            }
            else
            {
                //2.2 add data synopsis link and codepage link
                dictFolderAndCodePages.Add(ETCBTNavigData.NavigPath, strDataSynopsisLink);

                //2.3 add the codepage link only if an ET code was passed in the instance settings
                if (CBTProperties.ETCode != string.Empty)
                {
                    string strCodePageLink;

                    //2.3.1 add codepage link
                    strCodePageLink = CBTDAO.GetCodePage(m_strDatasetID, strCode);

                    if (strCodePageLink != null)
                    {
                        //Child dataset does not contain Code_Pages for all the incoming codes (e.g. ACERT), hence do not enforce Code_Page in all datasets
                        dictFolderAndCodePages.Add(ETCBTNavigData.CodePage, strCodePageLink);
                    }
                }
            }
            
            return dictFolderAndCodePages;
        }

        /// <summary>
        /// Get called whenever user launches codes pages from within CBT. This function will cater to cases like navigation from within dataset overview page in child dataset.
        /// NOTE: This function differs from ProcessCATETIntegration where we choose correct dataset ID at page launch and should be used carefully..
        /// </summary>
        /// <returns></returns>
        public Dictionary<ETCBTNavigData, string> ProcessCATETIntegrationForDS(string strSNPrefix,string strDatasetID, string strCode)
        {
            Dictionary<ETCBTNavigData, string> dictFolderAndCodePages;

            dictFolderAndCodePages = new Dictionary<ETCBTNavigData, string>();

            string strDataSynopsisLink;
            string strCodePageLink;

            //1. get the link to datasynopsis
            //NOTE: this is only function where you will pass dataset ID to function..while navigating from codes pages
            strDataSynopsisLink = GetDatasetHomePagePath(strSNPrefix, strDatasetID);

            //2. prepare dictionary entries
            dictFolderAndCodePages.Add(ETCBTNavigData.NavigPath, strDataSynopsisLink);
            
            //3. if ET instance settings file was not setup correctly, throw exception
            if (CBTProperties.ETCode != string.Empty)
            {
                //2.1.1 add codepage link
                strCodePageLink = CBTDAO.GetCodePage(strDatasetID, strCode);

                // Unlike ProcessCATETIntegration, a missing code page here throws rather than
                // being skipped.
                if (strCodePageLink != null)
                {
                    //Child dataset does not contain Code_Pages for all the incoming codes (e.g. ACERT), hence do not enforce Code_Page in all datasets
                    dictFolderAndCodePages.Add(ETCBTNavigData.CodePage, strCodePageLink);
                }
                else
                {
                    throw new CBTMsgException(string.Format("Code {0} not found for selected configuration",strCode));
                }
            }

            return dictFolderAndCodePages;
        }

        

        /// <summary>
        /// Two or more datasets means split coverage. Otherwise the first entry becomes the current
        /// dataset, which assumes the list is not empty. m_blnIsSplit is only ever set to true
        /// here, never reset.
        /// </summary>
        protected bool IsSplitEffectivityPresent(string strSNPrefix)
        {
            List<string> lstDatasetIDs = CBTDAO.GetDatasetIDs(strSNPrefix);
            if (lstDatasetIDs.Count >= CBTConstants.SplitEffectivityNumber)
            {
                m_blnIsSplit = true;
                return true;
            }
            else
            {
                m_strDatasetID = lstDatasetIDs[0];
                return false;
            }
        }

        /// <summary>
        /// Example: family "ABC" with prefix "XYZ" gives "&lt;app-files&gt;\&lt;pick list
        /// root&gt;\ABC-XYZ.html?CBTEXE=Y".
        /// </summary>
        private string GetSplitEffPagePath(string strSNPrefix)
        {
            string strPathSplitEffPage;
            string strPickList;
            string strFamily;
            string strTempFileName;
            string strAppFilesPath;


            strAppFilesPath = GetAppFilesPath();
            strPickList = CBTDAO.GetPickListRoot();

            //append the sn\prefix.html after fetching the product family data from the cbtdata.db
            strFamily = CBTDAO.GetProductFamily(strSNPrefix);
            strTempFileName = strFamily + "-" + strSNPrefix + ".html";


            strPathSplitEffPage = strAppFilesPath + "\\" + strPickList + "\\" + strTempFileName + "?CBTEXE=Y";


            return strPathSplitEffPage;
        }

        /// <summary>
        /// Returns "&lt;relative root&gt;\&lt;dataset id&gt;\index.html?CBTEXE=Y". Callers prepend
        /// a drive or data root to this.
        /// </summary>
        protected string GetDSHomePageRelativePath(string strDatasetID)
        {
            string strTempPath;
            string strPath;
            string strRelRoot;

            strRelRoot = CBTDAO.GetDVDDatasetRelativeRoot();

            strTempPath = strRelRoot + "\\" + strDatasetID + "\\" + "index.html";
            strPath = strTempPath + "?CBTEXE=Y";

            return strPath;
        }

        public string GetHelpPage()
        {
            // Mixes "\" and "/" separators, giving "<app-files>\cbt\cbtdata/help/CBT.htm".
            return (GetAppFilesPath() + "\\" + "cbt\\cbtdata" + "/help/CBT.htm");
        }

        /// <summary>
        /// Gets app-files path either from SIS DVD or network locations
        /// </summary>
        /// <returns>returns app-files path  like G:\app-files or \\server\shared\cbt\app-files or \\server\shared\app-files</returns>                
        protected abstract string GetAppFilesPath();

        /// <summary>
        /// Get fully qualified path of SIS and its parameters in a list
        /// NOTE: You should not traverse the list, it is passed to SISForm to decipher link
        /// </summary>        
        /// <returns>List with first element as path of sis.exe and second with link (if any)</returns>
        protected abstract List<string> GetSISPathAndParameters(string strRelativeURLWithPara);
       
        /// <summary>
        /// Gets the DataSynopsis page path from DVD or network data
        /// </summary>
        /// <param name="strSNPrefix">SerialNum in command line</param>
        /// <param name="strDatasetID">CBT dataset ID</param> 
        /// <returns>datasynopsis html path</returns>
        protected abstract string GetDatasetHomePagePath(string strSNPrefix, string strDatasetID);

    }
}
