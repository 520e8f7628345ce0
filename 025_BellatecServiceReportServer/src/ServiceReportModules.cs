namespace Bellatec.ServiceReportServer
{

    /// <summary>
    /// Collection of constants used in the application.
    /// </summary>
    internal enum ServiceReportModules
    {
        #region Class Constants
        /// <summary>
        /// Main form
        /// </summary>
        frmMain = 100,

        /// <summary>
        /// Help Desk form
        /// </summary>
        frmHelpDesk = 101,

        /// <summary>
        /// Preferences form
        /// </summary>
        frmPreferences = 102,

        /// <summary>
        /// About form
        /// </summary>
        frmAbout = 103,

        /// <summary>
        /// Constants class
        /// </summary>
        Constants = 104,

        /// <summary>
        /// Helper class
        /// </summary>
        Helper = 105,

        /// <summary>
        /// Program class
        /// </summary>
        Program = 106
        #endregion Class Constants
    }
}
