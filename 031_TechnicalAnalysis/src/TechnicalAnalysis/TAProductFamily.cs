/*
 * Loads product family lists through an InspectionManager and returns the first table of the data
 * set it yields, either for all products or for a manufacturer, serial number prefix and range.
 * Both overloads write into the same instance fields, so when a fetch returns null the method
 * returns whatever table the previous call left, or the empty table created with the object. Any
 * exception, including a data set with no tables, is logged and gives a null result.
 */
using System;
using System.Data;
using Bellatec.TA.BusinessLayer;

namespace TechnicalAnalysis
{
    public class TAProductFamily
    {
        DataTable dtProductFamily = new DataTable();
        DataSet dsProductFamily = new DataSet();
        InspectionManager inspectionManager = new InspectionManager();
       
        /// <summary>
        /// Populate the Product Family.
        /// </summary>
        /// <returns>Returns a Datatable</returns>
        public DataTable PopulateProductFamily()
        {
            try
            {
                dsProductFamily = inspectionManager.FetchAllProductListDS();
                if (dsProductFamily != null)
                {
                    dtProductFamily = dsProductFamily.Tables[0];
                }
                return dtProductFamily;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(enumApplicationsId.Tools, LogLevel.Error, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                return null;
            }
        }
        public DataTable PopulateProductFamily(string manufacturer, string serialNoPrefix, int serialNoRange)
        {
            try
            {
                dsProductFamily = inspectionManager.FetchProductListDS(manufacturer,serialNoPrefix,serialNoRange);
                if (dsProductFamily != null)
                {
                    dtProductFamily = dsProductFamily.Tables[0];
                }
                return dtProductFamily;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(enumApplicationsId.Tools, LogLevel.Error, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
                return null;
            }
        }

        
    }
}
