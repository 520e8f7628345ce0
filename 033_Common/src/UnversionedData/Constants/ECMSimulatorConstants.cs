/*
 * Holds the names and settings shared by the simulator's database code: the database file names,
 * the folder names, and the name and column definition of each table. Each definition is a
 * comma-separated list of column names and SQL types, meant to be put inside a table creation
 * statement next to the matching table name. Only the two identifiers at the top are const; the
 * rest are static fields, which are read at run time and can be reassigned by any code.
 */
using System;

namespace UnversionedData.Constants
{
    public static class ECMSimulatorConstants
    {
        public const string VARPREPID = "PREPID";  //used for identifying Pre/Post condition statement indentifier in SQL Queries
        public const string VARPOSTPID = "POSTPID";//used for identifying Pre/Post condition statement indentifier in SQL Queries

        /// <summary>
        /// The main database and the user database are separate files that use the same extension.
        /// </summary>
        public static string DATABASENAME = "ECMSimulatorDB.ocd";
        public static string USERDATABASENAME = "ECMSimulatorUserDB.ocd";
        public static string DB_APP_NAME = "BRIDEMEX ECM Simulator";
        public static string OFFBOARD_INFORMATION_DIR = "Offboard Information Products";
        public static string TRAINERDIRECTORY = "Trainer";
        public static string DATADIRECTORY = "Data";
        public static string SIMULATOR_USER_DB_DESCRIPTION = "ECM Simulator User Database";

        public static string VERSION_TABLE_NAME = "VersionInformation";
        /// <summary>
        /// The version table holds the two version numbers and a 64-bit timestamp.
        /// </summary>
        public static string VERSION_TABLE_DEFINITION = "V1 dword, V2 dword, " +
                                                        "TimeStamp qword";

        public static string QUERIES_TABLE_NAME = "RunTimeSelectQueries";
        /// <summary>
        /// Each stored query is a name of at most 255 characters and its SQL text.
        /// </summary>
        public static string QUERIES_TABLE_DEFINITION = "Name Char(255), " +
                                                        "SQL LongVarChar";

        public static string PLUGINS_TABLE_NAME = "Plugins";
        public static string PLUGINS_TABLE_DEFINITION = "Instance smallint, " +
                                                        "PluginID integer, " +
                                                        "Enabled boolean";
        
        public static string DIAGCODES_TABLE_NAME = "DiagnosticCodes";
        /// <summary>
        /// Instance and Datalink appear at the front of this definition as well as the PID, file
        /// and qualified data definitions, so their rows can be grouped the same way. The two RTC
        /// columns take a fixed 19 characters.
        /// </summary>
        public static string DIAGCODES_TABLE_DEFINITION = "Instance smallint, " +
                                                          "Datalink Byte, " +
                                                          "CID integer, " +
                                                          "FMI integer, " +
                                                          "Status integer, " +
                                                          "Count integer, " +
                                                          "First integer, " +
                                                          "Last integer, " +
                                                          "SecLvl integer, " +
                                                          "ActivationTime integer, " +
                                                          "RTCFirst Char(19), " +
                                                          "RTCLast char(19), " +
                                                          "HistogramData LongVarChar";

        public static string PIDVALUES_TABLE_NAME = "PIDValues";
        /// <summary>
        /// ECMTag is a 15-digit integer with no decimal places, and Value is stored as text of up
        /// to 250 characters.
        /// </summary>
        public static string PIDVALUES_TABLE_DEFINITION = "Instance smallint, " +
                                                          "Datalink Byte, " +
                                                          "PIDTag integer, " +
                                                          "Value varchar(250), " +
                                                          "ECMTag numeric(15, 0)";

        public static string BDTFILES_TABLE_NAME = "BDTFiles";
        public static string BDTFILES_TABLE_DEFINITION = "Instance smallint, " +
                                                         "BlockID integer, " +
                                                         "Index integer, " +
                                                         "File longvarchar";

        public static string QUALIFIEDDATA_TABLE_NAME = "QualifiedData";
        /// <summary>
        /// This uses the same columns as the PID values table, plus a DataType integer.
        /// </summary>
        public static string QUALIFIEDDATA_TABLE_DEFINITION = "Instance smallint, " +
                                                              "Datalink Byte, " +
                                                              "PIDTag integer, " +
                                                              "DataType integer, " +
                                                              "Value varchar(250), " +
                                                              "ECMTag numeric(15, 0)";

  
        //Verion and TOC parms
        public static int CurrentV1 = 1;
        /// <summary>
        /// The main database and the user database each have their own pair of version numbers, and
        /// these share their names with the V1 and V2 columns of the version table.
        /// </summary>
        public static int CurrentV2 = 3;
        public static int CurrentUserV1 = 1;
        public static int CurrentUserV2 = 1;
        /// <summary>
        /// This holds the same table name as VERSION_TABLE_NAME.
        /// </summary>
        public static string VERSIONINFO_TABLE_NAME = "VersionInformation";
        public static string RUNTIMESELECT_TABLE_NAME = "RuntimeSelectQueries";
    }
}
