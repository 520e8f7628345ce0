/*
 * Supplies the "PM" inspection type to report code through the shared report interface: its name,
 * its report header text and a filter expression taken from the common XML strings.
 */
using System.Windows.Forms;
using System.Data;

namespace TechnicalAnalysis
{
    class CPM : IReportInspType
    {
        private string strInspTypeFilterExpr = TACommonXMLString.strInspIDPM;

        #region Public Functions

        public string GetInspType()
        {
            return "PM";
        }

        public string GetInspTypeHdrValue()
        {
            return TACommon.strPMRptHdr;
        }

        public string InspTypeFilterExpr
        {
            get
            {
                return strInspTypeFilterExpr;
            }
        }

        /// <summary>
        /// PM rows stay as the caller filled them: no column is reformatted, and display properties
        /// are left unchanged.
        /// </summary>
        public void AssignInspTypeTestValues(DataRow drRptTest, DataRow drCommonTest)
        {
        }
        public void ModifyDisplayProperties(DisplayProperties objDisplayProperties)
        {
        }
        #endregion
    }
}
