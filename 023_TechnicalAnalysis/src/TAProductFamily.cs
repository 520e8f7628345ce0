using System;
using System.Data;
using System.Windows.Forms;
using TechnicalAnalysis.Literals;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Loads product families for the combo box from a fixed file under the install folder.
    /// </summary>
    public class TAProductFamily
    {

        #region Product Family Combo Box Combo Box

        private DataTable dtProductFamily = null;

        /*===============================================================================================================
       * Method    Name     : PopulateProductFamily
       * Description 			      : This method helps to populate the product family combo box in the DailyInspection Form
       * Input Param                 : N/A
       * Output                      : N/A
       * ================================================================================================================*/
       public DataTable PopulateProductFamily()
       {
		try
		{
			TAXMLAccess oTAXmlAccess = new TAXMLAccess();
			//Read in the ProductFamily xml
			string strXMLPath = @"\Program Files\Pocket TA\ProductFamily.xml";
			// ReadXML returns null when the read fails, so .Tables throws here; the catch logs
			// that and returns null. This also replaces TACommon.dsTA with the product family
			// data.
			dtProductFamily = oTAXmlAccess.ReadXML(strXMLPath).Tables[DataNames.lrlProductFamily];
			return dtProductFamily;
		}
		catch(Exception ex)
		{
			ExceptionWriter.WriteToLog((int)BusinessModules.TAProductFamily,(int)ErrorTypes.FileIO,MethodName.lrlPopulateProductFamily,ex.Message);
			return null;
		}
	}
	#endregion
    }
}
