using System.Windows.Forms;
using TechnicalAnalysis.Literals;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Entry object; it builds its own inspection helper when it is created.
    /// </summary>
    public class TAMain
    {
        TAInspection oTAInspection = new TAInspection();

        #region Constructor
        /// <summary>
        /// Constructor for Opening TA from enterprise
        /// </summary>
        public TAMain()
        {
            // Clears the shared flag for an opened product family each time a new TAMain is made.
            TACommon.intProductFamilyOpened = 0;
        }
    }

    #endregion
}
