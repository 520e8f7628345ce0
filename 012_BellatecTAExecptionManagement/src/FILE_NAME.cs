/*
 * Holds the log file name TA.log as a constant visible only inside this assembly.
 */
namespace Bellatec.TA.ExecptionManagement
{
    class FILE_NAME
    {
        public const string TA_LOG = "TA.log";
    }
}
