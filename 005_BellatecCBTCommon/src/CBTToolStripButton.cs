namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines the toolbar icons of CBT application.
    /// </summary>
    public enum CBTToolStripButton
    {
        /// <summary>
        /// Defines the SIS Home.
        /// </summary>
        toolStripbtnHome,
        /// <summary>
        /// Defines the SIS Back
        /// </summary>
        toolStripbtnBack,
        /// <summary>
        /// Defines the SIS Forward navigation button.
        /// </summary>
        toolStripbtnForward,
        /// <summary>
        /// Defines the SIS Refresh
        /// </summary>
        toolStripbtnRefresh,
        /// <summary>
        /// Defines the Help button.
        /// </summary>
        toolStripbtnHelp,
        /// <summary>
        /// Defines the SIS Exit option.
        /// </summary>
        toolStripbtnExit,
        /// <summary>
        /// No operation.
        /// </summary>
        None
    }
}
