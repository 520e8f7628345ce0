/*
 * Reads XML files into DataSets and publishes them through shared TACommon fields: ReadXML fills
 * TACommon.dsTA and ReadUnitsXML fills TACommon.dsUnits. Both use a reader that ignores DTDs and
 * resolves no external resources. GetPrevFileTemplate works on the dsTA that ReadXML stored, so
 * ReadXML must succeed first; it clears result columns in place and returns that same shared set.
 * Failures are logged, and the shared fields keep their earlier value because they are assigned
 * only after a successful read.
 */
using System;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;

namespace TechnicalAnalysis
{
	public class TAXMLAccess
	{
		public string strXMLPath = "";
		public string strProductFamilyName = "";
		public string strFileName = "";


		
		/// <summary>
		/// The parameter hides the strXMLPath field, so the path read is always the argument.
		/// </summary>
		public DataSet ReadXML(string strXMLPath)
        {
            try
            {
                DataSet dsData = new DataSet();
                using (XmlReader xmlReader = CreateSafeReader(strXMLPath))
                {
                    dsData.ReadXml(xmlReader);
                }
                TACommon.dsTA = dsData;
                return dsData;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(enumApplicationsId.TA, LogLevel.Error, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
				return null;
            }
        }//END - ReadXML



		#region Functions added for Copy from previous functionality
		public DataSet GetPrevFileTemplate()
		{
			DataRowCollection drDataRows;			
			try
			{
				
				// If dsTA is null or lacks this table, the name lookup yields null and Rows
				// throws. The catch then shows a message box and returns null.
				drDataRows = TACommon.dsTA.Tables[TACommonDBString.strTblTest2].Rows;
				foreach (DataRow dr in drDataRows)
				{
					// Only columns present in the table are cleared, and each cleared cell becomes
					// an empty string, not DBNull.
					if(dr.Table.Columns.Contains(TACommonDBString.strFldStatus))
						dr[TACommonDBString.strFldStatus] = "";
					if(dr.Table.Columns.Contains(TACommonDBString.strFldObs))
						dr[TACommonDBString.strFldObs] = "";
					if(dr.Table.Columns.Contains(TACommonDBString.strFldComments))
						dr[TACommonDBString.strFldComments] = "";
					if(dr.Table.Columns.Contains(TACommonDBString.strFldRR))
						dr[TACommonDBString.strFldRR] = "";
				}
				return TACommon.dsTA;
			}
			catch (Exception ex)
			{
				MessageBox.Show("Some error occured while copying from old template. Couldn't copy from old template.");
				ExceptionWriter.WriteToLog(enumApplicationsId.TA, LogLevel.Error, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
				return null;
			}			
		}//END - GetPrevFileTemplate
		#endregion

        public void ReadUnitsXML(string strXMLPath)
        {
            try
            {
                DataSet dsUnits = new DataSet();
                using (XmlReader xmlReader = CreateSafeReader(strXMLPath))
                {
                    dsUnits.ReadXml(xmlReader);
                }
                TACommon.dsUnits = dsUnits;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog(enumApplicationsId.TA, LogLevel.Error, System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }//END - ReadUnitsXML

        private static XmlReader CreateSafeReader(string strXMLPath)
        {
            XmlReaderSettings settings = new XmlReaderSettings();
            // Ignore skips the DOCTYPE instead of rejecting the file, and a null XmlResolver keeps
            // any external entity or schema from being fetched.
            settings.DtdProcessing = DtdProcessing.Ignore;
            settings.XmlResolver = null;
            return XmlReader.Create(strXMLPath, settings);
        }

    }
}
