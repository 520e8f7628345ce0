/*
 * Supplies disc-mode paths for the shared mode manager, with the SIS DVD path as the app files
 * root. A dataset home page is found by looking up the disc volume label for a serial number
 * prefix and turning that label into a tag file name. Each SIS data location is then probed for
 * the tag file, and the first location that has it becomes the prefix of the dataset's relative
 * page path. When no location has it, a DVDNotFoundException carries the disc description, tag
 * name, locations, relative path and, during ET integration, a code page, so the caller can ask
 * for the disc. SIS links become the sis.exe path plus a /SIS_URL argument.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.Common;
using Bellatec.CBT.ExceptionManagement;

namespace Bellatec.CBT.BusinessLayer
{
    class DVDManager : CBTModeManager
    {
        protected override string GetAppFilesPath()
        {
            return CBTCommon.GetSISDVDAppFilesUNCPath();
        }

        protected override string GetDatasetHomePagePath(string strSNPrefix, string strDatasetID)
        {
            string strDSHomePageRelPath; 
            string strTagFileName;
            string strVolumeLabel;
            
            //1. Get the volume label corresponding to the specified dataset ID
            strVolumeLabel = CBTDAO.GetDVDVolumeLabel(GetAppFilesPath(), strSNPrefix);

            // An empty volume label means the prefix has no disc mapping, so the CBT home page is
            // returned instead of a dataset page.
            if (strVolumeLabel.Length > 0)
            {
                //Get tag filename for volume label.                
                strTagFileName = GetTagFileName(strVolumeLabel);
                if (strTagFileName.Length > 0)
                {
                    string strDVDLabelDesc = GetDVDLabelDescription(strVolumeLabel);

                    //Get the relative path to html file with dataset                    
                    strDSHomePageRelPath = GetDSHomePageRelativePath(strDatasetID);
                    string[] strSISDataLoc = CBTDAO.GetSISDataLocations();
                    // The result is the matching location ending in a backslash, or empty when no
                    // location holds the tag file; the relative page path is appended directly
                    // onto it.
                    string strDrive = GetDriveName(strTagFileName, strSISDataLoc);

                    if (strDrive.Length > 0)
                    {
                        string strPath = strDrive + strDSHomePageRelPath ;
                        return strPath;
                    }
                    else
                    {
                        // The details needed to prompt for the right disc travel in the
                        // exception's Data dictionary under the key DVDNotFoundExceptionData.
                        DVDNotFoundException ex = new DVDNotFoundException();
                        DVDNotFoundExceptionData dvdData = new DVDNotFoundExceptionData();
                        dvdData.DVDLabelDesc = strDVDLabelDesc;
                        dvdData.TagFileName = strTagFileName;                        
                        dvdData.SISDataLocations = strSISDataLoc;
                        dvdData.DVDRelativePath = strDSHomePageRelPath;

                        //1. pass codepage to callee_if processing intg and DVD is absent
                        if (CBTProperties.IsCATETIntegration && CBTProperties.ETCode != string.Empty)
                        {
                            // The lookup uses the strDatasetID parameter.
                            string strCodePage = CBTDAO.GetCodePage(strDatasetID, CBTProperties.ETCode);
                            // A missing code page is not an error here; CodePage is simply left
                            // unset.
                            if (strCodePage != null)
                            {
                                dvdData.CodePage = strCodePage;
                            }
                        }

                        ex.Data.Add("DVDNotFoundExceptionData", dvdData);

                        throw ex;
                    }
                }
                else
                {
                    throw new CBTMsgException(string.Format("Failure generating tag file name for DVD volume {0}",strVolumeLabel));
                }
            }
            else
            {
                return GetCBTHomePagePath();
            }
        }

        /// <summary>
        /// Keeps the label's fixed-length prefix and appends its revision part, using a rule
        /// decided by the first revision character alone. If that character is not '0', every
        /// revision character is kept; if it is '0', only the last one is. With a prefix length of
        /// 4, 'ABCD15' gives 'ABCD15.tag', while 'ABCD05' and 'ABCD005' both give 'ABCD5.tag'. A
        /// label of exactly the prefix length gives the prefix plus '.tag', and a shorter label
        /// makes Substring throw.
        /// </summary>
        private string GetTagFileName(string strDVDVolumeLabel)
        {
        //Construct the tag file name
            string strTagFileName = string.Empty;
            string strTempFileName = string.Empty;
            strTagFileName = strDVDVolumeLabel.Substring(0, CBTConstants.DVDLabelLengthWORevisionNo);
            for (int intIndex = CBTConstants.DVDLabelLengthWORevisionNo; intIndex < strDVDVolumeLabel.Length; intIndex++)
            {
                if (strDVDVolumeLabel.Substring(CBTConstants.DVDLabelLengthWORevisionNo, 1) != "0")
                {
                    strTempFileName = strTempFileName + strDVDVolumeLabel.Substring(intIndex, 1);
                }
                else if (intIndex == strDVDVolumeLabel.Length - 1)
                {
                    strTempFileName = strTempFileName + strDVDVolumeLabel.Substring(intIndex, 1);
                }
            }
            strTagFileName = strTagFileName + strTempFileName + ".tag";

            return strTagFileName;
        }

        /// <summary>
        /// Inserts a dash between the prefix and the revision part; for example, with a prefix
        /// length of 4, 'ABCD05' gives 'ABCD-05'.
        /// </summary>
        private string GetDVDLabelDescription(string strDVDVolumeLabel)
        {
            //Construct the DVD Descriptive label
            string strDVDLabelDesc;

            strDVDLabelDesc = strDVDVolumeLabel.Substring(0, CBTConstants.DVDLabelLengthWORevisionNo);
            strDVDLabelDesc = strDVDLabelDesc + "-" + strDVDVolumeLabel.Substring(CBTConstants.DVDLabelLengthWORevisionNo);

            return strDVDLabelDesc;
        }

        /// <summary>
        /// Locations are checked in array order and the loop stops at the first hit, so an earlier
        /// location wins when several hold the tag file.
        /// </summary>
        private string GetDriveName(string strTagFileName,string[] strarrSISDataLoc)
        {
        //Search for the tag file on SIS DVD data locations
            string strDrive = string.Empty;

            for (int intLocationIndex = 0; intLocationIndex < strarrSISDataLoc.Length; intLocationIndex++)
            {
                string strDataLocation = strarrSISDataLoc[intLocationIndex].Trim();
                // IndexOf starting at the last character finds a backslash only if it is the final
                // character. When it is not, one is added, so 'E:' becomes 'E:\' and the probed
                // path becomes 'E:\ABCD5.tag'.
                if (strDataLocation.IndexOf(@"\", strDataLocation.Length - 1) == -1)
                //No "\" character at the end
                {
                    strDataLocation = strarrSISDataLoc[intLocationIndex] + @"\";
                }
                string strPath = strDataLocation + strTagFileName;
                bool blnTagFileFound = File.Exists(strPath);
                if (blnTagFileFound == true)
                {
                    strDrive = strDataLocation;
                    break;
                }
            }

            return strDrive;
        }

        /// <summary>
        /// Takes everything from the first '/sisweb' onward, which must be present, and prefixes it
        /// with ' /SIS_URL='. For example, 'x/sisweb/sisweb/p' gives ' /SIS_URL=/sisweb/sisweb/p',
        /// which is returned as the second entry after the sis.exe path.
        /// </summary>
        protected override List<string> GetSISPathAndParameters(string strLink)
        {              
            string strParamDim;
            string strPath;
            //remaining link will have the URI parameter with str "SISWEB/sisweb..."
            //first indexof sisweb in link is href
            strParamDim = strLink.Substring(strLink.IndexOf("/sisweb"));
            strParamDim = " /SIS_URL=" + strParamDim;
            //refer to sis.exe which is in the DVD
            strPath = CBTDAO.GetSISExePath();

            List<string> lstSISParams = new List<string>();
            lstSISParams.Add(strPath);
            lstSISParams.Add(strParamDim);

            return lstSISParams;
        }        
    }    
}
