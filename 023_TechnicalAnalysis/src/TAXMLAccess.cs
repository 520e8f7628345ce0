using System;
using System.Data;
using System.Xml;
using TechnicalAnalysis.Literals;
using System.Windows.Forms;

namespace TechnicalAnalysis
{
	/// <summary>
	/// This class implements the Pocket TA XML Access 
	/// </summary>
	public class TAXMLAccess
	{
		public string strXMLPath = string.Empty;

		#region ReadTaXml
		/*===============================================================================================================
        * Method Name    : ReadTAXml
        * Description    :The method will accept the xml path and read the xml into a dataset.
        * Parameter      : string strXMLPath : path of the xml file to be read .
        * Return Value   : DataSet
         ================================================================================================================*/

        public DataSet ReadXML(string strXMLPath)
        {
            try
            {
                DataSet dsReadXMLContents = new DataSet();

                XmlReaderSettings oSettings = new XmlReaderSettings();
                oSettings.DtdProcessing = DtdProcessing.Ignore;
                oSettings.XmlResolver = null;
                // DTDs are ignored and no resolver is set, so external entities and references are
                // not fetched while the file is read.
                using (XmlReader oReader = XmlReader.Create(strXMLPath, oSettings))
                {
                    dsReadXMLContents.ReadXml(oReader);
                }
                // Every successful read overwrites the shared dataset, including reads of files
                // that are not analyses.
                TACommon.dsTA = dsReadXMLContents;

                return dsReadXMLContents;
            }
            catch (Exception ex)
            {
                /*Write to error log*/
                ExceptionWriter.WriteToLog((int)BusinessModules.TAXMLAccess, (int)ErrorTypes.FileIO, MethodName.lrlReadXML, ex.Message);
                // Returns null when the file is missing or is not well-formed XML.
                return null;
            }
        }
        //End ReadTAXml

        public DataSet ReadUnitsXML(string strXMLPath)
        {
            try
            {
                DataSet dsReadXMLContents = new DataSet();

                XmlReaderSettings oSettings = new XmlReaderSettings();
                oSettings.DtdProcessing = DtdProcessing.Ignore;
                oSettings.XmlResolver = null;
                using (XmlReader oReader = XmlReader.Create(strXMLPath, oSettings))
                {
                    dsReadXMLContents.ReadXml(oReader);
                }
                // Stores the result in dsUnits, so the analysis dataset is left as it was.
                TACommon.dsUnits = dsReadXMLContents;

                return dsReadXMLContents;
            }
            catch (Exception ex)
            {
                /*Write to error log*/
                ExceptionWriter.WriteToLog((int)BusinessModules.TAXMLAccess, (int)ErrorTypes.FileIO, MethodName.lrlReadXML, ex.Message);
                return null;
            }
        }
        #endregion ReadTaXml
    }

}
