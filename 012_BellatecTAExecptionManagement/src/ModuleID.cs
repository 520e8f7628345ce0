namespace Bellatec.TA.ExecptionManagement {
    #region COMMON MODULE
    /// <summary>
    /// <para>Enumeration of common modules</para>
    /// </summary>
    public enum CommonModules {
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TACommon = 5001,
        
    }
    #endregion

    #region BUSINESS MODULE
    /// <summary>
    /// <para>Enumeration of business modules</para>
    /// </summary>
    public enum BusinessModules {
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TAHeader = 1001,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TAInspection = 1002,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TALanguage = 1003,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TAMain = 1004,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TANavigation = 1005,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TAProductFamily = 1006,
        /// <summary>
        /// <para>Entire module</para>
        /// </summary>
        TAXMLAccess = 1007,
    }
    #endregion

    #region USER INTERFACE
    /// <summary>
    /// <para>Enumeration of user interface modules</para>
    /// </summary>
    public enum UserInterface {
        /// <summary>
        /// <para>Header tab container</para>
        /// </summary>
        ucTAHeaderContainer = 2001,
        /// <summary>
        /// <para>Inspection tab container</para>
        /// </summary>
        ucTANavigationInspection = 2002,
        /// <summary>
        /// <para>Report tab container</para>
        /// </summary>
        ucTAReport = 2003,
    }
    #endregion

    #region HELPER CLASS
    /// <summary>
    /// <para>Enumeration of helper classes</para>
    /// </summary>
    public enum HelperClass {
        /// <summary>
        /// <para>Entire database helper class</para>
        /// </summary>
        DBHelper = 4001,
        /// <summary>
        /// <para>Entire registry helper class</para>
        /// </summary>
        RegHelper = 4002,
        /// <summary>
        /// <para>Entire error management module</para>
        /// </summary>
        ErrorLogger = 4003,
   }
    #endregion

    #region ERROR TYPES
    /// <summary>
    /// <para>Enumeration of error types</para>
    /// </summary>
    public enum ErrorTypes {
        /// <summary>
        /// <para>Database write</para>
        /// </summary>
        DBSave = 3001, 
        /// <summary>
        /// <para>File IO</para>
        /// </summary>
        FileIO = 3002,        
        /// <summary>
        /// <para>Display of controls</para>
        /// </summary>
        DisplayOfControls = 3003,
        /// <summary>
        /// <para>Incorrect selection</para>
        /// </summary>
        ControlData = 3004,
        /// <summary>
        /// <para>General (if using default)</para>
        /// </summary>
        General = 3005,
        /// <summary>
        /// <para>Data Operation</para>
        /// </summary>
        DataOperation = 3006,
        /// <summary>
        /// <para>Registry Read/Write</para>
        /// </summary>
        RegistryRW = 3007
    }
    #endregion
}
