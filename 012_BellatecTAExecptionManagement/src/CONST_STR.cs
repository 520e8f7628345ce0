/*
 * Holds a Jet OLE DB connection string prefix, ending in Data Source= so a database path can be
 * appended.
 */
namespace Bellatec.TA.ExecptionManagement
{
    class CONST_STR
    {
        public const string CONNECTION_STR = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source=";
    }
}
