namespace Bellatec.CBT.Common
{
    /// <summary>
    /// Defines menu items within SIS application.
    /// </summary>
    public enum CBTToolStripMenuItem
    {
        /// <summary>
        /// Defines Select Model menu item under File menu.
        /// </summary>
        toolStripMenuItemSelectModel,
        /// <summary>
        /// Defines send feedback menu item under File menu
        /// </summary>
        toolStripMenuItemFeedback,
        /// <summary>
        /// Defines Exit menu item under File menu.
        /// </summary>
        toolStripMenuItemExit,
        /// <summary>
        /// Defines Home menu item under navigation menu.
        /// </summary>
        toolStripMenuItemHome,
        /// <summary>
        /// Defines Back menu item under navigation menu.
        /// </summary>
        toolStripMenuItemBack,
        /// <summary>
        /// Defines Forward menu item under navigation menu.
        /// </summary>
        toolStripMenuItemForward,
        /// <summary>
        /// Defines Refresh menu item under navigation menu.
        /// </summary>
        toolStripMenuItemRefresh,
        /// <summary>
        /// Defines Preferences menu under Edit menu.
        /// </summary>
        toolStripMenuItemPreferences,
        /// <summary>
        /// Defines Help Topics menu item under Help menu.
        /// </summary>
        toolStripMenuItemHelpTopics,
        /// <summary>
        /// Defines HelpDesk menu item under Help menu.
        /// </summary>
        toolStripMenuItemHelpDesk,
        /// <summary>
        /// Defines the About CBT menu item under Help menu.
        /// </summary>
        toolStripMenuItemAboutCBT,
        /// <summary>
        /// No operation.
        /// </summary>
        None
    }
}
