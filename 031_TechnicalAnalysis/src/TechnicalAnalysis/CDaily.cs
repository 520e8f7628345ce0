/*
 * Describes the daily inspection type to report code: its name "Daily", the daily report header
 * text, and the filter expression that picks daily inspections out of shared data.
 */
using System.Windows.Forms;
using System.Data;

namespace TechnicalAnalysis
{
    class CDaily : IReportInspType
    {
        private string strInspTypeFilterExpr = TACommonXMLString.strInspIDDI;
        #region Public Functions

        public string GetInspType()
        {
            return "Daily";
        }

        public string GetInspTypeHdrValue()
        {
            return TACommon.strDIRptHdr;
        }
        public string InspTypeFilterExpr
        {
            get
            {
                return strInspTypeFilterExpr;
            }
        }

        /// <summary>
        /// Daily tests need no value conversion, so report rows keep the values the caller already
        /// put in them.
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
