/*
 * Numeric codes grouped by enum, each enum in its own thousand block (modules 1001–1007, screens
 * 2001–2006, error kinds 3001–3007, helpers 4001–4003, common 5001), so a logged code shows which
 * kind it is. Callers cast them to int for ExceptionWriter.WriteToLog, as TANavigation does with
 * BusinessModules.TANavigation and ErrorTypes.DataOperation.
 */
namespace TechnicalAnalysis
{
    public enum BusinessModules
    {
        TAHeader = 1001,
        TAInspection = 1002,
        TALanguage = 1003,
        TAMain = 1004,
        TANavigation = 1005,
        TAProductFamily = 1006,
        TAXMLAccess = 1007,

    }

    public enum UserInterface
    {
        EditTestTA1 = 2001,
        EditTestTA2 = 2002,
        TAPreferences = 2003,
        TALaunch = 2004,
        EditTestDaily = 2005,
        EditTestPM = 2006,
    }

    public enum ErrorTypes
    {
        DBSave = 3001,
        FileIO = 3002,
        DisplayOfControls = 3003,
        ControlData = 3004,
        General = 3005,
        DataOperation = 3006,
        RegistryRW = 3007,
    }

    public enum HelperClass
    {
        DBHelper = 4001,
        RegHelper = 4002,
        ErrorLogger = 4003,
    }

    public enum CommonModules
    {
        TACommon = 5001,
    }

    /// <summary>
    /// Inspection ids (position of the inspection in a template): TA1, TA2, Daily, PM.
    /// </summary>
    public enum InspectionType
    {
        FirstTime = 0,
        Active = 1,
        Advanced = 2,
        Impactation = 3,
    }

    public enum InspectionId
    {
        StiffnessCheck = 3,
    }

    public enum Language
    {
        Undefined = 0,
    }

    // Column positions of TALaunch.dtTestsData and dtTemporaryPM.
    public enum COL_TESTS
    {
        Description = 1,
    }

    /// <summary>
    /// Ordinals Status 0 to Repairrecommendation 3 match the PM grid positions colPMGridStatus to
    /// colPMGridRepairRecommendation in DataColumns; Id 4 sits after them.
    /// </summary>
    public enum DataCol_TempPM
    {
        Status = 0,
        Description = 1,
        Comments = 2,
        Repairrecommendation = 3,
        Id = 4,
    }
}
