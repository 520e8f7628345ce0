/*
 * Represents the TA2 inspection type for reports and, unlike the other types, rewrites each test's
 * numeric columns. A caller passes a report row and a common test row to AssignInspTypeTestValues,
 * which copies units as they are and reformats observation, specification and both tolerances with
 * one shared number format. ModifyDisplayProperties then points the display at the TA2 section.
 */
using System;
using System.Windows.Forms;
using System.Data;

namespace TechnicalAnalysis
{
    class CTA2 : IReportInspType
    {
        private string strInspTypeFilterExpr = TACommonXMLString.strInspIDTA2;
        #region Public Functions
        
        public string GetInspType()
        {
            return "TA2";
        }

        public string GetInspTypeHdrValue()
        {
            return TACommon.strTA2RptHdr;
        }

        public string InspTypeFilterExpr
        {
            get
            {
                return strInspTypeFilterExpr;
            }
        }

        /// <summary>
        /// Each numeric column follows the same rule. An empty value, which includes a DBNull
        /// because it reads as "", is copied as an empty string; anything else is parsed as a
        /// decimal in the current culture and rewritten with the TA2 column format. A value that is
        /// not a number raises FormatException to the caller, and any columns written before it
        /// stay written.
        /// </summary>
        public void AssignInspTypeTestValues(DataRow drRptTest, DataRow drCommonTest)
        {
            drRptTest[TACommonDBString.strColUnits] = drCommonTest[TACommonDBString.strColUnits].ToString();

            if (drCommonTest[TACommonDBString.strColObservation].ToString().Equals(""))
            {
                drRptTest[TACommonDBString.strColObservation] = drCommonTest[TACommonDBString.strColObservation].ToString();
            }
            else
            {
                drRptTest[TACommonDBString.strColObservation] = Convert.ToDecimal(drCommonTest[TACommonDBString.strColObservation].ToString()).ToString(TACommon.strTA2ColsFormat);
            }

            if (drCommonTest[TACommonDBString.strColSpecification].ToString().Equals(""))
            {
                drRptTest[TACommonDBString.strColSpecification] = drCommonTest[TACommonDBString.strColSpecification].ToString();
            }
            else
            {
                drRptTest[TACommonDBString.strColSpecification] = Convert.ToDecimal(drCommonTest[TACommonDBString.strColSpecification].ToString()).ToString(TACommon.strTA2ColsFormat);
            }

            if (drCommonTest[TACommonDBString.strColPlusTol].ToString().Equals(""))
            {
                drRptTest[TACommonDBString.strColPlusTol] = drCommonTest[TACommonDBString.strColPlusTol].ToString();
            }
            else
            {
                drRptTest[TACommonDBString.strColPlusTol] = Convert.ToDecimal(drCommonTest[TACommonDBString.strColPlusTol].ToString()).ToString(TACommon.strTA2ColsFormat);
            }
            
            if (drCommonTest[TACommonDBString.strColMinusTol].ToString().Equals(""))
            {
                drRptTest[TACommonDBString.strColMinusTol] = drCommonTest[TACommonDBString.strColMinusTol].ToString();
            }
            else
            {
                drRptTest[TACommonDBString.strColMinusTol] = Convert.ToDecimal(drCommonTest[TACommonDBString.strColMinusTol].ToString()).ToString(TACommon.strTA2ColsFormat);
            }
            

        }

        public void ModifyDisplayProperties(DisplayProperties objDisplayProperties)
        {
            // Only the main section changes; all other display settings stay as the caller set
            // them.
            objDisplayProperties.MainSection = "TA2";
        }
        #endregion
    }
}
