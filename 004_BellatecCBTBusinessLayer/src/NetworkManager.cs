using System;
using System.Collections.Generic;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.Common;

namespace Bellatec.CBT.BusinessLayer
{
    /// <summary>
    /// Network mode: pages are resolved under the network data share, and SIS links go to the
    /// network URL.
    /// </summary>
    class NetworkManager : CBTModeManager
    {
        protected override string GetAppFilesPath()
        {
            return CBTCommon.GetSISNetworkAppFilesUNCPath();
        }

        protected override string GetDatasetHomePagePath(string strSNPrefix, string strDatasetID)
        {
            string strDSHomePageRelPath;
            string strPath;
            string strDataRoot;
            string strVolumeLbl;


            //1. strip the version portion of volume label 
            strVolumeLbl = CBTDAO.GetDVDVolumeLabel(GetAppFilesPath(), strSNPrefix).Substring(0, CBTConstants.DVDLabelLengthWORevisionNo);

            //2. get the relative path to datasynopsis html with ds version appended as dataset name          
            strDSHomePageRelPath = GetDSHomePageRelativePath(strDatasetID);

            //3. get the cbt data root
            strDataRoot = CBTCommon.GetCBTNetworkDataUNCPath();
            // Example: root "\\srv\cbt" with label "ABCDEFGH" gives "\\srv\cbt\ABCDEFGH\<rel
            // root>\<ds>\index.html?CBTEXE=Y".
            strPath = strDataRoot + "\\" + strVolumeLbl + "\\" + strDSHomePageRelPath;
            
            return strPath;
        }

        protected override List<string> GetSISPathAndParameters(string strLink)
        {
            string strParameter;

            // Takes the text from the first "/sisweb" onward. Example: "x/sisweb/sisweb/p" gives
            // "/sisweb/sisweb/p", and "/sisweb/p" gives "/sisweb/p". "/sisweb" must be present.
            strParameter = strLink.Substring(strLink.IndexOf("/sisweb", StringComparison.Ordinal));

            List<string> lstSISPathAndLink = new List<string>();
            // Returns a single entry: the full network URL, with no separate executable path.
            lstSISPathAndLink.Add(CBTCommon.GetSISNetworkURL() + strParameter);

            return lstSISPathAndLink;
        }
    }
}
