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
            strVolumeLbl = CBTDAO.GetDVDVolumeLabel(GetAppFilesPath(), strSNPrefix).Substring(0, 8);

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
            string[] strSplittedLink;
            string strParameter;

            // Takes the text after the first "/sisweb". Example: "x/sisweb/sisweb/p" splits to
            // ["x", "/sisweb/p"], giving "/sisweb/sisweb/p". If "/sisweb" is absent or leads the
            // link, index 1 may be missing or wrong.
            strSplittedLink = strLink.Split(new string[] { "/sisweb" }, StringSplitOptions.RemoveEmptyEntries);
            strParameter = "/sisweb" + strSplittedLink[1];

            List<string> lstSISPathAndLink = new List<string>();
            // Returns a single entry: the full network URL, with no separate executable path.
            lstSISPathAndLink.Add(CBTCommon.GetSISNetworkURL() + strParameter);

            return lstSISPathAndLink;
        }
    }
}
