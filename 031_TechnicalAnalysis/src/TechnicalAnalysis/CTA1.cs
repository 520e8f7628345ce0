/*
 * Represents the TA1 inspection type behind the report interface. It returns the name "TA1", the
 * TA1 header text and its inspection filter expression, and does no per-test conversion or display
 * change.
 */
using System.Windows.Forms;
using System.Data;

namespace TechnicalAnalysis
{
    class CTA1 : IReportInspType
    {
        /// <summary>
        /// Set from the common XML strings when the object is built, so every instance filters on
        /// the same TA1 inspection ID.
        /// </summary>
        private string strInspTypeFilterExpr = TACommonXMLString.strInspIDTA1;
        #region Public Functions

        public string GetInspType()
        {
            return "TA1";
        }

        public string GetInspTypeHdrValue()
        {
            return TACommon.strTA1RptHdr;
        }

        public string InspTypeFilterExpr
        {
            get
            {
                return strInspTypeFilterExpr;
            }
        }

        public void AssignInspTypeTestValues(DataRow drRptTest, DataRow drCommonTest)
        {
        }
        public void ModifyDisplayProperties(DisplayProperties objDisplayProperties)
        {
        }
        #endregion
    }
}
