/*
 * Wraps an EdbObjClass engine object for an ECM simulator. It opens a main database and a writable
 * user database, runs SQL looked up by enum name, and maps each result row onto a buffer object by
 * reflection. The converted data is cached in nested dictionaries keyed by database datalink
 * number, tag, node or ID. Open must run first and succeed: it creates the engine instance, opens
 * and version-checks both databases, and fills the two query tables that every enum-based
 * SelectRows call needs. The static mutex is shared by all instances and can be re-entered by the
 * thread that owns it, which lets locked methods call other locked methods such as
 * GetECMTagAttributes or GetScaleFactor.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections;
using System.Text;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Threading;
using System.Resources;
using System.Xml.Serialization;

using UnversionedData.Functions;
using UnversionedData.Constants;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Common.Logging;
using Common.RuntimeUtility;
using EDBXLib;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Only one instance at a time can run Open. All instances share the static counter and mutex,
    /// but each keeps its own handles and caches.
    /// </summary>
    public class CEDbSimulatorDatabase
    {
        /// <summary>
        /// Counts instances that created an engine instance through Open. Open refuses to run while
        /// it is above zero, and Dispose tears the engine down only when it drops back to zero.
        /// </summary>
        private static int m_DBCount = 0;
        /// <summary>
        /// Guards database and cache access across all instances. WaitOne has no timeout here, so
        /// callers block until the mutex is free. A thread that already owns it can acquire it
        /// again, and each WaitOne must be matched by exactly one ReleaseMutex.
        /// </summary>
        private static Mutex m_DBMutex = new Mutex();
        /// <summary>
        /// When false, ModifyDatabase returns without reading or writing, so SaveDiagnosticCode,
        /// SavePIDValue and SaveBDTFile change nothing in the user database.
        /// </summary>
        private bool m_DBSaves = true;

        public CEDbSimulatorDatabase(ECMPlugin.Views.Enums.LANGUAGE CurrentLanguage, bool DBSaves)
        {
            m_DBSaves = DBSaves;
            m_Language = CurrentLanguage;
            // -999999 marks a handle that has not been obtained. Dispose and OpenDB compare
            // against it before closing or shutting anything down.
            m_DBInst = -999999;
            m_DB = -999999;
            m_UserDB = -999999;
            m_EdbDB = new EdbObjClass();
            m_DatabaseVersion = new DatabaseVersion();
            m_UserDatabaseVersion = new DatabaseVersion();
            m_RunTimeQueries = new Dictionary<DatabaseQueries, string>();
            m_UserDBRunTimeQueries = new Dictionary<UserDatabaseQueries, string>();
            m_CIDDescriptions = new Hashtable();
            m_MIDDescriptions = new Hashtable();
            m_DiagnosticCodeExceptions = new Hashtable();
            // The per-key caches start empty and fill lazily. The caches that hold one list or one
            // whole table stay null until their getter first runs: plugins, scale and unit
            // factors, parameter and PGN info, SPN and FMI descriptions, BDT definitions, data
            // simulations and PIDs without items.
            m_ItemNodeToItemMap = new Dictionary<int, Dictionary<ushort, Dictionary<uint, ushort>>>();
            m_ItemNodeToPIDMap = new Dictionary<int, Dictionary<ushort, Dictionary<ulong, KeyValuePair<uint, ushort>>>>();
            m_ItemAttributeMap = new Dictionary<int, Dictionary<uint, Dictionary<ushort, IItemAttributeV1>>>();
            m_ECMTagAttributes = new Dictionary<int, Dictionary<ulong,IECMTagAttributeV1>>();
            m_PIDAttributes = new Dictionary<int, Dictionary<ulong, IPIDAttributeV1>>();
            m_PIDDescriptions = new Dictionary<int, Dictionary<ulong, IPIDDescriptionV1>>();
            m_FeatureAttr = new Dictionary<int, Dictionary<string, Dictionary<ushort, IFeatureAttrsV1>>>();
            m_FeatureNodeToFeatureTag = new Dictionary<int, Dictionary<ushort, Dictionary<string, ushort>>>();
            m_FeatureGroups = new Dictionary<int, Dictionary<string, Dictionary<ushort, List<IFeatureGroupItemsV1>>>>();
            m_Applications = new Dictionary<int, List<IApplicationV1>>();
            m_ApplicationECMs = new Dictionary<int, List<IApplicationECMV1>>();
            m_ApplicationDiagnosticCodes = new Dictionary<int, Dictionary<int, CDiagnosticCodesV1>>();
            m_ApplicationBDTFiles = new Dictionary<int, Dictionary<ulong, List<IBDTFileV1>>>();
            m_CalCommands = new Dictionary<int, Dictionary<string, Dictionary<ushort, ITestCommandV1>>>();
        }

        /// <summary>
        /// Finalization falls back to Dispose. Dispose waits on the shared mutex and closes the
        /// shared databases if this was the last opened instance.
        /// </summary>
        ~CEDbSimulatorDatabase()
        {
            Dispose();
        }

        #region Properties

        public LANGUAGE CurrentLanguage
        {
            get { return m_Language; }
        }

        /// <summary>
        /// The numeric value of the language enum, formatted into the language-filtered queries:
        /// CID, MID, FMI and PID descriptions, diagnostic code exceptions and applications. The
        /// language is fixed at construction, so each cache built from those queries holds one
        /// language only.
        /// </summary>
        public int DatabaseLanguage
        {
            get { return Convert.ToInt32(m_Language); }
        }

        #endregion

        #region Public methods

        /// <summary>
        /// Wraps this shared database in a plugin database object for one instance number, without
        /// initializing it.
        /// </summary>
        public CPluginDatabaseV1 CreatePluginDatabase(int Instance)
        {
            return new CPluginDatabaseV1(this, Instance);
        }

        /// <summary>
        /// Same as the overload above, then Initialize is called. Its arguments come in a different
        /// order from this method's: datalink, device ID, application ID, simulation node.
        /// </summary>
        public CPluginDatabaseV1 CreatePluginDatabase(int Instance, DATALINK DataLink, int ApplicationID, ulong DeviceID, int SimulationNode)
        {
            CPluginDatabaseV1 NewDB = new CPluginDatabaseV1(this, Instance);
            NewDB.Initialize(DataLink, DeviceID, ApplicationID, SimulationNode);
            return NewDB;
        }

        /// <summary>
        /// Must be the first call, made on the first instance. It creates the engine instance and
        /// opens both databases, after which the query tables are ready. Both paths get the trainer
        /// and data subdirectories appended, so callers pass base directories. It throws if any
        /// instance has already opened.
        /// </summary>
        public void Open(string DatabasePath, string UserDatabasePath)
        {
            using (Logger l = new Logger("EDbSimulatorDatabase::Open"))
            {
                bool AcquiredMutex = false;

                try
                {
                    // The whole open sequence runs under the shared mutex, including OpenDB's
                    // version checks and any database rebuilds.
                    AcquiredMutex = m_DBMutex.WaitOne();

                    if (m_DBCount > 0)
                    {
                        throw new Exception("Only the first instance of CEDbSimulatorDatabase can open a new DB.");
                    }

                    // Both directory constants are appended in order, so the main database sits
                    // two levels below the given base path. The user database gets the same two
                    // levels under its own base path.
                    DatabasePath = System.IO.Path.Combine(DatabasePath, ECMSimulatorConstants.TRAINERDIRECTORY);
                    DatabasePath = System.IO.Path.Combine(DatabasePath, ECMSimulatorConstants.DATADIRECTORY);

                    UserDatabasePath = System.IO.Path.Combine(UserDatabasePath,
                                                               ECMSimulatorConstants.TRAINERDIRECTORY);

                    UserDatabasePath = System.IO.Path.Combine(UserDatabasePath,
                                                               ECMSimulatorConstants.DATADIRECTORY);

                    // The count is raised right after CreateInstance and before the error check.
                    // If opening fails later, Dispose still balances the count and shuts the
                    // instance down.
                    m_DBInst = m_EdbDB.CreateInstance();
                    m_DBCount++;

                    // OpenDB runs only when ParseReturnValue accepts the engine's last error code
                    // against 0. The remaining arguments are handed to the logger as they stand.
                    if (l.ParseReturnValue(0, m_EdbDB.m_LastError, true,
                                        "CreateInstance failure"))
                    {
                        OpenDB(DatabasePath, ECMSimulatorConstants.DATABASENAME, 
                                UserDatabasePath, ECMSimulatorConstants.USERDATABASENAME);
                    }
                }
                finally
                {
                    // The mutex is released only when WaitOne succeeded, because releasing a mutex
                    // this thread does not own throws.
                    if (AcquiredMutex)
                    {
                        m_DBMutex.ReleaseMutex();
                    }
                }
            }
        }

        /// <summary>
        /// Decrements the shared open count for an instance that created an engine instance. When
        /// the count reaches zero, both databases and the engine instance are closed. An instance
        /// that never ran Open leaves the count alone.
        /// </summary>
        public void Dispose()
        {
            bool AcquiredMutex = m_DBMutex.WaitOne();

            // Released once: a later finalizer run would count this instance off again.
            GC.SuppressFinalize(this);

            try
            {
                if (AcquiredMutex)
                {
                    // Only Open sets m_DBInst, so this check skips instances that never opened
                    // anything.
                    if (m_DBInst != -999999)
                    {
                        m_DBCount--;

                        // Only the last instance to go closes the handles; earlier ones leave the
                        // engine open.
                        if (m_DBCount == 0)
                        {
                            if (m_DB != -999999)
                            {
                                m_EdbDB.CloseDb(m_DB);
                            }

                            if (m_UserDB != -999999)
                            {
                                m_EdbDB.CloseDb(m_UserDB);
                            }

                            // Shutdown comes after both CloseDb calls, because both handles were
                            // opened on this engine instance.
                            m_EdbDB.ShutdownInstance(m_DBInst);
                        }
                    }
                }
            }
            finally
            {
                if (AcquiredMutex)
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// The main version must match CurrentV1 exactly and have a V2 no smaller than CurrentV2.
        /// For example, with constants 3 and 2, a database at 3.5 passes, 3.1 fails on V2, and 4.2
        /// fails on V1. The values compared are the ones CheckDBVersions stored.
        /// </summary>
        public bool IsExpectedVersion()
        {
            bool IsExpected = false;

            using (Logger l = new Logger("EDbSimulatorDatabase::IsExpectedVersion"))
            {
                if ((ECMSimulatorConstants.CurrentV1 == m_DatabaseVersion.V1) &&
                    (ECMSimulatorConstants.CurrentV2 <= m_DatabaseVersion.V2))
                {
                    IsExpected = true;
                }
            }

            return IsExpected;
        }

        /// <summary>
        /// Applies the same rule as IsExpectedVersion to the user database, against CurrentUserV1
        /// and CurrentUserV2. When this fails, OpenDB recreates the user database rather than
        /// throwing.
        /// </summary>
        public bool IsExpectedUserVersion()
        {
            bool IsExpected = false;

            using (Logger l = new Logger("EDbSimulatorDatabase::IsExpectedVersion"))
            {
                if ((ECMSimulatorConstants.CurrentUserV1 == m_UserDatabaseVersion.V1) &&
                    (ECMSimulatorConstants.CurrentUserV2 <= m_UserDatabaseVersion.V2))
                {
                    IsExpected = true;
                }
            }

            return IsExpected;
        }

        #region Grid Gauge wrappers

        /// <summary>
        /// Gives the multiplication factor and offset of a unit index. On the first call the whole
        /// unit-factor table is read into m_UnitScalingAndOffset, keeping only the first row per
        /// UnitIndex. A missing index returns false with factor 1 and offset 0, the same values
        /// GetPIDAttributes falls back to.
        /// </summary>
        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            bool Found = false;

            // Defaults are set before waiting, so the out values are always assigned, found or
            // not.
            ScaleFactor = 1;
            Offset = 0;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_UnitScalingAndOffset == null)
                    {
                        m_UnitScalingAndOffset = new Dictionary<int, UnitFactorsBuffer>();
                        List<UnitFactorsBuffer> UnitFactors = SelectRows<UnitFactorsBuffer>(DatabaseQueries.UnitFactors, null);

                        for (int i = 0; i < UnitFactors.Count; i++)
                        {
                            if (m_UnitScalingAndOffset.ContainsKey(UnitFactors[i].UnitIndex) == false)
                            {
                                m_UnitScalingAndOffset.Add(UnitFactors[i].UnitIndex, UnitFactors[i]);
                            }
                        }
                    }

                    // The assignment inside the condition records whether the index exists, and
                    // the factors are copied only in that case.
                    if (Found = m_UnitScalingAndOffset.ContainsKey(Index))
                    {
                        UnitFactorsBuffer Factors = m_UnitScalingAndOffset[Index];
                        ScaleFactor = Factors.MultiplicationFactor;
                        Offset = Factors.UnitOffset;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Found;
        }

        /// <summary>
        /// Follows the same lazy whole-table pattern as GetUnitScalingAndOffset, for scale factors
        /// keyed by ScaleIndex. An unknown index returns false with a factor of 1.0.
        /// </summary>
        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            bool Found = false;

            ScaleFactor = 1.0;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_ScaleFactors == null)
                    {
                        m_ScaleFactors = new Dictionary<int, ScaleFactorBuffer>();
                        List<ScaleFactorBuffer> ScaleFactors = SelectRows<ScaleFactorBuffer>(DatabaseQueries.ScaleFactors, null);

                        for (int i = 0; i < ScaleFactors.Count; i++)
                        {
                            if (m_ScaleFactors.ContainsKey(ScaleFactors[i].ScaleIndex) == false)
                            {
                                m_ScaleFactors.Add(ScaleFactors[i].ScaleIndex, ScaleFactors[i]);
                            }
                        }
                    }

                    if (Found = m_ScaleFactors.ContainsKey(Index))
                    {
                        ScaleFactorBuffer ScaleFactorData = m_ScaleFactors[Index];
                        ScaleFactor = ScaleFactorData.MultiplicationFactor;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Found;
        }

        #endregion

        #region Plugin Database Calls

        /// <summary>
        /// Builds the plugin list from the main database once and returns the same cached list on
        /// later calls. Each plugin ID column must parse as a Guid, or the Guid constructor throws.
        /// IsLoaded starts from the Required column and is true only when that column begins with
        /// Y.
        /// </summary>
        public List<IPluginDataV1> GetAllAvailablePlugins()
        {
            IPluginDataV1 PluginItem = null;

            if (m_AllPlugins == null)
            {
                List<PluginsBuffer> Plugins = SelectRows<PluginsBuffer>(DatabaseQueries.Plugins, null);

                m_AllPlugins = new List<IPluginDataV1>(Plugins.Count);

                for (int i = 0; i < Plugins.Count; i++)
                {
                    PluginItem = new CPluginDataV1(Plugins[i].PluginPath, Plugins[i].PluginName, new Guid(Plugins[i].PluginID), Plugins[i].Priority);
                    PluginItem.IsLoaded = ConvertEDBBoolToBool(Plugins[i].Required);
                    m_AllPlugins.Add(PluginItem);
                }
            }

            return m_AllPlugins;
        }

        /// <summary>
        /// Reads the user database on every call for the given instance. Returns the IDs of plugins
        /// whose Enabled column starts with Y. Disabled plugins are absent rather than false, and a
        /// repeated ID is kept once.
        /// </summary>
        public void GetAllEnabledPlugins(int Instance, out Dictionary<Guid, bool> Plugins)
        {
            Plugins = new Dictionary<Guid, bool>();

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    Guid PluginID;

                    List<PluginsEnabledBuffer> TempPlugins = SelectRows<PluginsEnabledBuffer>(UserDatabaseQueries.PluginsEnabled, Instance.ToString());

                    for (int i = 0; i < TempPlugins.Count; i++)
                    {
                        if (ConvertEDBBoolToBool(TempPlugins[i].Enabled))
                        {
                            PluginID = new Guid(TempPlugins[i].PluginID);

                            if (Plugins.ContainsKey(PluginID) == false)
                            {
                                Plugins.Add(PluginID, true);
                            }
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        #endregion

        #region General Application Data wrappers

        /// <summary>
        /// Returns the CID descriptions for one datalink in the current language, loaded once per
        /// database datalink number and kept in a Hashtable. Every later call for that datalink
        /// returns the same list object, so a change one caller makes to it is seen by all callers.
        /// </summary>
        public List<ICIDDescriptionsV1> GetCIDDescriptions(DATALINK Datalink)
        {
            ICIDDescriptionsV1 CIDDescriptionItem = null;
            List<ICIDDescriptionsV1> CIDDescriptionList = new List<ICIDDescriptionsV1>();
            // The datalink is converted before locking, so an unknown datalink goes to the
            // logger's exception path without taking the mutex.
            int DatabaseDatalink = GetDatabaseDatalink(Datalink);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_CIDDescriptions.Contains(DatabaseDatalink) == false)
                    {
                        List<CCIDDescriptionsBuffer> CIDDescriptions = SelectRows<CCIDDescriptionsBuffer>(DatabaseQueries.CIDDescriptions,
                            DatabaseDatalink.ToString(), DatabaseLanguage.ToString());

                        CIDDescriptionList = new List<ICIDDescriptionsV1>(CIDDescriptions.Count);

                        for (int i = 0; i < CIDDescriptions.Count; i++)
                        {
                            CIDDescriptionItem = new CCIDDescriptionsV1(CIDDescriptions[i].AftermarketID,
                                CIDDescriptions[i].CID, CIDDescriptions[i].CIDDescription);
                            CIDDescriptionList.Add(CIDDescriptionItem);
                        }

                        m_CIDDescriptions.Add(DatabaseDatalink, CIDDescriptionList);
                    }
                    else
                    {
                        CIDDescriptionList = (List<ICIDDescriptionsV1>)m_CIDDescriptions[DatabaseDatalink];
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return CIDDescriptionList;
        }

        /// <summary>
        /// SPN descriptions depend on neither datalink nor language: the query takes no parameters.
        /// The first call fills the single cached list, which is returned from then on.
        /// </summary>
        public List<ISPNDescriptionsV1> GetSPNDescriptions()
        {
            ISPNDescriptionsV1 SPNDescriptionItem = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_SPNDescriptions == null)
                    {
                        List<CSPNDescriptionsBuffer> SPNDescriptions = SelectRows<CSPNDescriptionsBuffer>(DatabaseQueries.SPNDescriptions, null);

                        m_SPNDescriptions = new List<ISPNDescriptionsV1>(SPNDescriptions.Count);

                        for (int i = 0; i < SPNDescriptions.Count; i++)
                        {
                            SPNDescriptionItem = new CSPNDescriptionsV1(SPNDescriptions[i].AftermarketID,
                                SPNDescriptions[i].SPN, SPNDescriptions[i].SPNDescription);
                            m_SPNDescriptions.Add(SPNDescriptionItem);
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return m_SPNDescriptions;
        }

        /// <summary>
        /// Resolves a test command in three steps: ECM tag to feature node, feature tag within that
        /// node to feature ID, then tag and ID in m_CalCommands. Only FillTestCommands fills that
        /// map. So this returns false for a datalink FillTestCommands has not run for, even when
        /// the database holds the command.
        /// </summary>
        public bool GetTestCommand(DATALINK Datalink, UInt64 ECMTag, string FeatureTag,
                                    out ITestCommandV1 FoundTestCommand)
        {
            bool TagFound = false;
            IECMTagAttributeV1 ECMAttribute;
            ushort FeatureID;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            FoundTestCommand = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    // Short-circuit order matters: ECMAttribute is used only after
                    // GetECMTagAttributes returns true.
                    if (GetECMTagAttributes(Datalink, ECMTag, out ECMAttribute) &&
                        GetFeatureIDFromNodeAndTag(DBDatalink, ECMAttribute.FeatureNode, FeatureTag, out FeatureID))
                    {
                        TagFound = GetCalibrationCommandTagAndID(DBDatalink, FeatureTag, FeatureID, out FoundTestCommand);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return TagFound;
        }

        /// <summary>
        /// A pure cache lookup in m_CalCommands by database datalink, then feature tag, then
        /// feature ID. It never queries the database and takes no lock itself, relying on the
        /// caller's.
        /// </summary>
        protected bool GetCalibrationCommandTagAndID(int DBDatalink, string FeatureTag, ushort FeatureID,
                        out ITestCommandV1 FoundCalCommand)
        {
            bool TagFound = false;
            Dictionary<string, Dictionary<ushort, ITestCommandV1>> CalibrationCommandObjects;
            Dictionary<ushort, ITestCommandV1> ObjectsByFeatureID;

            FoundCalCommand = null;

            if (m_CalCommands.TryGetValue(DBDatalink, out CalibrationCommandObjects) &&
                CalibrationCommandObjects.TryGetValue(FeatureTag, out ObjectsByFeatureID))  
            {
                TagFound = ObjectsByFeatureID.TryGetValue(FeatureID, out FoundCalCommand);
            }

            return TagFound;
        }

        /// <summary>
        /// Rebuilds the test commands of one datalink, application and ECM tag from eight queries,
        /// replacing whatever m_CalCommands held for that datalink. A command is a feature tag and
        /// feature ID pair, and its rows become its steps. Earlier passes take priority: once a
        /// pair has rows in one pass, rows for that pair in any later pass are ignored.
        /// </summary>
        public void FillTestCommands(DATALINK DataLink, int ApplicationID, ulong ECMTag)
        {
            List<CCalibrationCommandsBuffer> CalCommands = null;
            Dictionary<ushort, ITestCommandV1> ObjectsByFeatureID;
            CTestCommandV1 CalCommand;
            ITestCommandV1 BaseCalCommand;
            CCalStepCommandV1 CalCommandStep;
            int DBDatalink = GetDatabaseDatalink(DataLink);
            int NewDBDatalink = DBDatalink;
            Dictionary<string, Dictionary<short, short>> CompleteFeatureTagList = new Dictionary<string, Dictionary<short, short>>();
            Dictionary<string, Dictionary<short, short>> CurrentFeatureTagList = new Dictionary<string, Dictionary<short, short>>();
            Dictionary<short, short> CurrentFeatureIDList;
            bool FeatureTagExistsInCurrentList;
            bool FeatureIDExistsInCurrentList;
            Dictionary<string, Dictionary<ushort, ITestCommandV1>> CalibrationCommandObjects = new Dictionary<string, Dictionary<ushort, ITestCommandV1>>();

            // The old entry is removed first, and the new map is added only after all passes. An
            // exception during the passes therefore leaves this datalink with no commands at all.
            m_CalCommands.Remove(DBDatalink);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    // Loop % 4 picks one of four parameter sets, and passes 4 to 7 repeat them
                    // with 0 as the database datalink. The order is: datalink, application and ECM
                    // tag; then datalink, application and the literal 0; then datalink, the
                    // literal -1 and ECM tag; then datalink, -1 and 0.
                    for (int Loop = 0; Loop < 8; Loop++)
                    {
                        switch (Loop % 4)
                        {
                            case 0:
                                CalCommands = SelectRows<CCalibrationCommandsBuffer>(
                                    DatabaseQueries.TestCommands, NewDBDatalink.ToString(),
                                    ApplicationID.ToString(), ECMTag.ToString());
                                break;
                            case 1:
                                CalCommands = SelectRows<CCalibrationCommandsBuffer>(
                                    DatabaseQueries.TestCommands, NewDBDatalink.ToString(),
                                    ApplicationID.ToString(), "0");
                                break;
                            case 2:
                                CalCommands = SelectRows<CCalibrationCommandsBuffer>(
                                    DatabaseQueries.TestCommands, NewDBDatalink.ToString(),
                                    "-1", ECMTag.ToString());
                                break;
                            case 3:
                                CalCommands = SelectRows<CCalibrationCommandsBuffer>(
                                    DatabaseQueries.TestCommands, NewDBDatalink.ToString(),
                                    "-1", "0");
                                break;
                        }

                        // Each row falls into one of three cases. If its pair was already seen in
                        // this pass, it adds another step. If the pair was seen in an earlier
                        // pass, it is skipped. A new pair is recorded in the current pass list.
                        // Example: rows X/5 step 1 and X/5 step 2 in pass 0 give one command with
                        // two steps. A later X/5 row in pass 1 is skipped, while X/6 in pass 1
                        // becomes a new command.
                        for (int DataLoop = 0; DataLoop < CalCommands.Count; DataLoop++)
                        {
                            FeatureIDExistsInCurrentList = false;

                            if ((FeatureTagExistsInCurrentList =
                                    CurrentFeatureTagList.TryGetValue(CalCommands[DataLoop].FeatureTag,
                                                                      out CurrentFeatureIDList)) &&
                                (FeatureIDExistsInCurrentList =
                                    CurrentFeatureIDList.ContainsKey(CalCommands[DataLoop].FeatureID)))
                            {
                                // The cal command steps are in multiple DBCalCommand records, with the same feature tag/id
                                // process them & add them all to the same Cal Command.
                            }
                            else if (CompleteFeatureTagList.TryGetValue(CalCommands[DataLoop].FeatureTag, out CurrentFeatureIDList) &&
                                    CurrentFeatureIDList.ContainsKey(CalCommands[DataLoop].FeatureID))
                            {
                                // This cal command has already been processed
                                continue;
                            }

                            // Records the pair for this pass. The first branch handles a tag not
                            // yet seen in this pass; the second handles a known tag with a new ID.
                            if (FeatureTagExistsInCurrentList == false)
                            {
                                CurrentFeatureIDList = new Dictionary<short, short>();
                                CurrentFeatureTagList.Add(CalCommands[DataLoop].FeatureTag, CurrentFeatureIDList);
                                CurrentFeatureIDList.Add(CalCommands[DataLoop].FeatureID, CalCommands[DataLoop].FeatureID);
                            }
                            else if (FeatureIDExistsInCurrentList == false)
                            {
                                // This should be unlikely...
                                CurrentFeatureIDList = CurrentFeatureTagList[CalCommands[DataLoop].FeatureTag];
                                CurrentFeatureIDList.Add(CalCommands[DataLoop].FeatureID, CalCommands[DataLoop].FeatureID);
                            }

                            // A command object is created the first time its pair appears and
                            // looked up again for each further step row.
                            if (CalibrationCommandObjects.TryGetValue(CalCommands[DataLoop].FeatureTag, out ObjectsByFeatureID) == false)
                            {
                                ObjectsByFeatureID = new Dictionary<ushort, ITestCommandV1>();
                                CalibrationCommandObjects.Add(CalCommands[DataLoop].FeatureTag, ObjectsByFeatureID);
                            }
                            if (ObjectsByFeatureID.TryGetValue((ushort)CalCommands[DataLoop].FeatureID, out BaseCalCommand) == false)
                            {
                                BaseCalCommand = new CTestCommandV1();
                                ObjectsByFeatureID.Add((ushort)CalCommands[DataLoop].FeatureID, BaseCalCommand);
                            }

                            // The cast holds because every entry in this local map was created
                            // just above as a CTestCommandV1.
                            CalCommand = (CTestCommandV1)BaseCalCommand;

                            // If the step constructor rejects a row with ArgumentException, the
                            // error is rethrown with the row's tag, ID, step and state, keeping
                            // the original as the inner exception. This aborts the whole fill.
                            try
                            {
                                CalCommandStep = new CCalStepCommandV1(CalCommands[DataLoop].StepNumber,
                                    CalCommands[DataLoop].State, CalCommands[DataLoop].Commands);
                            }
                            catch(System.ArgumentException e)
                            {
                                throw new ArgumentException(
                                    string.Format("Error processing cal command:  FeatureTag: {0}.  FeatureID: {1:d}.  Step: {2:d}. State: {3:d}.\r\n{4}", 
                                    CalCommands[DataLoop].FeatureTag, CalCommands[DataLoop].FeatureID,
                                    CalCommands[DataLoop].StepNumber, CalCommands[DataLoop].State, e.Message), e);
                            }

                            CalCommand.AddStepCommand(CalCommandStep);
                        }

                        // Add the features processed for the current instance to the complete list of
                        // features processed
                        foreach (KeyValuePair<string, Dictionary<short, short>> FT in CurrentFeatureTagList)
                        {
                            // Merging after the pass, not during it, lets later rows of the same
                            // pair within one pass still count as steps instead of being skipped.
                            if (CompleteFeatureTagList.TryGetValue(FT.Key, out CurrentFeatureIDList) == false)
                            {
                                CurrentFeatureIDList = new Dictionary<short, short>();
                                CompleteFeatureTagList.Add(FT.Key, CurrentFeatureIDList);
                            }

                            foreach (short FID in FT.Value.Values)
                            {
                                // Add never meets a duplicate here. A pair already in the complete
                                // list was skipped during the pass and never reached the current
                                // list.
                                CurrentFeatureIDList.Add(FID, FID);
                            }
                        }

                        CurrentFeatureTagList.Clear();

                        // After the fourth pass the datalink parameter switches to 0 for the
                        // remaining four. The results are still stored under the caller's
                        // datalink.
                        if (Loop == 3)
                        {
                            NewDBDatalink = 0;
                        }
                    }

                    m_CalCommands.Add(DBDatalink, CalibrationCommandObjects);
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// FMI descriptions are filtered by language only and cached once in a single list shared
        /// by all datalinks.
        /// </summary>
        public List<IFMIDescriptionsV1> GetFMIDescriptions()
        {
            IFMIDescriptionsV1 FMIDescriptionItem = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_FMIDescriptions == null)
                    {
                        List<CFMIDescriptionsBuffer> FMIDescriptions = SelectRows<CFMIDescriptionsBuffer>(DatabaseQueries.FMIDescriptions,
                            DatabaseLanguage.ToString());

                        m_FMIDescriptions = new List<IFMIDescriptionsV1>(FMIDescriptions.Count);

                        for (int i = 0; i < FMIDescriptions.Count; i++)
                        {
                            FMIDescriptionItem = new CFMIDescriptionsV1(FMIDescriptions[i].AftermarketID,
                                FMIDescriptions[i].FMI, FMIDescriptions[i].FMIDescription);
                            m_FMIDescriptions.Add(FMIDescriptionItem);
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return m_FMIDescriptions;
        }

        /// <summary>
        /// Uses the same per-datalink Hashtable caching as GetCIDDescriptions, for MID
        /// descriptions. The objects built carry only the MID and its text.
        /// </summary>
        public List<IMIDDescriptionsV1> GetMIDDescriptions(DATALINK Datalink)
        {
            IMIDDescriptionsV1 MIDDescriptionItem = null;
            List<IMIDDescriptionsV1> MIDDescriptionsList = new List<IMIDDescriptionsV1>();
            int DatabaseDatalink = GetDatabaseDatalink(Datalink);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_MIDDescriptions.Contains(DatabaseDatalink) == false)
                    {
                        List<CMIDDescriptionsBuffer> MIDDescriptions = SelectRows<CMIDDescriptionsBuffer>(DatabaseQueries.MIDDescriptions,
                            DatabaseDatalink.ToString(), DatabaseLanguage.ToString());

                        MIDDescriptionsList = new List<IMIDDescriptionsV1>(MIDDescriptions.Count);

                        for (int i = 0; i < MIDDescriptions.Count; i++)
                        {
                            MIDDescriptionItem = new CMIDDescriptionsV1(MIDDescriptions[i].MID, MIDDescriptions[i].MIDDescription);
                            MIDDescriptionsList.Add(MIDDescriptionItem);
                        }

                        m_MIDDescriptions.Add(DatabaseDatalink, MIDDescriptionsList);
                    }
                    else
                    {
                        MIDDescriptionsList = (List<IMIDDescriptionsV1>)m_MIDDescriptions[DatabaseDatalink];
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return MIDDescriptionsList;
        }

        /// <summary>
        /// Uses the same per-datalink caching as GetCIDDescriptions. Each exception pairs a CID and
        /// an FMI with a description and an aftermarket ID.
        /// </summary>
        public List<IDiagnosticCodeExceptionsV1> GetDiagnosticCodeExceptions(DATALINK Datalink)
        {
            IDiagnosticCodeExceptionsV1 DiagnosticCodeExceptionItem = null;
            List<IDiagnosticCodeExceptionsV1> DiagnosticCodeExceptionsList = new List<IDiagnosticCodeExceptionsV1>();
            int DatabaseDatalink = GetDatabaseDatalink(Datalink);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_DiagnosticCodeExceptions.Contains(DatabaseDatalink) == false)
                    {
                        List<CDiagnosticCodeExceptionsBuffer> DiagnosticCodeExceptions = SelectRows<CDiagnosticCodeExceptionsBuffer>(DatabaseQueries.DiagnosticCodeExceptions,
                            DatabaseDatalink.ToString(), DatabaseLanguage.ToString());

                        DiagnosticCodeExceptionsList = new List<IDiagnosticCodeExceptionsV1>(DiagnosticCodeExceptions.Count);

                        for (int i = 0; i < DiagnosticCodeExceptions.Count; i++)
                        {
                            DiagnosticCodeExceptionItem = new CDiagnosticCodeExceptionsV1(DiagnosticCodeExceptions[i].AftermarketID,
                                DiagnosticCodeExceptions[i].CID, DiagnosticCodeExceptions[i].FMI,
                                DiagnosticCodeExceptions[i].Description);
                            DiagnosticCodeExceptionsList.Add(DiagnosticCodeExceptionItem);
                        }

                        m_DiagnosticCodeExceptions.Add(DatabaseDatalink, DiagnosticCodeExceptionsList);
                    }
                    else
                    {
                        DiagnosticCodeExceptionsList = (List<IDiagnosticCodeExceptionsV1>)m_DiagnosticCodeExceptions[DatabaseDatalink];
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return DiagnosticCodeExceptionsList;
        }

        #endregion

        #region DB Data Information wrappers

        /// <summary>
        /// Looks up parameter layout by PID. The first call loads the whole parameter table into
        /// two maps: PID to parameter, where the first row per PID wins, and PGN to every parameter
        /// in that PGN, in query order. GetParametersFromPGN reads the second map.
        /// </summary>
        public bool GetParameterInfo(ulong PIDTag, out IParameterInfoV1 ParamInfo)
        {
            bool PIDFound = false;
            IParameterInfoV1 ParameterItem = null;
            // A truncating cast: only the low 32 bits are used, so a tag of 0x100000005 is looked
            // up as 5.
            UInt32 PID = (UInt32)PIDTag;

            ParamInfo = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_ParameterInfo == null)
                    {
                        List<CParameterInfoBuffer> ParameterInfo = 
                                SelectRows<CParameterInfoBuffer>(DatabaseQueries.ParameterInfo);
                        m_ParameterInfo = new Dictionary<uint, IParameterInfoV1>(ParameterInfo.Count);
                        m_PGNsToParameters = new Dictionary<uint, List<IParameterInfoV1>>(ParameterInfo.Count);
                        List<IParameterInfoV1> ParametersByPGN;

                        for (int i = 0; i < ParameterInfo.Count; i++)
                        {
                            ParameterItem = new CParameterInfoV1((uint)ParameterInfo[i].PIDTag,
                                (uint)ParameterInfo[i].PGNTag, ParameterInfo[i].DataStartBit, ParameterInfo[i].DataBitLength,
                                ParameterInfo[i].SegmentNumber, ParameterInfo[i].ParameterNumber);

                            if (m_ParameterInfo.ContainsKey((uint)ParameterInfo[i].PIDTag) == false)
                            {
                                m_ParameterInfo.Add((uint)ParameterInfo[i].PIDTag, ParameterItem);
                            }

                            if(m_PGNsToParameters.ContainsKey((uint)ParameterInfo[i].PGNTag) == false)
                            {
                                ParametersByPGN = new List<IParameterInfoV1>();
                                m_PGNsToParameters.Add((uint)ParameterInfo[i].PGNTag, ParametersByPGN);
                            }
                            else
                            {
                                ParametersByPGN = m_PGNsToParameters[(uint)ParameterInfo[i].PGNTag];
                            }

                            // Every row is added to its PGN list, including rows whose PID was a
                            // duplicate and so was not stored in m_ParameterInfo.
                            ParametersByPGN.Add(ParameterItem);
                        }
                    }

                    if (m_ParameterInfo.ContainsKey(PID))
                    {
                        ParamInfo = m_ParameterInfo[PID];
                        PIDFound = true;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return PIDFound;
        }

        /// <summary>
        /// Copies the parameters of one PGN into a new list, so callers can change the result
        /// without touching the cache. An unknown PGN gives an empty list.
        /// </summary>
        public List<IParameterInfoV1>GetParametersFromPGN(UInt32 PGNTag)
        {
            List<IParameterInfoV1> PGNParameters = new List<IParameterInfoV1>();
            IParameterInfoV1 ParamInfo = null;

            // GetParameterInfo is called with PID 0 only to load both maps; its result is
            // discarded. This check runs before any lock is taken.
            if (m_PGNsToParameters == null)
            {
                GetParameterInfo(0, out ParamInfo);
            } 

            if(m_PGNsToParameters.ContainsKey(PGNTag))
            {
                foreach (IParameterInfoV1 Param in m_PGNsToParameters[PGNTag])
                {
                    PGNParameters.Add(Param);
                }
            }

            return PGNParameters;
        }

        /// <summary>
        /// Loads the whole PGN table on the first call, keyed by PGN tag with the first row per tag
        /// winning. An unknown tag returns false and null.
        /// </summary>
        public bool GetPGNInfo(uint PGNTag, out IPGNInfoV1 PGNInfo)
        {
            bool PGNFound = false;

            PGNInfo = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_PGNInfo == null)
                    {
                        IPGNInfoV1 TempPGNInfo;
                        List<CPGNInfoBuffer> PGNInfoResults = 
                                SelectRows<CPGNInfoBuffer>(DatabaseQueries.PGNInfo);
                        m_PGNInfo = new Dictionary<uint, IPGNInfoV1>(PGNInfoResults.Count);

                        for (int i = 0; i < PGNInfoResults.Count; i++)
                        {
                            TempPGNInfo = new CPGNInfoV1((uint)PGNInfoResults[i].PGNTag, PGNInfoResults[i].DataSize);

                            if (m_PGNInfo.ContainsKey(TempPGNInfo.PGNTag) == false)
                            {
                                m_PGNInfo.Add(TempPGNInfo.PGNTag, TempPGNInfo);
                            }
                        }
                    }

                    if (m_PGNInfo.ContainsKey(PGNTag))
                    {
                        PGNInfo = m_PGNInfo[PGNTag];
                        PGNFound = true;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return PGNFound;
        }

        #endregion

        #region Get Item Attribute wrappers

        /// <summary>
        /// Finds the item attribute that belongs to a PID on a given ECM. The ECM tag gives the
        /// item node, and the PID is then resolved within that node. Returns false when either the
        /// ECM tag or the PID is unknown.
        /// </summary>
        public bool GetItemAttributeFromPID(DATALINK Datalink, ulong ECMTag, ulong PIDTag, out IItemAttributeV1 Item)
        {
            bool Found = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);
            IECMTagAttributeV1 TagAttribute;

            Item = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (GetECMTagAttributes(Datalink, ECMTag, out TagAttribute))
                    {
                        Found = GetItemAttributesFromIDAndNode(Datalink, PIDTag, TagAttribute.ItemNode, true, out Item);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Found;
        }

        /// <summary>
        /// Takes the same path as GetItemAttributeFromPID but is keyed by item tag, so it uses the
        /// node's item-to-ID map instead of its PID map.
        /// </summary>
        public bool GetItemAttributesFromItemTag(DATALINK Datalink, UInt64 ECMTag, UInt32 ItemTag, out IItemAttributeV1 Item)
        {
            bool Found = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);
            IECMTagAttributeV1 TagAttribute;

            Item = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (GetECMTagAttributes(Datalink, ECMTag, out TagAttribute))
                    {
                        Found = GetItemAttributesFromIDAndNode(Datalink, ItemTag, TagAttribute.ItemNode, false, out Item);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Found;
        }

        /// <summary>
        /// Resolves an ID within an item node to an item tag and item ID, then to the attribute.
        /// With PID true, ID is looked up as a PID in the node's PID map. Otherwise it is an item
        /// tag, truncated to 32 bits and looked up in the node's item map. A missing datalink or
        /// node is loaded through GetItemNodes, which fills both maps for that node at once.
        /// </summary>
        public bool GetItemAttributesFromIDAndNode(DATALINK Datalink, ulong ID, ushort ItemNode, bool PID, out IItemAttributeV1 Item)
        {
            bool Found = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);
            Dictionary<ushort, Dictionary<ulong, KeyValuePair<uint, ushort>>> ItemNodeToPIDMap;
            Dictionary<ushort, Dictionary<uint, ushort>> ItemNodeToItemMap = null;

            Item = null;

            // This method takes no lock itself. GetItemNodes and GetItems, which it calls, take
            // the mutex again re-entrantly when the caller already holds it.
            if(PID)
            {
                if(m_ItemNodeToPIDMap.TryGetValue(DBDatalink, out ItemNodeToPIDMap) == false)
                {
                    // Loading just this node is enough, because GetItemNodes creates the datalink
                    // level of both maps before adding the node.
                    GetItemNodes (DBDatalink, ItemNode);
                    ItemNodeToPIDMap = m_ItemNodeToPIDMap[DBDatalink];
                }

                Dictionary<ulong, KeyValuePair<uint, ushort>> PIDToItemMap;
                if(ItemNodeToPIDMap.TryGetValue(ItemNode, out PIDToItemMap) == false)
                {
                    GetItemNodes (DBDatalink, ItemNode);
                    PIDToItemMap = m_ItemNodeToPIDMap[DBDatalink][ItemNode];
                }

                KeyValuePair<uint, ushort> ItemInfoByPID;
                if (PIDToItemMap.TryGetValue(ID, out ItemInfoByPID))
                {
                    // In the PID map, Key holds the item tag and Value holds the item ID.
                    Found = GetItemAttributesFromItemAndID(Datalink, ItemInfoByPID.Key, ItemInfoByPID.Value, out Item);
                }
            }
            else
            {
                if (m_ItemNodeToItemMap.TryGetValue(DBDatalink, out ItemNodeToItemMap) == false)
                {
                    GetItemNodes (DBDatalink, ItemNode);
                    ItemNodeToItemMap = m_ItemNodeToItemMap[DBDatalink];
                }

                Dictionary<uint, ushort> ItemToPIDMap;
                if(ItemNodeToItemMap.TryGetValue(ItemNode, out ItemToPIDMap) == false)
                {
                    GetItemNodes (DBDatalink, ItemNode);
                    ItemToPIDMap = m_ItemNodeToItemMap[DBDatalink][ItemNode];
                }

                // The item map gives one item ID per tag: the first one GetItemNodes read for that
                // tag.
                if (ItemToPIDMap.ContainsKey((UInt32)ID))
                {
                    Found = GetItemAttributesFromItemAndID(Datalink, (UInt32)ID, ItemToPIDMap[(UInt32)ID], out Item);
                }
            }

            return Found;
        }

        /// <summary>
        /// The final lookup of an attribute by item tag and item ID. The first use for a datalink
        /// loads all its item attributes through GetItems. An unknown tag or ID returns false.
        /// </summary>
        public bool GetItemAttributesFromItemAndID(DATALINK Datalink, uint ItemTag, ushort ItemID, out IItemAttributeV1 Item)
        {
            bool Found = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);
            Dictionary<uint, Dictionary<ushort, IItemAttributeV1>> ItemAttributeObjects;

            Item = null;

            if(m_ItemAttributeMap.TryGetValue(DBDatalink, out ItemAttributeObjects) == false)
            {
                GetItems(DBDatalink);
                ItemAttributeObjects = m_ItemAttributeMap[DBDatalink];
            }

            Dictionary<ushort, IItemAttributeV1> ItemAttributesByID;

            if (ItemAttributeObjects.TryGetValue(ItemTag, out ItemAttributesByID))
            {
                Found = ItemAttributesByID.TryGetValue(ItemID, out Item);
            }

            return Found;
        }

        #endregion

        #region Fault Item Collection wrappers

        /// <summary>
        /// Tells whether a PID is in the set of PIDs that have no item. The set is loaded whole on
        /// the first call.
        /// </summary>
        public bool IsPIDWithNoItem(UInt64 PIDTag)
        {
            bool IsWithoutItem = false;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_PIDsWithNoItem == null)
                    {
                        List<CPIDWithNoItemsBuffer> PIDsWithNoItemsList = SelectRows<CPIDWithNoItemsBuffer>(DatabaseQueries.PIDsWithNoItems);
                        m_PIDsWithNoItem = new Hashtable(PIDsWithNoItemsList.Count);

                        for (int i = 0; i < PIDsWithNoItemsList.Count; i++)
                        {
                            // Keys are stored as boxed UInt32 and looked up the same way; a
                            // Hashtable would not match a boxed int or ulong holding the same
                            // number. A PID listed twice makes Hashtable.Add throw.
                            m_PIDsWithNoItem.Add((UInt32)PIDsWithNoItemsList[i].PIDTag, 0);
                        }
                    }

                    if (m_PIDsWithNoItem.Contains((UInt32)PIDTag))
                    {
                        IsWithoutItem = true;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return IsWithoutItem;
        }

        #endregion

        #region ECM Attribute Class wrappers

        /// <summary>
        /// Finds the feature node and item node of an ECM tag. A cached entry is used when one
        /// exists. Otherwise the database is queried with the datalink number and the ECM tag, and
        /// attribute objects are built from the rows returned.
        /// </summary>
        public bool GetECMTagAttributes(DATALINK Datalink, ulong ECMTag, out IECMTagAttributeV1 ECMAttribute)
        {
            bool Found = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            ECMAttribute = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    Dictionary<ulong, IECMTagAttributeV1> ECMTagObjects;
                    
                    // The per-datalink dictionary is created and registered the first time that
                    // datalink is seen.
                    if(m_ECMTagAttributes.TryGetValue(DBDatalink, out ECMTagObjects) == false)
                    {
                        ECMTagObjects = new Dictionary<ulong, IECMTagAttributeV1>();
                        m_ECMTagAttributes.Add(DBDatalink, ECMTagObjects);
                    }

                    if((Found = ECMTagObjects.TryGetValue(ECMTag, out ECMAttribute)) == false)
                    {
                        List<CECMTagAttributeBuffer> ECMTagsByDBDatalink = SelectRows<CECMTagAttributeBuffer>(DatabaseQueries.ECMTagAttrs, DBDatalink.ToString(), ECMTag.ToString());
                        ECMTagObjects = new Dictionary<ulong, IECMTagAttributeV1>(ECMTagsByDBDatalink.Count);

                        for(int i = 0; i < ECMTagsByDBDatalink.Count; i++)
                        {
                            ECMAttribute = new CECMTagAttributeV1((UInt64)ECMTagsByDBDatalink[i].ECMTag,
                                                                   (ushort)ECMTagsByDBDatalink[i].FeatureNode,
                                                                   (ushort)ECMTagsByDBDatalink[i].ItemNode);

                            if(ECMTagObjects.ContainsKey(ECMAttribute.ECMTag) == false)
                            {
                                ECMTagObjects.Add(ECMAttribute.ECMTag, ECMAttribute);
                            }
                        }
                        
                        // Found is true when the query returned at least one row. ECMAttribute is
                        // then the object built from the last row.
                        Found = (ECMAttribute != null);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Found;
        }

        #endregion

        #region PID Attribute wrappers

        /// <summary>
        /// Builds the attributes of a PID on one datalink from the first row of the attribute
        /// query, combining the row's scale index and unit index with the factor tables. Results
        /// are cached per datalink, including misses: a PID with no row is stored as null and never
        /// queried again.
        /// </summary>
        public bool GetPIDAttributes(DATALINK Datalink, ulong PIDTag, out IPIDAttributeV1 PIDAttribute)
        {
            bool PIDFound = false;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            double ScaleFactor = 0.0;
            double UnitFactor = 0.0;
            double UnitOffset = 0.0;

            PIDAttribute = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_PIDAttributes.ContainsKey(DBDatalink) == false)
                    {
                        m_PIDAttributes.Add(DBDatalink, new Dictionary<ulong, IPIDAttributeV1>(500));
                    }

                    Dictionary<ulong, IPIDAttributeV1> PIDAttributes = m_PIDAttributes[DBDatalink];

                    if (PIDAttributes.TryGetValue(PIDTag, out PIDAttribute) == false)
                    {
                        // The PID is formatted as a signed 32-bit number, so a tag above
                        // int.MaxValue appears negative; 0xF0001234 becomes -268430796. The
                        // literal 0 fills the second placeholder.
                        List<CPIDAttributeBuffer> ItemResult = SelectRows<CPIDAttributeBuffer>(DatabaseQueries.PIDGeneralPrivateAttrs, DBDatalink.ToString(), "0", ((int)PIDTag).ToString());

                        if (ItemResult.Count > 0)
                        {
                            // Both factor lookups re-enter the mutex this method already holds.
                            // Unknown indexes fall back to scale 1.0, unit factor 1.0 and offset
                            // 0.0, which leave the value unscaled.
                            if(GetScaleFactor(ItemResult[0].ScaleIndex, out ScaleFactor) == false)
                            {
                                ScaleFactor = 1.0;
                            }

                            if(GetUnitScalingAndOffset(ItemResult[0].UnitIndex, out UnitFactor, out UnitOffset) == false)
                            {
                                UnitFactor = 1.0;
                                UnitOffset = 0.0;
                            }

                            PIDAttribute = new CPIDAttributeV1((UInt32)ItemResult[0].PIDTag,
                                                                ItemResult[0].MaxDataLength,
                                                                ConvertEDBBoolToBool(ItemResult[0].Signed),
                                                                ConvertEDBBoolToBool(ItemResult[0].Metric),
                                                                ItemResult[0].UpdateRate,
                                                                ItemResult[0].ReadSecurityLevel,
                                                                ItemResult[0].WriteSecurityLevel,
                                                                ConvertEDBBoolToBool(ItemResult[0].TattleTale),
                                                                ConvertEDBBoolToBool(ItemResult[0].Encryption),
                                                                ItemResult[0].WriteMinValue,
                                                                ItemResult[0].WriteMaxValue,
                                                                ItemResult[0].GraphMinValue,
                                                                ItemResult[0].GraphMaxValue,
                                                                ItemResult[0].DefaultGraphMinValue,
                                                                ItemResult[0].DefaultGraphMaxValue,
                                                                ConvertEDBBoolToBool(ItemResult[0].FaultIDFlag),
                                                                ConvertEDBBoolToBool(ItemResult[0].Override),
                                                                ConvertEDBBoolToBool(ItemResult[0].LSBFirst),
                                                                ScaleFactor,
                                                                ItemResult[0].DataOffset,
                                                                UnitFactor,
                                                                UnitOffset);
                        }

                        // Add is reached only on a cache miss, so no duplicate key can occur.
                        // PIDAttribute may be null at this point.
                        PIDAttributes.Add(PIDTag, PIDAttribute);
                    }

                    if (PIDAttribute != null)
                    {
                        PIDFound = true;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return PIDFound;
        }

        /// <summary>
        /// Loads every PID description of one datalink in the current language on the first
        /// request, then answers from that map. A PID repeated in the results makes Dictionary.Add
        /// throw, and the datalink entry is then not cached.
        /// </summary>
        public bool GetPIDDescription(DATALINK Datalink, UInt64 PIDTag, out IPIDDescriptionV1 PIDDescription)
        {
            bool PIDDescriptionFound = false;
            Dictionary<ulong, IPIDDescriptionV1> PIDDescriptions = null;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            PIDDescription = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_PIDDescriptions.ContainsKey(DBDatalink) == false)
                    {
                        IPIDDescriptionV1 Description;
                        List<CPIDDescriptionBuffer> Descriptions = SelectRows<CPIDDescriptionBuffer>(DatabaseQueries.PIDDescriptions,
                                        DBDatalink.ToString(), DatabaseLanguage.ToString());

                        PIDDescriptions = new Dictionary<ulong, IPIDDescriptionV1>(Descriptions.Count);

                        for (int i = 0; i < Descriptions.Count; i++)
                        {
                            // Keys are the 32-bit PID widened to ulong, so a lookup with a tag
                            // above 32 bits never matches.
                            Description = new CPIDDescriptionV1((UInt32)Descriptions[i].PIDTag, Descriptions[i].Description);
                            PIDDescriptions.Add((ulong)Description.PIDTag, Description);
                        }

                        m_PIDDescriptions.Add(DBDatalink, PIDDescriptions);
                    }

                    PIDDescriptions = m_PIDDescriptions[DBDatalink];

                    if (PIDDescriptions.ContainsKey(PIDTag))
                    {
                        PIDDescriptionFound = true;
                        PIDDescription = PIDDescriptions[PIDTag];
                    }
                    else
                    {
                        PIDDescriptionFound = false;
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return PIDDescriptionFound;
        }

        #endregion

        #region Feature wrappers

        /// <summary>
        /// Resolves the ECM tag to a feature node, then the feature tag in that node to a feature
        /// ID, then reads the attributes for that tag and ID.
        /// </summary>
        public bool GetFeatureAttr(DATALINK Datalink, UInt64 ECMTag, string FeatureTag, out IFeatureAttrsV1 FeatureAttr)
        {
            bool FeatureFound = false;
            IECMTagAttributeV1 ECMAttr;
            ushort FeatureID;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            FeatureAttr = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (GetECMTagAttributes(Datalink, ECMTag, out ECMAttr) &&
                        GetFeatureIDFromNodeAndTag(DBDatalink, ECMAttr.FeatureNode, FeatureTag, out FeatureID))
                    {
                        FeatureFound = GetFeatureAttrFromTagAndID(DBDatalink, FeatureTag, FeatureID, out FeatureAttr);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return FeatureFound;
        }

        /// <summary>
        /// Lists the attributes of every feature in the ECM tag's feature node, skipping features
        /// with no attribute row. An unknown ECM tag gives an empty list.
        /// </summary>
        public List<IFeatureAttrsV1> GetFeatureAttrs(DATALINK Datalink, UInt64 ECMTag)
        {
            int DBDatalink = GetDatabaseDatalink(Datalink);
            IECMTagAttributeV1 ECMAttr;
            IFeatureAttrsV1 FeatureAttr;
            List<IFeatureAttrsV1> FeatureAttrs = new List<IFeatureAttrsV1>();

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (GetECMTagAttributes(Datalink, ECMTag, out ECMAttr))
                    {
                        foreach (KeyValuePair<string, ushort> Feature in GetFeaturesFromNode(DBDatalink, ECMAttr.FeatureNode))
                        {
                            if (GetFeatureAttrFromTagAndID(DBDatalink, Feature.Key, Feature.Value, out FeatureAttr))
                            {
                                FeatureAttrs.Add(FeatureAttr);
                            }
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return FeatureAttrs;
        }

        /// <summary>
        /// Uses the same resolution as GetFeatureAttr and ends in the feature's group item list.
        /// The list returned is the cached one itself.
        /// </summary>
        public bool GetFeatureGroupItems(DATALINK Datalink, UInt64 ECMTag, String FeatureTag, out List<IFeatureGroupItemsV1> FeatureGroupItems)
        {
            bool FeatureFound = false;
            IECMTagAttributeV1 ECMAttr;
            ushort FeatureID;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            FeatureGroupItems = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (GetECMTagAttributes(Datalink, ECMTag, out ECMAttr) &&
                        GetFeatureIDFromNodeAndTag(DBDatalink, ECMAttr.FeatureNode, FeatureTag, out FeatureID))
                    {
                        FeatureFound = GetFeatureGroupItemsFromTagAndID(DBDatalink, FeatureTag, FeatureID, out FeatureGroupItems);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return FeatureFound;
        }
        #endregion

        #region Helper Feature (Tag/ID Combination) wrappers
        /// <summary>
        /// On the first use for a datalink, loads all its feature attributes into tag and ID maps,
        /// keeping the first row per pair, then looks up one pair. Takes no lock itself.
        /// </summary>
        public bool GetFeatureAttrFromTagAndID(int DBDatalink, string FeatureTag, ushort FeatureID, 
            out IFeatureAttrsV1 FeatureAttr)
        {
            bool FeatureFound = false;
            FeatureAttr = null;
            Dictionary<string, Dictionary<ushort, IFeatureAttrsV1>> FeatureAttrObjects;
            Dictionary<ushort, IFeatureAttrsV1> FeatureAttrObjectsByID;

            if(m_FeatureAttr.TryGetValue(DBDatalink, out FeatureAttrObjects) == false)
            {
                IFeatureAttrsV1 NewFeatureAttr;
                List<CFeatureAttrsBuffer> FeatureByDBDatalink = SelectRows<CFeatureAttrsBuffer>
                    (DatabaseQueries.FeatureAttrs, DBDatalink.ToString());
                FeatureAttrObjects = new Dictionary<string, Dictionary<ushort, IFeatureAttrsV1>>(FeatureByDBDatalink.Count);

                for(int i = 0; i < FeatureByDBDatalink.Count; i++)
                {
                    if(FeatureAttrObjects.TryGetValue(FeatureByDBDatalink[i].FeatureTag, out FeatureAttrObjectsByID) == false)
                    {
                        FeatureAttrObjectsByID = new Dictionary<ushort, IFeatureAttrsV1>();
                        FeatureAttrObjects.Add(FeatureByDBDatalink[i].FeatureTag, FeatureAttrObjectsByID);
                    }

                    if(FeatureAttrObjectsByID.ContainsKey((ushort)FeatureByDBDatalink[i].FeatureID) == false)
                    {
                        NewFeatureAttr = new CFeatureAttrsV1(FeatureByDBDatalink[i].FeatureTag, (ushort)FeatureByDBDatalink[i].FeatureID,
                                    FeatureByDBDatalink[i].CalDiagID, FeatureByDBDatalink[i].NumCalSteps);
                        FeatureAttrObjectsByID.Add((ushort)FeatureByDBDatalink[i].FeatureID, NewFeatureAttr);
                    }
                }

                m_FeatureAttr.Add(DBDatalink, FeatureAttrObjects);
            }
            
            if(FeatureAttrObjects.TryGetValue(FeatureTag, out FeatureAttrObjectsByID))
            {
                FeatureFound = FeatureAttrObjectsByID.TryGetValue(FeatureID, out FeatureAttr);
            }

            return FeatureFound;
        }

        /// <summary>
        /// Groups all feature group rows of a datalink by feature tag and feature ID. Each list
        /// keeps the query's row order, so it holds every step row of that feature. Takes no lock
        /// itself.
        /// </summary>
        public bool GetFeatureGroupItemsFromTagAndID(int DBDatalink, String FeatureTag, ushort FeatureID, 
            out List<IFeatureGroupItemsV1> FeatureGroupItems)
        {
            bool FeatureFound = false;
            FeatureGroupItems = null;
            Dictionary<string, Dictionary<ushort, List<IFeatureGroupItemsV1>>> FeatureGroupObjects;
            Dictionary<ushort, List<IFeatureGroupItemsV1>> FeatureGroupObjectsByID;

            // If the datalink was not found, retrieve all the feature group items
            if (m_FeatureGroups.TryGetValue(DBDatalink, out FeatureGroupObjects) == false)
            {
                List<IFeatureGroupItemsV1> FeatureGroupItem;
                List<CFeatureGroupItemsBuffer> FeatureGroupItemsByDBDatalink =
                    SelectRows<CFeatureGroupItemsBuffer>(DatabaseQueries.FeatureGroupItems, DBDatalink.ToString());

                FeatureGroupObjects = new Dictionary<string, Dictionary<ushort, List<IFeatureGroupItemsV1>>>(FeatureGroupItemsByDBDatalink.Count);

                for (int i = 0; i < FeatureGroupItemsByDBDatalink.Count; i++)
                {
                    if (FeatureGroupObjects.TryGetValue(FeatureGroupItemsByDBDatalink[i].FeatureTag, out FeatureGroupObjectsByID) == false)
                    {
                        FeatureGroupObjectsByID = new Dictionary<ushort, List<IFeatureGroupItemsV1>>();
                        FeatureGroupObjects.Add(FeatureGroupItemsByDBDatalink[i].FeatureTag, FeatureGroupObjectsByID);
                    }

                    if (FeatureGroupObjectsByID.TryGetValue((ushort)FeatureGroupItemsByDBDatalink[i].FeatureID, out FeatureGroupItem) == false)
                    {
                        FeatureGroupItem = new List<IFeatureGroupItemsV1>();
                        FeatureGroupObjectsByID.Add((ushort)FeatureGroupItemsByDBDatalink[i].FeatureID, FeatureGroupItem);
                    }

                    // Rows are appended without checking for duplicates, so two rows with the same
                    // tag, ID and step both appear.
                    FeatureGroupItem.Add(new CFeatureGroupItemsV1(FeatureGroupItemsByDBDatalink[i].FeatureTag,
                                        FeatureGroupItemsByDBDatalink[i].FeatureID,
                                        FeatureGroupItemsByDBDatalink[i].StepNumber,
                                        (uint)FeatureGroupItemsByDBDatalink[i].ItemTag,
                                        FeatureGroupItemsByDBDatalink[i].ECMType,
                                        FeatureGroupItemsByDBDatalink[i].OrderTag));
                }

                m_FeatureGroups.Add(DBDatalink, FeatureGroupObjects);
            }

            if (FeatureGroupObjects.TryGetValue(FeatureTag, out FeatureGroupObjectsByID))
            {
                FeatureFound = FeatureGroupObjectsByID.TryGetValue(FeatureID, out FeatureGroupItems);
            }

            return FeatureFound;
        }
        #endregion

        #region Feature Lookup wrappers
        /// <summary>
        /// Maps a feature tag to its feature ID within one feature node. A datalink or node not yet
        /// cached is loaded for that node only, through GetFeatureNodes. A tag missing from an
        /// already loaded node returns false and does not reload the node.
        /// </summary>
        public bool GetFeatureIDFromNodeAndTag(int DBDataLink, ushort FeatureNode, String FeatureTag, out ushort FeatureID)
        {
            bool FeatureFound = false;
            Dictionary<ushort, Dictionary<string, ushort>> ItemNodeToFeatureTag;
            Dictionary<string, ushort> FeatureTagToFeatureID;

            // The || short-circuit matters: the second TryGetValue runs only when the datalink map
            // exists.
            if ((m_FeatureNodeToFeatureTag.TryGetValue(DBDataLink, out ItemNodeToFeatureTag) == false) ||
                (ItemNodeToFeatureTag.TryGetValue(FeatureNode, out FeatureTagToFeatureID) == false))
            {
                GetFeatureNodes(DBDataLink, FeatureNode);
                ItemNodeToFeatureTag = m_FeatureNodeToFeatureTag[DBDataLink];
                FeatureTagToFeatureID = ItemNodeToFeatureTag[FeatureNode];
            }

            FeatureFound = FeatureTagToFeatureID.TryGetValue(FeatureTag, out FeatureID);

            return FeatureFound;
        }

        /// <summary>
        /// Returns the cached tag-to-ID dictionary of a feature node itself, loading it first if
        /// needed. Callers that iterate it see the cache directly.
        /// </summary>
        public Dictionary<string, ushort> GetFeaturesFromNode(int DBDataLink, ushort FeatureNode)
        {
            Dictionary<string, ushort> FeatureTagToFeatureID = null;
            Dictionary<ushort, Dictionary<string, ushort>> ItemNodeToFeatureTag;

            if ((m_FeatureNodeToFeatureTag.TryGetValue(DBDataLink, out ItemNodeToFeatureTag) == false) ||
                (ItemNodeToFeatureTag.TryGetValue(FeatureNode, out FeatureTagToFeatureID) == false))
            {
                GetFeatureNodes(DBDataLink, FeatureNode);
                ItemNodeToFeatureTag = m_FeatureNodeToFeatureTag[DBDataLink];
                FeatureTagToFeatureID = ItemNodeToFeatureTag[FeatureNode];
            }

            return FeatureTagToFeatureID;
        }
        #endregion

        #endregion

        #region Diagnostic Code Wrappers

        /// <summary>
        /// Reads the diagnostic codes saved in the user database for one datalink and instance on
        /// every call; nothing is cached. The histogram column is converted back from XML by
        /// CEventHistogramDataV1, the reverse of what SaveDiagnosticCode stores.
        /// </summary>
        public void FillDiagnosticCodesTable(DATALINK Datalink, int Instance, out List<IDiagnosticCodesV1> DiagnosticCodes)
        {
            IDiagnosticCodesV1 DiagnosticCode;
            int DBDatalink = GetDatabaseDatalink(Datalink);

            DiagnosticCodes = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    List<CUserDBDiagnosticCodesBuffer> DiagnosticCodesResults = SelectRows<CUserDBDiagnosticCodesBuffer>(
                                                                                UserDatabaseQueries.DiagnosticCodes,
                                                                                DBDatalink.ToString(),
                                                                                Instance.ToString());

                    DiagnosticCodes = new List<IDiagnosticCodesV1>(DiagnosticCodesResults.Count);

                    for (int i = 0; i < DiagnosticCodesResults.Count; i++)
                    {
                        // FMI is narrowed to a byte and the stored security level is cast back to
                        // SECURITYLEVEL. Both reverse the int values SaveDiagnosticCode writes.
                        DiagnosticCode = new CDiagnosticCodesV1(DiagnosticCodesResults[i].CID,
                                                              (byte)DiagnosticCodesResults[i].FMI,
                                                              DiagnosticCodesResults[i].Status,
                                                              DiagnosticCodesResults[i].Count,
                                                              DiagnosticCodesResults[i].First,
                                                              DiagnosticCodesResults[i].Last,
                                                              (SECURITYLEVEL)DiagnosticCodesResults[i].SecLvL,
                                                              DiagnosticCodesResults[i].RTCFirst,
                                                              DiagnosticCodesResults[i].RTCLast,
                                                              DiagnosticCodesResults[i].ActivationTime,
                                                              CEventHistogramDataV1.TransformXMLToHistogramData(DiagnosticCodesResults[i].HistogramData));
                        DiagnosticCodes.Add(DiagnosticCode);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Inserts, updates or deletes one diagnostic code row in the user database, identified by
        /// datalink, instance, CID and FMI. The identifying CID and FMI come from the arguments,
        /// while the stored columns come from DiagnosticCode. With DeleteRow true, a matching row
        /// is removed if one exists.
        /// </summary>
        public void SaveDiagnosticCode(int Instance, DATALINK Datalink, int CID, byte FMI,
                                       IDiagnosticCodesV1 DiagnosticCode, bool DeleteRow)
        {
            if (m_DBMutex.WaitOne())
            {
                try
                {
                    int DBDatalink = GetDatabaseDatalink(Datalink);

                    // The CID and FMI objects are checked because their inner values are read
                    // below.
                    if (DiagnosticCode == null || DiagnosticCode.CID == null || DiagnosticCode.FMI == null)
                    {
                        throw new ArgumentNullException("IDiagnosticCodesInterfaceV1 DiagnosticCode");
                    }

                    CUserDBDiagnosticCodesBuffer UserBuffer = new CUserDBDiagnosticCodesBuffer();

                    UserBuffer.CID = DiagnosticCode.CID.CID;
                    UserBuffer.FMI = DiagnosticCode.FMI.FMI;
                    UserBuffer.ActivationTime = DiagnosticCode.ActivationTime;
                    UserBuffer.Count = DiagnosticCode.Count;
                    UserBuffer.First = DiagnosticCode.First;
                    UserBuffer.Last = DiagnosticCode.Last;
                    UserBuffer.RTCFirst = DiagnosticCode.RTCFirst;
                    // RTCLast is filled from the RTCSecond property.
                    UserBuffer.RTCLast = DiagnosticCode.RTCSecond;
                    UserBuffer.SecLvL = (int)DiagnosticCode.SecurityLevel;
                    UserBuffer.Status = DiagnosticCode.Status;
                    UserBuffer.HistogramData = CEventHistogramDataV1.TransformHistogramDataToXML(DiagnosticCode.HistogramData);

                    // Each UniqueFields becomes Name=value in the WHERE clause, for example
                    // Datalink=1 AND Instance=0 AND CID=110 AND FMI=3. It is also inserted as a
                    // column when the buffer has no property of that name.
                    ModifyDatabase<CUserDBDiagnosticCodesBuffer>(ECMSimulatorConstants.DIAGCODES_TABLE_NAME,
                                                                 UserBuffer, DeleteRow,
                                                                 new UniqueFields("Datalink", DBDatalink, "{0:d}"),
                                                                    new UniqueFields("Instance", Instance, "{0:d}"),
                                                                    new UniqueFields("CID", CID, "{0:d}"),
                                                                    new UniqueFields("FMI", FMI, "{0:d}"));
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        #endregion

        #region Application Wrappers

        /// <summary>
        /// Lists the applications of a program type in the current language, cached per program
        /// type. When the type has no rows, the rows of program type 1 are used instead and cached
        /// under the requested type, so later calls for it get them too.
        /// </summary>
        public List<IApplicationV1> GetApplications(int ProgramType)
        {
            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_Applications.ContainsKey(ProgramType) == false)
                    {
                        List<IApplicationV1> TempApplicationList;
                        List<CApplicationBuffer> Results = SelectRows<CApplicationBuffer>(DatabaseQueries.Applications,
                                                            ProgramType.ToString(), DatabaseLanguage.ToString());

                        if (Results.Count == 0)
                        {
                            Results = SelectRows<CApplicationBuffer>(DatabaseQueries.Applications, 
                                                                    "1", DatabaseLanguage.ToString());
                        }

                        TempApplicationList = new List<IApplicationV1>(Results.Count);

                        for (int i = 0; i < Results.Count; i++)
                        {
                            // ConvertDBString turns escaped line breaks stored in the name and
                            // description into real ones.
                            TempApplicationList.Add(new CApplicationV1(Results[i].ApplicationID,
                                                                        ConvertDBString(Results[i].Name),
                                                                        ConvertDBString(Results[i].Description)));
                        }

                        m_Applications.Add(ProgramType, TempApplicationList);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            List<IApplicationV1> GetAppList;

            // This is read after the mutex is released. A key that is missing yields a fresh empty
            // list rather than null.
            if(m_Applications.ContainsKey(ProgramType) == false)
            {
                GetAppList = new List<IApplicationV1>();
            }
            else
            {
                GetAppList = m_Applications[ProgramType];
            }

            return GetAppList;
        }

        /// <summary>
        /// Lists the ECMs of an application with their ECM tag, program datalink and simulation
        /// node, cached per application ID. Datalink numbers go through GetProgramDatalink, which
        /// throws on a number it does not know.
        /// </summary>
        public List<IApplicationECMV1> GetApplicationECMs(int ApplicationID)
        {
            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_ApplicationECMs.ContainsKey(ApplicationID) == false)
                    {
                        List<IApplicationECMV1> TempApplicationECMList;
                        List<CApplicationECMBuffer> Results =
                            SelectRows<CApplicationECMBuffer>(DatabaseQueries.ApplicationECMs, ApplicationID.ToString());

                        TempApplicationECMList = new List<IApplicationECMV1>(Results.Count);

                        for (int i = 0; i < Results.Count; i++)
                        {
                            TempApplicationECMList.Add(new CApplicationECMV1(ApplicationID,
                                                                              (UInt64)Results[i].ECMTag,
                                                                              GetProgramDatalink((int)Results[i].Datalink),
                                                                              (int)Results[i].SimulationNode));
                        }

                        m_ApplicationECMs.Add(ApplicationID, TempApplicationECMList);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            List<IApplicationECMV1> GetECMList;

            if(m_ApplicationECMs.ContainsKey(ApplicationID) == false)
            {
                GetECMList = new List<IApplicationECMV1>();
            }
            else
            {
                GetECMList = m_ApplicationECMs[ApplicationID];
            }

            return GetECMList;
        }

        /// <summary>
        /// Collects the diagnostic codes configured for an application and ECM tag. The application
        /// list is queried on every call. Each distinct diagnostic code ID is then resolved through
        /// a per-datalink cache, so the main database is queried only for IDs not seen before on
        /// that datalink. An ID repeated in the application list is added once.
        /// </summary>
        public void FillApplicationDiagnostics(DATALINK Datalink, int ApplicationID,
                                                ulong ECMTag, out List<IDiagnosticCodesV1> DiagnosticCodes)
        {
            DiagnosticCodes = new List<IDiagnosticCodesV1>();
            
            if (m_DBMutex.WaitOne())
            {
                try
                {
                    int DBDatalink = GetDatabaseDatalink(Datalink);
                    Dictionary<int, int> PIDs = null;
                    Dictionary<int, CDiagnosticCodesV1> OptCIDs;
                    CDiagnosticCodesV1 AllCIDs = null;

                    if (m_ApplicationDiagnosticCodes.TryGetValue(DBDatalink, out OptCIDs) == false)
                    {
                        OptCIDs = new Dictionary<int, CDiagnosticCodesV1>();
                        m_ApplicationDiagnosticCodes.Add(DBDatalink, OptCIDs);
                    }

                    List<CApplicationDiagnosticCodesBuffer> AppDiagCodeResults =
                        SelectRows<CApplicationDiagnosticCodesBuffer>(DatabaseQueries.ApplicationDiagnosticCodes,
                            ApplicationID.ToString(), ECMTag.ToString());

                    PIDs = new Dictionary<int, int>(AppDiagCodeResults.Count);

                    for (int i = 0; i < AppDiagCodeResults.Count; i++)
                    {
                        if (PIDs.ContainsKey(AppDiagCodeResults[i].DiagCodeID) == false)
                        {
                            PIDs.Add(AppDiagCodeResults[i].DiagCodeID, 0);

                            if (OptCIDs.TryGetValue(AppDiagCodeResults[i].DiagCodeID, out AllCIDs) == false)
                            {
                                List<CMainDBDiagnosticCodesBuffer> DiagnosticCodesResults = 
                                    SelectRows<CMainDBDiagnosticCodesBuffer>(DatabaseQueries.DiagnosticCodes,
                                    DBDatalink.ToString(), AppDiagCodeResults[i].DiagCodeID.ToString());

                                if (DiagnosticCodesResults.Count > 0)
                                {
                                    // Only the first main-database row of the ID is used.
                                    AllCIDs = new CDiagnosticCodesV1( DiagnosticCodesResults[0].CID,
                                                                (byte)DiagnosticCodesResults[0].FMI, 
                                                                DiagnosticCodesResults[0].Status,
                                                                DiagnosticCodesResults[0].Count, 
                                                                DiagnosticCodesResults[0].First,
                                                                DiagnosticCodesResults[0].Last, 
                                                                (SECURITYLEVEL)DiagnosticCodesResults[0].SecLvL,
                                                                DiagnosticCodesResults[0].RTCFirst,
                                                                DiagnosticCodesResults[0].RTCLast, 
                                                                DiagnosticCodesResults[0].ActivationTime, 
                                                                CEventHistogramDataV1.TransformXMLToHistogramData(DiagnosticCodesResults[0].HistogramData));
                                    OptCIDs.Add(AppDiagCodeResults[i].DiagCodeID, AllCIDs);
                                }
                            }

                            DiagnosticCodes.Add(AllCIDs);
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        #endregion

        #region Data Simulation Wrappers

        /// <summary>
        /// Returns the data simulation functions that apply to one simulation node. All simulation
        /// rows are read once and grouped by node. GetFunctionsByNode then collects the node's
        /// functions together with those of its parent chain, and each row becomes a function
        /// object built from its function ID and argument text.
        /// </summary>
        public List<CDataSimulationPIDFunctions> GetApplicationECMDataSimulations(DATALINK Datalink, int SimulationNode)
        {
            List<CDataSimulationPIDFunctions> DataSimulations = new List<CDataSimulationPIDFunctions>();

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    List<CDataSimulationBuffer> FunctionsByNode = null;

                    if (m_DBDataSimulations == null)
                    {
                        List<CDataSimulationBuffer> DBDataSimulationFunctions = SelectRows<CDataSimulationBuffer>(DatabaseQueries.ECMDataSimulations);
                        m_DBDataSimulations = new Dictionary<int, List<CDataSimulationBuffer>>();

                        for (int i = 0; i < DBDataSimulationFunctions.Count; i++)
                        {
                            if (m_DBDataSimulations.TryGetValue(DBDataSimulationFunctions[i].SimulationNode, out FunctionsByNode) == false)
                            {
                                FunctionsByNode = new List<CDataSimulationBuffer>();
                                m_DBDataSimulations.Add(DBDataSimulationFunctions[i].SimulationNode, FunctionsByNode);
                            }

                            FunctionsByNode.Add(DBDataSimulationFunctions[i]);
                        }
                    }

                    FunctionsByNode = GetFunctionsByNode(SimulationNode);

                    foreach (CDataSimulationBuffer Buff in FunctionsByNode)
                    {
                        // FunctionID is cast straight to DATASIMULATIONFUNCTIONS; a number outside
                        // the enum still casts without error.
                        DataSimulations.Add(new CDataSimulationPIDFunctions((DATASIMULATIONFUNCTIONS)Buff.FunctionID, Buff.Arguments));
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return DataSimulations;
        }
        #endregion

        #region PID Value Wrappers

        /// <summary>
        /// Saves a PID's value and its qualified data to the user database for one datalink,
        /// instance and ECM tag. The value row is inserted or updated. Then every qualified data
        /// row of the PID is deleted and one row is written back per current qualified data type,
        /// so types that were removed do not linger.
        /// </summary>
        public void SavePIDValue(DATALINK Datalink, int Instance, UInt64 PIDTag, UInt64 ECMTag,  IPIDBaseV1 PID)
        {
            CPIDValuesBuffer UserBuffer = new CPIDValuesBuffer();
            CQualifiedDataBuffer QualBuffer = new CQualifiedDataBuffer();
            int DBDatalink = GetDatabaseDatalink(Datalink);

            // PIDTag is narrowed to int. FillPIDValues reads it back through uint and widens it
            // again.
            UserBuffer.PIDTag =(int)PIDTag;
            UserBuffer.Value = PID.ToString();
            UserBuffer.ECMTag = (Int64)ECMTag;
            ModifyDatabase<CPIDValuesBuffer>(ECMSimulatorConstants.PIDVALUES_TABLE_NAME, UserBuffer,false,
                new UniqueFields("Datalink", DBDatalink, "{0:d}"), new UniqueFields("Instance", Instance, "{0:d}"),
                new UniqueFields("PIDTag", (int)PIDTag, "{0:d}"), new UniqueFields("ECMTag", (Int64)ECMTag, "{0:d}"));

            QualBuffer.PIDTag = (int)PIDTag;
            QualBuffer.DataType = 0;
            QualBuffer.Value = string.Empty;
            // The delete matches only datalink, instance, PID and ECM tag, not DataType, so it
            // clears every qualified row of this PID. The buffer's contents only shape the column
            // list of the existence check.
            ModifyDatabase<CQualifiedDataBuffer>(ECMSimulatorConstants.QUALIFIEDDATA_TABLE_NAME, QualBuffer, true,
                new UniqueFields("Datalink", DBDatalink, "{0:d}"), new UniqueFields("Instance", Instance, "{0:d}"),
                new UniqueFields("PIDTag", (int)PIDTag, "{0:d}"), new UniqueFields("ECMTag", (Int64)ECMTag, "{0:d}"));
            
            // The same buffer is reused for each entry. DataType is part of the key, so each type
            // gets its own row.
            foreach(IQualifiedDataV1 QualData in PID.QualifiedData)
            {
                QualBuffer.PIDTag = (int)PIDTag;
                QualBuffer.DataType = (int)QualData.DataType;
                QualBuffer.Value = QualData.Data.ToString();
                ModifyDatabase<CQualifiedDataBuffer>(ECMSimulatorConstants.QUALIFIEDDATA_TABLE_NAME, QualBuffer, false,
                    new UniqueFields("Datalink", DBDatalink, "{0:d}"), new UniqueFields("Instance", Instance, "{0:d}"),
                    new UniqueFields("PIDTag", (int)PIDTag, "{0:d}"), new UniqueFields("ECMTag", (Int64)ECMTag, "{0:d}"),
                    new UniqueFields("DataType", QualBuffer.DataType, "{0:d}"));
                
            }
        }

        #endregion

        #region BDT Wrappers

        /// <summary>
        /// Returns the BDT files of an application and ECM tag, cached per application and then per
        /// ECM tag. The first call for a pair queries the main database.
        /// </summary>
        public List<IBDTFileV1> GetApplicationBDTFiles(int ApplicationID, UInt64 ECMTag)
        {
            List<IBDTFileV1> BlockFiles = null;
            IBDTFileV1 File;
            Dictionary<UInt64, List<IBDTFileV1>> FilesByApplication;
            bool FoundFiles = false;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    // FoundFiles tells the two miss cases apart. When the application itself is
                    // new, its ECM-tag map is created and registered before the query runs.
                    if ((FoundFiles = m_ApplicationBDTFiles.TryGetValue(ApplicationID, out FilesByApplication)) == false ||
                         FilesByApplication.TryGetValue(ECMTag, out BlockFiles) == false)
                    {
                        if (FoundFiles == false)
                        {
                            FilesByApplication = new Dictionary<UInt64, List<IBDTFileV1>>();
                            m_ApplicationBDTFiles.Add(ApplicationID, FilesByApplication);
                        }

                        List<CBDTFileBuffer> FilesbyApp = SelectRows<CBDTFileBuffer>(DatabaseQueries.BDTFiles,
                            ApplicationID.ToString(), ECMTag.ToString());

                        BlockFiles = new List<IBDTFileV1>(FilesbyApp.Count);

                        for (int i = 0; i < FilesbyApp.Count; i++)
                        {
                            File = new CBDTFileV1(FilesbyApp[i].BlockID,
                                                  FilesbyApp[i].Index,
                                                  FilesbyApp[i].File);
                            BlockFiles.Add(File);
                        }

                        FilesByApplication.Add(ECMTag, BlockFiles);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return BlockFiles;
        }

        /// <summary>
        /// Reads the BDT files saved in the user database for an instance on every call, without
        /// caching.
        /// </summary>
        public List<IBDTFileV1> GetBDTFiles(int Instance)
        {
            List<IBDTFileV1> BlockFiles = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    List<CBDTFileBuffer> Results =
                        SelectRows<CBDTFileBuffer>(UserDatabaseQueries.BDTFiles, Instance.ToString());

                    BlockFiles = new List<IBDTFileV1>(Results.Count);

                    IBDTFileV1 File;

                    for(int i = 0; i < Results.Count; i++)
                    {
                        File = new CBDTFileV1(Results[i].BlockID,
                                              Results[i].Index,
                                              Results[i].File);
                        BlockFiles.Add(File);
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return BlockFiles;
        }

        /// <summary>
        /// Writes or deletes one BDT file row in the user database, keyed by instance, block ID and
        /// index. The file bytes are stored as the hex string built by
        /// HelperFunctions.ByteListToHexString.
        /// </summary>
        public void SaveBDTFile(int Instance, int BlockID, int Index, IBDTFileV1 BDTFile, bool DeleteRow)
        {
            CBDTFileBuffer UserBuffer = new CBDTFileBuffer();

            UserBuffer.BlockID = BlockID;
            UserBuffer.Index = Index;
            UserBuffer.File = HelperFunctions.ByteListToHexString(BDTFile.File);

            ModifyDatabase<CBDTFileBuffer>(ECMSimulatorConstants.BDTFILES_TABLE_NAME, UserBuffer, 
                DeleteRow, new UniqueFields("Instance", Instance, "{0:d}"),
                new UniqueFields("BlockID", BlockID, "{0:d}"), 
                new UniqueFields("Index", Index, "{0:d}"));
        }

        /// <summary>
        /// Returns the BDT definitions, read once from the main database and then returned as the
        /// same cached list.
        /// </summary>
        public List<IBDTDefinitionV1> GetBDTDefinitions()
        {
            List<IBDTDefinitionV1> Definitions = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    if (m_BDTDefinitions == null)
                    {
                        IBDTDefinitionV1 Definition;
                        List<CBDTDefinitionBuffer> DatabaseDefinitions = 
                                            SelectRows<CBDTDefinitionBuffer>(DatabaseQueries.BDTDefinitions);

                        m_BDTDefinitions = new List<IBDTDefinitionV1>(DatabaseDefinitions.Count);

                        for(int i = 0; i < DatabaseDefinitions.Count; i++)
                        {
                            Definition = new CBDTDefinitionV1(DatabaseDefinitions[i].BDTID,
                                                              DatabaseDefinitions[i].Definition);
                            m_BDTDefinitions.Add(Definition);
                        }    
                    }

                    Definitions = m_BDTDefinitions;
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }

            return Definitions;
        }

        #endregion

        #region Qualified Data Wrappers

        /// <summary>
        /// Gathers qualified data per PID and data type for one datalink, instance and ECM tag,
        /// reading the user database first and the main database second. The first value found for
        /// a PID and type wins, so saved user values override the main database's.
        /// </summary>
        public void FillQualifiedData(int Instance, DATALINK DataLink, UInt64 ECMTag,
            out Dictionary<UInt64, Dictionary<QualifiedDataType, IQualifiedDataV1>> QualifiedValues)
        {
            int DBDatalink = GetDatabaseDatalink(DataLink);
            UInt64 PIDTag;
            IQualifiedDataV1 QualData;
            List<CQualifiedDataBuffer> QualBuffers = null;
            Dictionary<QualifiedDataType, IQualifiedDataV1> QualifiedObjects;

            QualifiedValues = new Dictionary<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>>();

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    for (int Loop = 0; Loop < 2; Loop++)
                    {
                        switch (Loop)
                        {
                            case 0:
                                QualBuffers = SelectRows<CQualifiedDataBuffer>(UserDatabaseQueries.QualifiedData,
                                    DBDatalink.ToString(), Instance.ToString(), ECMTag.ToString());
                                break;

                            case 1:
                                QualBuffers = SelectRows<CQualifiedDataBuffer>(DatabaseQueries.QualifiedData,
                                    DBDatalink.ToString(), ECMTag.ToString());
                                break;
                        }

                        for (int PIDLoop = 0; PIDLoop < QualBuffers.Count; PIDLoop++)
                        {
                            // The int column goes through UInt32 before widening, so a negative
                            // stored tag maps back to its unsigned 32-bit value; -1 becomes
                            // 4294967295.
                            PIDTag = (UInt32)QualBuffers[PIDLoop].PIDTag;

                            if (QualifiedValues.TryGetValue(PIDTag, out QualifiedObjects) == false)
                            {
                                QualifiedObjects = new Dictionary<QualifiedDataType, IQualifiedDataV1>();
                                QualifiedValues.Add(PIDTag, QualifiedObjects);
                            }

                            // A FormatException while building the value drops only that row. The
                            // PID entry created above stays, and may be left empty.
                            try
                            {
                                if (QualifiedObjects.ContainsKey((QualifiedDataType)QualBuffers[PIDLoop].DataType) == false)
                                {
                                    QualData = new CQualifiedDataV1(QualBuffers[PIDLoop].Value, (QualifiedDataType)QualBuffers[PIDLoop].DataType);
                                    QualifiedObjects.Add(QualData.DataType, QualData);
                                }
                            }
                            catch (FormatException)
                            { 
                            }
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }
        #endregion

        #region Simulation PID Wrappers

        /// <summary>
        /// Builds PID objects with stored values for one datalink, instance and ECM tag from three
        /// sources in priority order. First the user database, then the main database for this ECM
        /// tag, then main database rows queried with 0 in the ECM tag slot. The first value for a
        /// PID wins, so each later source only fills in PIDs that are still missing.
        /// </summary>
        public void FillPIDValues(int Instance, DATALINK DataLink, UInt64 ECMTag,
                                   out Dictionary<UInt64, IPIDBaseV1> PIDValues)
        {
            PIDValues = new Dictionary<UInt64, IPIDBaseV1>();
            List<CPIDValuesBuffer> Values = null;
            int DBDatalink = GetDatabaseDatalink(DataLink);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    for (int Loop = 0; Loop < 3; Loop++)
                    {
                        switch(Loop)
                        {
                            case 0 :
                                Values = SelectRows<CPIDValuesBuffer>(UserDatabaseQueries.PIDValues,
                                                                      DBDatalink.ToString(), Instance.ToString(),
                                                                      ECMTag.ToString());
                                break;
                            case 1 :
                                Values = SelectRows<CPIDValuesBuffer>(DatabaseQueries.PIDValues,
                                                                      DBDatalink.ToString(), ECMTag.ToString());
                                break;
                            case 2 :
                                Values = SelectRows<CPIDValuesBuffer>(DatabaseQueries.PIDValues,
                                                                      DBDatalink.ToString(), "0");
                                break;
                        }

                        for (int PIDLoop = 0; PIDLoop < Values.Count; PIDLoop++)
                        {
                            UInt64 PIDTag = (uint)Values[PIDLoop].PIDTag;

                            if (PIDValues.ContainsKey(PIDTag) == false)
                            {
                                try
                                {
                                    // If UpdateData cannot parse the stored text, it throws
                                    // FormatException and the PID is skipped for this source, so a
                                    // later source can still supply it.
                                    IPIDBaseV1 PID = CPIDBaseV1.GetPID(PIDTag);
                                    PID.UpdateData(Values[PIDLoop].Value, false);
                                    PID.DefaultData = false;

                                    PIDValues.Add(PID.PID, PID);
                                }
                                catch (FormatException)
                                { 
                                }
                            }
                        }
                    }
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }
        #endregion

        #region Helper Item wrappers

        /// <summary>
        /// Loads every item attribute of a datalink from the bitmap, float and string attribute
        /// queries, in that order, and stores the result in m_ItemAttributeMap. The first row per
        /// item tag and item ID wins, so a bitmap attribute hides a float or string one with the
        /// same pair. Adding the same datalink twice would throw, so callers only call this when
        /// the datalink is missing.
        /// </summary>
        private void GetItems(int DBDatalink)
        {
            Dictionary<uint, Dictionary<ushort, IItemAttributeV1>> ItemAttributes = new Dictionary<uint, Dictionary<ushort, IItemAttributeV1>>();
            Dictionary<ushort, IItemAttributeV1> ItemsByID;
            CItemAttributeV1 Item;
            List<CItemAttributeBuffer> Attributes = null;

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    for (int Loop = 0; Loop < 3; Loop++)
                    {
                        switch (Loop)
                        {
                            case 0 :
                                Attributes = SelectRows<CItemAttributeBuffer>
                                (DatabaseQueries.ItemBitmapAttrs, DBDatalink.ToString(), "0");
                                break;

                            case 1:
                                Attributes = SelectRows<CItemAttributeBuffer>
                                (DatabaseQueries.ItemFloatAttrs, DBDatalink.ToString(), "0");
                                break;

                        case 2 :
                                Attributes = SelectRows<CItemAttributeBuffer>
                                (DatabaseQueries.ItemStringAttrs, DBDatalink.ToString(), "0");
                                break;
                        }

                        for (int i = 0; i < Attributes.Count; i++)
                        {
                            // Each attribute records the PID it belongs to; GetItemNodes uses this
                            // to build its PID map.
                            Item = new CItemAttributeV1((UInt32)Attributes[i].ItemTag,
                                                        (ushort)Attributes[i].ItemID,
                                                        (UInt32)Attributes[i].PIDTag,
                                                        Attributes[i].CustomString);

                            if (ItemAttributes.TryGetValue((UInt32)Attributes[i].ItemTag, out ItemsByID) == false)
                            {
                                ItemsByID = new Dictionary<ushort, IItemAttributeV1>();
                                ItemAttributes.Add((UInt32)Attributes[i].ItemTag, ItemsByID);
                            }

                            if(ItemsByID.ContainsKey((ushort)Attributes[i].ItemID) == false)
                            {
                                ItemsByID.Add((ushort)Attributes[i].ItemID, Item);
                            }
                        }
                    }

                    m_ItemAttributeMap.Add(DBDatalink, ItemAttributes);
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Reloads the feature-tag-to-feature-ID map of one feature node, creating the datalink
        /// level if needed. Any existing entry for the node is removed first and replaced. Within
        /// the node, the first ID per tag wins.
        /// </summary>
        private void GetFeatureNodes(int DBDatalink, ushort FeatureNode)
        {
            if (m_DBMutex.WaitOne())
            {
                try
                {
                    Dictionary<ushort, Dictionary<string, ushort>> FeatureNodeToFeatureTag;

                    if (m_FeatureNodeToFeatureTag.TryGetValue(DBDatalink, out FeatureNodeToFeatureTag) == false)
                    {
                        FeatureNodeToFeatureTag = new Dictionary<ushort, Dictionary<string, ushort>>();
                        m_FeatureNodeToFeatureTag.Add(DBDatalink, FeatureNodeToFeatureTag);
                    }

                    FeatureNodeToFeatureTag.Remove(FeatureNode);

                    List<CFeatureBuffer> Features = SelectRows<CFeatureBuffer>(DatabaseQueries.Features,
                        DBDatalink.ToString(), FeatureNode.ToString());
                    Dictionary<string, ushort> FeatureTagToFeatureID = new Dictionary<string, ushort>(Features.Count);

                    for (int i = 0; i < Features.Count; i++)
                    {
                        if (FeatureTagToFeatureID.ContainsKey(Features[i].FeatureTag) == false)
                        {
                            FeatureTagToFeatureID.Add(Features[i].FeatureTag, (ushort)Features[i].FeatureID);
                        }
                    }

                    FeatureNodeToFeatureTag.Add(FeatureNode, FeatureTagToFeatureID);
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }

        /// <summary>
        /// Builds two maps for one item node: item tag to item ID, and PID to an item tag and item
        /// ID pair. Item attributes are loaded first, because each item's PID comes from its
        /// attribute. Both node entries are removed before the query and added back afterwards, so
        /// calling this for a cached node refreshes it.
        /// </summary>
        private void GetItemNodes(int DBDatalink, ushort ItemNode)
        {
            List<CItemsBuffer> Items;
            Dictionary<ushort, Dictionary<uint, ushort>> ItemNodeToItemMap = null;
            Dictionary<ushort, Dictionary<ulong, KeyValuePair<uint, ushort>>> ItemNodeToPIDMap = null;
            Dictionary<uint, ushort> ItemToIDMap = new Dictionary<uint, ushort>();
            Dictionary<ulong, KeyValuePair<uint, ushort>> PIDToItemMap = new Dictionary<ulong, KeyValuePair<uint, ushort>>();
            Dictionary<uint, Dictionary<ushort, IItemAttributeV1>> ItemAttributeObjects;
            Dictionary<ushort, IItemAttributeV1> ItemAttributesByID;
            IItemAttributeV1 ItemAttribute;
            uint ItemTag = 0;
            ushort ItemID = 0;

            if (m_ItemAttributeMap.TryGetValue(DBDatalink, out ItemAttributeObjects) == false)
            {
                GetItems(DBDatalink);
                ItemAttributeObjects = m_ItemAttributeMap[DBDatalink];
            }

            if (m_ItemNodeToPIDMap.TryGetValue(DBDatalink, out ItemNodeToPIDMap) == false)
            {
                ItemNodeToPIDMap = new Dictionary<ushort, Dictionary<ulong, KeyValuePair<uint, ushort>>>();
                m_ItemNodeToPIDMap.Add(DBDatalink, ItemNodeToPIDMap);
            }

            if (m_ItemNodeToItemMap.TryGetValue(DBDatalink, out ItemNodeToItemMap) == false)
            {
                ItemNodeToItemMap = new Dictionary<ushort, Dictionary<uint, ushort>>();
                m_ItemNodeToItemMap.Add(DBDatalink, ItemNodeToItemMap);
            }

            ItemNodeToPIDMap.Remove(ItemNode);
            ItemNodeToItemMap.Remove(ItemNode);

            if (m_DBMutex.WaitOne())
            {
                try
                {
                    Items = SelectRows<CItemsBuffer>(DatabaseQueries.Items, DBDatalink.ToString(), ItemNode.ToString());

                    for (int i = 0; i < Items.Count; i++)
                    {
                        ItemTag = (uint)Items[i].ItemTag;
                        ItemID = (ushort)Items[i].ItemID;

                        // The first ID per tag wins, as in the other loaders.
                        if (ItemToIDMap.ContainsKey(ItemTag) == false)
                        {
                            ItemToIDMap.Add(ItemTag, ItemID);
                        }

                        // An item can be reached by PID only when it has an attribute, and the
                        // first item seen for a PID wins. Example: if items (100, 1) and (101, 1)
                        // both have attributes naming PID 500, PID 500 maps to (100, 1).
                        if (ItemAttributeObjects.TryGetValue(ItemTag, out ItemAttributesByID) &&
                            ItemAttributesByID.TryGetValue(ItemID, out ItemAttribute) &&
                            PIDToItemMap.ContainsKey((ulong)ItemAttribute.PIDTag) == false)
                        {
                            PIDToItemMap.Add((ulong)ItemAttribute.PIDTag, new KeyValuePair<uint, ushort>(ItemTag, ItemID));
                        }
                    }

                    ItemNodeToPIDMap.Add(ItemNode, PIDToItemMap);
                    ItemNodeToItemMap.Add(ItemNode, ItemToIDMap);
                }
                finally
                {
                    m_DBMutex.ReleaseMutex();
                }
            }
        }
        #endregion

        #region SelectRows & GetSelect Simulator enum-based commands

        /// <summary>
        /// Looks up the SQL text of a main-database query and runs it. The query table is filled
        /// only at the end of OpenDB, so calling this before Open has finished throws.
        /// </summary>
        public List<ObjType> SelectRows<ObjType>(DatabaseQueries Query, params string[] Parameters) where ObjType : new()
        {
            // Callers such as GetScaleFactor pass null, which arrives as a null array rather than
            // an array holding null. It is replaced with an empty array, so String.Format later
            // gets no arguments.
            if (Parameters == null)
            {
                Parameters = new string[] { };
            }

            if (m_RunTimeQueries.ContainsKey(Query) == false)
            {
                throw new Exception("Query not found in run time query list.");
            }

            string SQLQuery = m_RunTimeQueries[Query];
            return SelectRows<ObjType>(m_DB, SQLQuery, Parameters);
        }

        /// <summary>
        /// The user-database counterpart, using the fixed SQL set by FillUserDBRunTimeQueries.
        /// </summary>
        public List<ObjType> SelectRows<ObjType>(UserDatabaseQueries Query, params string[] Parameters) where ObjType : new()
        {
            if (Parameters == null)
            {
                Parameters = new string[] { };
            }

            if (m_UserDBRunTimeQueries.ContainsKey(Query) == false)
            {
                throw new Exception("Query not found in run time query list.");
            }

            string SQLQuery = m_UserDBRunTimeQueries[Query];
            return SelectRows<ObjType>(m_UserDB, SQLQuery, Parameters);
        }

        /// <summary>
        /// Runs SQL on a database handle and turns each result row into a new ObjType. Parameters
        /// are placed by String.Format, and because they are strings, format specifiers such as :d
        /// or :u in the templates have no effect. Column n of a row is written to the nth property
        /// returned by GetProperties, so a buffer's property order must match the query's column
        /// order.
        /// </summary>
        public List<ObjType> SelectRows<ObjType>(int DBType, string SQLQuery, params string[] Parameters) where ObjType : new()
        {
            if (Parameters == null)
            {
                Parameters = new string[] { };
            }

            int SelectID = 0;
            int RowCount = 0;
            int ColumnCount = 0;
            string SQLError;
            string Value;
            PropertyInfo[] Properties = typeof(ObjType).GetProperties();
            CCSVReader Reader = new CCSVReader();

            try
            {
                SQLQuery = String.Format(SQLQuery, Parameters);

                // Up to five attempts. Failures on the first four are dropped, and a failure on
                // the fifth is rethrown as DatabaseException.
                for (int RetryLoop = 0; RetryLoop < 5; RetryLoop++)
                {
                    try
                    {
                        m_EdbDB.ExecuteSQL(DBType, SQLQuery, out SelectID, out SQLError);
                        break;
                    }
                    catch (Exception E)
                    {
                        if (RetryLoop == 4)
                        {
                            throw new DatabaseException(E.Message, E);
                        }
                    }
                }

                // The column count from this call bounds the per-row column loop.
                m_EdbDB.QuerySelectCount(SelectID, out RowCount, out ColumnCount);

                List<ObjType> Results = new List<ObjType>(RowCount);

                for (int RowLoop = 0; RowLoop < RowCount; RowLoop++)
                {
                    ObjType Row = RunTimeProperty.CreateObject<ObjType>();

                    // Each row arrives as one CSV string read field by field. The loop stops early
                    // if a row has fewer fields than columns, leaving the later properties unset.
                    Reader.SetCSV(m_EdbDB.GetResultsString(SelectID, RowLoop, 0));

                    for (int ColumnLoop = 0; ColumnLoop < ColumnCount && Reader.GetNextString(out Value); ColumnLoop++)
                    {
                        // Text columns are not part of the result string, read them separately
                        if (Value == "[text]")
                        {
                            Value = m_EdbDB.GetSelectColumnString(SelectID, RowLoop, Properties[ColumnLoop].Name, 0);
                        }

                        RunTimeProperty.SetPropertyValue<ObjType, string>(Row, Properties[ColumnLoop], Properties[ColumnLoop].Name, Value);
                    }

                    Results.Add(Row);
                }

                return Results;
            }
            catch (COMException E)
            {
                throw new DatabaseException(E.Message, E);
            }
            finally
            {
                // The select handle is freed whether or not rows were read. A failure while
                // freeing is swallowed, so it cannot replace an exception already in flight.
                try
                {
                    m_EdbDB.FreeSelect(SelectID);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Runs a main-database query and returns the raw select handle; the handle is not freed
        /// here. Unlike SelectRows, it does not check the query table first, so an unknown query
        /// gives KeyNotFoundException.
        /// </summary>
        public int GetSelect(DatabaseQueries Query, params string[] Parameters)
        {
            if (Parameters == null)
            {
                Parameters = new string[] { };
            }

            int SelectID = 0;
            string SQLError;
            string SQLQuery = m_RunTimeQueries[Query];

            try
            {
                SQLQuery = String.Format(SQLQuery, Parameters);

                for (int RetryLoop = 0; RetryLoop < 5; RetryLoop++)
                {
                    try
                    {
                        m_EdbDB.ExecuteSQL(m_DB, SQLQuery, out SelectID, out SQLError);
                        break;
                    }
                    catch (Exception E)
                    {
                        if (RetryLoop == 4)
                        {
                            throw new DatabaseException(E.Message, E);
                        }
                    }
                }

                return SelectID;
            }
            catch (COMException E)
            {
                throw new DatabaseException(E.Message, E);
            }
        }
        #endregion

        #region Helper Functions

        /// <summary>
        /// Runs a statement with the same formatting and five-attempt retry as SelectRows, then
        /// frees any select handle it produced. Inserts, updates and deletes on the user database
        /// go through here.
        /// </summary>
        public void ExecuteSQL(int DBType, string SQLQuery, params string[] Parameters)
        {
            if (Parameters == null)
            {
                Parameters = new string[] { };
            }

            int SelectID = 0;

            try
            {
                SQLQuery = String.Format(SQLQuery, Parameters);

                string SQLError;

                for (int RetryLoop = 0; RetryLoop < 5; RetryLoop++)
                {
                    try
                    {
                        m_EdbDB.ExecuteSQL(DBType, SQLQuery, out SelectID, out SQLError);
                        break;
                    }
                    catch (Exception E)
                    {
                        if (RetryLoop == 4)
                        {
                            throw new DatabaseException(E.Message, E);
                        }
                    }
                }
            }
            catch (COMException E)
            {
                throw new DatabaseException(E.Message, E);
            }
            finally
            {
                try
                {
                    m_EdbDB.FreeSelect(SelectID);
                }
                catch
                { }
            }
        }

        /// <summary>
        /// Maps a program datalink to the number used in database rows: J1939 gives 1, ATA (J1708)
        /// gives 2, CDL gives 3, VDIAG gives 4. Any other value goes to the logger as an argument error, and 0 is
        /// returned only if that call returns.
        /// </summary>
        public static int GetDatabaseDatalink(DATALINK ProgramDatalink)
        {
            int DBDatalink = 0;

            switch (ProgramDatalink)
            {
                case DATALINK.J1939:
                    DBDatalink = 1;
                    break;

                case DATALINK.ATA:
                    DBDatalink = 2;
                    break;

                case DATALINK.CDL:
                    DBDatalink = 3;
                    break;

                case DATALINK.VDIAG:
                    DBDatalink = 4;
                    break;

                default:
                    Logger.LogAndThrowException<ArgumentOutOfRangeException>("EDbSimulatorDatabase::GetDatabaseDatalink",
                                  string.Format("Unknown datalink: {0:d}", (int)ProgramDatalink),
                                  LogMessageType.ArgumentError);
                    break;
            }

            return DBDatalink;
        }

        /// <summary>
        /// The program datalink of a number used in database rows (the reverse of GetDatabaseDatalink).
        /// </summary>
        public static DATALINK GetProgramDatalink(int DBDatalink)
        {
            // Tries each program datalink and keeps the one whose number matches. For example, 3
            // matches CDL on the first try and 1 matches J1939 on the third. Any number
            // GetDatabaseDatalink never returns ends in ArgumentOutOfRangeException.
            foreach (DATALINK ProgramDatalink in new DATALINK[] { DATALINK.CDL, DATALINK.ATA, DATALINK.J1939, DATALINK.VDIAG })
            {
                if (GetDatabaseDatalink(ProgramDatalink) == DBDatalink)
                {
                    return ProgramDatalink;
                }
            }

            throw new ArgumentOutOfRangeException("DBDatalink", string.Format("Unknown database datalink: {0:d}", DBDatalink));
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Opens both databases in order. Stale .daf files in the user directory are deleted, and
        /// the main database is built from its script if absent, then opened and version-checked.
        /// The user database is then opened, or created when opening throws or its version is
        /// wrong. The query tables are filled last, only after both handles are valid.
        /// </summary>
        private void OpenDB(string DatabasePath, string DatabaseName, string UserDatabasePath, string UserDatabaseName)
        {
            using (Logger l = new Logger("EDbSimulatorDatabase::OpenDB"))
            {
                // The .daf files are deleted before either database is opened.
                CleanupDAFFiles(UserDatabasePath);

                try
                {
                    CreateDatabaseFromScript(Path.Combine(DatabasePath, DatabaseName));
                    m_EdbDB.OpenDb(m_DBInst, Path.Combine(DatabasePath, DatabaseName),
                         8, ECMSimulatorConstants.DB_APP_NAME,
                         UserDatabasePath,
                         UserDatabasePath,
                         0, out m_DB);
                }
                catch (COMException E)
                {
                    // The handle is reset to the not-open marker, so Dispose does not try to close
                    // it.
                    m_DB = -999999;
                    throw new DatabaseException(E.Message, E);
                }

                if (l.ParseReturnValue(0, m_EdbDB.m_LastError, true,
                                        "OpenDb failure"))
                {
                    // A main database of the wrong version throws here; unlike the user database,
                    // it is never recreated.
                    CheckDBVersions();

                    try
                    {
                        m_EdbDB.OpenDb(m_DBInst, Path.Combine(UserDatabasePath, UserDatabaseName),
                             2, ECMSimulatorConstants.DB_APP_NAME,
                             UserDatabasePath,
                             UserDatabasePath,
                             0, out m_UserDB);
                    }
                    catch (COMException)
                    {
                        // A user database that cannot be opened is rebuilt from scratch.
                        // CreateUserDatabase opens the new file and sets m_UserDB.
                        m_UserDB = -999999;

                        if (CreateUserDatabase(UserDatabasePath, UserDatabaseName) == false)
                        {
                            throw new DatabaseException("Error creating user DB.");
                        }
                    }

                    if (l.ParseReturnValue(0, m_EdbDB.m_LastError, true,
                                        "OpenDb failure"))
                    {
                        // A version mismatch closes and rebuilds the user database, discarding any
                        // data saved in it.
                        if (CheckUserDBVersions() == false)
                        {
                            m_EdbDB.CloseDb(m_UserDB);

                            if (CreateUserDatabase(UserDatabasePath, UserDatabaseName) == false)
                            {
                                m_UserDB = -999999;
                                throw new DatabaseException("Error creating user DB.");
                            }
                        }

                        // Both query tables are filled only here, so enum-based SelectRows calls
                        // fail until this point.
                        FillRunTimeQueries();
                        FillUserDBRunTimeQueries();
                    }
                }
            }
        }

        /// <summary>
        /// A missing main database is built from the SQL script of the same name (.sql) beside it.
        /// A script that fails leaves no database file behind.
        /// </summary>
        private void CreateDatabaseFromScript(string DatabaseFile)
        {
            // The script is the database file's path with its extension changed to .sql, in the
            // same folder.
            string ScriptFile = Path.ChangeExtension(DatabaseFile, ".sql");
            int ScriptDB;
            int SelectID;
            string SQLError;

            // Nothing happens when the database already exists or no script is present; OpenDb
            // then deals with whatever is there.
            if (File.Exists(DatabaseFile) || (File.Exists(ScriptFile) == false))
            {
                return;
            }

            m_EdbDB.CreateDb(m_DBInst, DatabaseFile, ECMSimulatorConstants.DB_APP_NAME, "edb2", 1);
            m_EdbDB.OpenDb(m_DBInst, DatabaseFile, 2, ECMSimulatorConstants.DB_APP_NAME,
                           Path.GetDirectoryName(DatabaseFile), Path.GetDirectoryName(DatabaseFile), 0, out ScriptDB);

            try
            {
                // The whole script file is sent in one ExecuteSQL call.
                m_EdbDB.ExecuteSQL(ScriptDB, File.ReadAllText(ScriptFile), out SelectID, out SQLError);
            }
            catch
            {
                // The database is closed before its file is deleted, and the original exception is
                // rethrown.
                m_EdbDB.CloseDb(ScriptDB);
                File.Delete(DatabaseFile);
                throw;
            }

            m_EdbDB.CloseDb(ScriptDB);
        }

        /// <summary>
        /// Replaces the user database file with a new empty one and opens it into m_UserDB. It
        /// creates the version table, stamped with the current user version, plus the plugin,
        /// diagnostic code, PID value, BDT file and qualified data tables. A COMException is logged
        /// and reported as false; other exceptions propagate.
        /// </summary>
        private bool CreateUserDatabase(string UserDatabasePath, string UserDatabaseName)
        {
            bool CreatedOK = true;

            using (Logger l = new Logger("EDbSimulatorDatabase::CreateUserDatabase"))
            {
                try
                {
                    int LocalSimulationNoInstances;

                    string UserDatabaseFile = Path.Combine(UserDatabasePath, UserDatabaseName);

                    if (Directory.Exists(UserDatabasePath) == false)
                    {
                        Directory.CreateDirectory(UserDatabasePath);
                    }

                    // Any existing file is deleted, so recreating the database loses all saved
                    // user data.
                    if (File.Exists(UserDatabaseFile))
                    {
                        File.Delete(UserDatabaseFile);
                    }

                    m_EdbDB.CreateDb(m_DBInst, Path.Combine(UserDatabasePath, UserDatabaseName),
                                                    ECMSimulatorConstants.SIMULATOR_USER_DB_DESCRIPTION,
                                                    "edb2", 1);
                    m_EdbDB.OpenDb(m_DBInst, Path.Combine(UserDatabasePath, UserDatabaseName),
                        2, ECMSimulatorConstants.DB_APP_NAME,
                             UserDatabasePath, UserDatabasePath, 0, out m_UserDB);

                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.VERSION_TABLE_NAME,
                        ECMSimulatorConstants.VERSION_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);
                    // The stamp is the current time as yyyyMMddHHmm text. All four arguments are
                    // strings, so the :d and :u specifiers leave them as given.
                    ExecuteSQL(m_UserDB, @"INSERT INTO {0} (V1, V2, TimeStamp) VALUES ({1:d}, {2:d}, {3:u})",
                                                        ECMSimulatorConstants.VERSION_TABLE_NAME,
                                                        ECMSimulatorConstants.CurrentUserV1.ToString(),
                                                        ECMSimulatorConstants.CurrentUserV2.ToString(),
                                                        DateTime.Now.ToString("yyyyMMddHHmm"));
                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.PLUGINS_TABLE_NAME, ECMSimulatorConstants.PLUGINS_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);
                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.DIAGCODES_TABLE_NAME,
                        ECMSimulatorConstants.DIAGCODES_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);
                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.PIDVALUES_TABLE_NAME,
                        ECMSimulatorConstants.PIDVALUES_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);
                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.BDTFILES_TABLE_NAME,
                        ECMSimulatorConstants.BDTFILES_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);
                    m_EdbDB.CreateTable(m_UserDB, ECMSimulatorConstants.QUALIFIEDDATA_TABLE_NAME,
                        ECMSimulatorConstants.QUALIFIEDDATA_TABLE_DEFINITION, 0, out LocalSimulationNoInstances);

                    
                }
                catch (COMException E)
                {
                    l.LogException(E, LogMessageType.CriticalError);
                    CreatedOK = false;
                }
            }

            return CreatedOK;
        }

        /// <summary>
        /// Reads the main database version and throws DatabaseException through the logger when
        /// IsExpectedVersion rejects it.
        /// </summary>
        private void CheckDBVersions()
        {
            using (Logger l = new Logger("EDbSimulatorDatabase::CheckDBVersions"))
            {
                m_DatabaseVersion = GetDatabaseVersion(m_DB);

                if (IsExpectedVersion() == false)
                {
                    l.LogAndThrowException<DatabaseException>(new DatabaseException("The database version is not compatible with the software version"), LogMessageType.CriticalError);
                }
            }
        }

        /// <summary>
        /// Reads the user database version and returns false instead of throwing; OpenDB answers
        /// false by rebuilding the file.
        /// </summary>
        private bool CheckUserDBVersions()
        {
            bool IsOK = false;

            using (Logger l = new Logger("EDbSimulatorDatabase::CheckUserDBVersions"))
            {
                m_UserDatabaseVersion = GetDatabaseVersion(m_UserDB);

                if (IsExpectedUserVersion())
                {
                    IsOK = true;
                }
            }

            return IsOK;
        }

        /// <summary>
        /// Deletes every .daf file in the directory. A missing directory is not an error.
        /// </summary>
        private void CleanupDAFFiles(string DafDirectory)
        {
            if (System.IO.Directory.Exists(DafDirectory))
            {
                foreach (string FileLoop in System.IO.Directory.GetFiles(DafDirectory, "*.daf"))
                {
                    System.IO.File.Delete(FileLoop);
                }
            }
        }

        /// <summary>
        /// Reads V1 and V2 from the first row of the version info table on the given handle. It
        /// uses raw SQL because the query tables are not yet filled when OpenDB calls it. An empty
        /// table throws.
        /// </summary>
        private DatabaseVersion GetDatabaseVersion(int DBType)
        {
            DatabaseVersion Ver = new DatabaseVersion();

            using (Logger l = new Logger("EDbSimulatorDatabase::IsExpectedVersion"))
            {
                if (m_DBMutex.WaitOne())
                {
                    try
                    {
                        List<DatabaseVersion> VerResults = 
                            SelectRows<DatabaseVersion>(DBType, "SELECT V1, V2 FROM {0}", ECMSimulatorConstants.VERSIONINFO_TABLE_NAME);

                        if (VerResults.Count > 0)
                        {
                            Ver.V1 = VerResults[0].V1;
                            Ver.V2 = VerResults[0].V2;
                        }
                        else
                        {
                            throw new Exception("Data version cannot be obtained");
                        }
                    }
                    finally
                    {
                        m_DBMutex.ReleaseMutex();
                    }
                }
            }

            return Ver;
        }

        /// <summary>
        /// Loads the main database's SQL templates from its run-time select table. Only rows whose
        /// Name exactly matches a DatabaseQueries member are kept. A name listed twice, or a second
        /// call, makes Dictionary.Add throw.
        /// </summary>
        public void FillRunTimeQueries()
        {
            using (Logger l = new Logger("EDbSimulatorDatabase::FillRunTimeQueries"))
            {
                if (m_DBMutex.WaitOne())
                {
                    try
                    {
                        List<RunTimeQueries> QueryResults =
                            SelectRows<RunTimeQueries>(m_DB, "SELECT Name, SQL FROM {0}", ECMSimulatorConstants.RUNTIMESELECT_TABLE_NAME);

                        for (int Loop = 0; Loop < QueryResults.Count; Loop++)
                        {
                            // Enum.IsDefined with a string is case-sensitive, so 'plugins' would
                            // not match Plugins.
                            if (Enum.IsDefined(typeof(CEDbSimulatorDatabase.DatabaseQueries), QueryResults[Loop].Name))
                            {
                                m_RunTimeQueries.Add((CEDbSimulatorDatabase.DatabaseQueries)Enum.Parse(typeof(CEDbSimulatorDatabase.DatabaseQueries), QueryResults[Loop].Name), QueryResults[Loop].SQL);
                            }
                        }
                    }
                    finally
                    {
                        m_DBMutex.ReleaseMutex();
                    }
                }
            }
        }

        /// <summary>
        /// The user database queries are fixed text here, not read from a table. Placeholder order
        /// must match the callers: DiagnosticCodes takes datalink then instance; PIDValues and
        /// QualifiedData take datalink, instance and ECM tag; PluginsEnabled and BDTFiles take the
        /// instance. Calling this twice throws from Dictionary.Add.
        /// </summary>
        public void FillUserDBRunTimeQueries()
        {
            using (Logger l = new Logger("EDbSimulatorDatabase::FillUserDBRunTimeQueries"))
            {
                m_UserDBRunTimeQueries.Add(UserDatabaseQueries.DiagnosticCodes, @"SELECT CID, FMI, Status, Count, First, Last, SecLvL, RTCFirst, RTCLast, ActivationTime, HistogramData FROM DiagnosticCodes WHERE Datalink = {0:d} AND Instance = {1:d}");
                m_UserDBRunTimeQueries.Add(UserDatabaseQueries.PluginsEnabled, @"SELECT PluginID, Enabled FROM Plugins WHERE Instance = {0:d}");
                m_UserDBRunTimeQueries.Add(UserDatabaseQueries.PIDValues, @"SELECT MAXROWS = -1 PIDTag, ECMTag, Value FROM PIDValues WHERE Datalink = {0:d} AND Instance = {1:d} AND ECMTag = {2:u}");
                m_UserDBRunTimeQueries.Add(UserDatabaseQueries.BDTFiles, @"SELECT BlockID, Index, File FROM BDTFiles WHERE Instance = {0:d}");
                m_UserDBRunTimeQueries.Add(UserDatabaseQueries.QualifiedData, @"SELECT PIDTag, DataType, Value FROM QualifiedData WHERE Datalink = {0:d} AND Instance = {1:d} AND ECMTag = {2:u}");
            }
        }

        /// <summary>
        /// True only when the text starts with an upper-case Y: 'Yes' and 'Y' give true, while 'y'
        /// or 'N' give false. A null value throws, and so does an empty one, since Substring(0, 1)
        /// needs one character.
        /// </summary>
        private static bool ConvertEDBBoolToBool(string EDBBool)
        {
            bool ConvertedBool = false;

            if (EDBBool.Substring(0, 1) == "Y")
            {
                ConvertedBool = true;
            }

            return ConvertedBool;
        }

        /// <summary>
        /// Writes one row of a user-database table from a buffer object. It first selects rows
        /// matching the unique fields. With no match it inserts unless DeleteRow is true, in which
        /// case nothing happens. With a match it updates, or deletes when DeleteRow is true.
        /// Nothing is read or written when m_DBSaves is false.
        /// </summary>
        private bool ModifyDatabase<ObjType>(string TableName, ObjType Data, bool DeleteRow, params UniqueFields[] UniqueIDs) where ObjType : new()
        {
            bool DataModified = false;

            if (m_DBSaves)
            {
                int DBHandle = -1;

                if (UniqueIDs == null)
                {
                    UniqueIDs = new UniqueFields[0];
                }

                if (Data == null)
                {
                    throw new ArgumentNullException("ObjType Data");
                }

                // Build either an insert, an update or a delete statement for the row
                Type BufferType = typeof(ObjType);
                PropertyInfo[] Properties = BufferType.GetProperties();
                Dictionary<string, PropertyInfo> Fields = new Dictionary<string, PropertyInfo>();
                StringBuilder SQLQuery;
                StringBuilder SQLWhereClause = null;
                bool SaveToDatabase = false; ;

                // Get all the fields that are supposed to be updated, & speed up lookup time
                foreach (PropertyInfo PInfo in Properties)
                {
                    Fields.Add(PInfo.Name, PInfo);
                }

                if (Fields.Count > 0)
                {
                    SQLQuery = new StringBuilder(@"SELECT ");

                    // Only the first property is selected; the query serves only to learn whether
                    // a matching row exists.
                    foreach (PropertyInfo PInfo in Properties)
                    {
                        SQLQuery.Append(PInfo.Name);
                        break;
                    }

                    SQLQuery.Append(@" FROM ");
                    SQLQuery.Append(TableName);

                    // Example: SaveBDTFile with instance 2, block 7 and index 0 gives WHERE
                    // Instance=2 AND BlockID=7 AND Index=0. Each value is placed with its own
                    // UniqueFields format.
                    if (UniqueIDs.Length > 0)
                    {
                        SQLWhereClause = new StringBuilder(@" WHERE ");

                        for (int i = 0; i < UniqueIDs.Length; i++)
                        {
                            SQLWhereClause.Append(UniqueIDs[i].FieldName);
                            SQLWhereClause.Append(@"=");
                            SQLWhereClause.AppendFormat(UniqueIDs[i].Formatter, UniqueIDs[i].Value);

                            if (i != UniqueIDs.Length - 1)
                            {
                                SQLWhereClause.Append(@" AND ");
                            }
                        }
                    }

                    List<ObjType> Results = SelectRows<ObjType>(m_UserDB, SQLQuery.ToString() + SQLWhereClause.ToString());

                    if (Results.Count == 0)
                    {
                        if (DeleteRow == false)
                        {
                            SQLQuery = new StringBuilder(@"INSERT INTO ");
                            SQLQuery.Append(TableName);
                            SQLQuery.Append(" (");

                            // Unique fields that are not buffer properties are inserted as extra
                            // leading columns, so the key lands in the new row. Unique fields that
                            // are also properties are written from the buffer instead.
                            for (int i = 0; i < UniqueIDs.Length; i++)
                            {
                                if (Fields.ContainsKey(UniqueIDs[i].FieldName) == false)
                                {
                                    SQLQuery.Append(UniqueIDs[i].FieldName);
                                    SQLQuery.Append(",");
                                }
                            }

                            // The Keys and Values of one unchanged dictionary enumerate in
                            // matching order, which keeps this column list aligned with the value
                            // list built below.
                            foreach (string PropName in Fields.Keys)
                            {
                                SQLQuery.Append(PropName);
                                SQLQuery.Append(",");
                            }

                            if ((SQLQuery.Length > 0) && (SQLQuery[SQLQuery.Length - 1] == ','))
                            {
                                SQLQuery.Remove(SQLQuery.Length - 1, 1);
                            }

                            SQLQuery.Append(") VALUES (");

                            for (int i = 0; i < UniqueIDs.Length; i++)
                            {
                                if (Fields.ContainsKey(UniqueIDs[i].FieldName) == false)
                                {
                                    SQLQuery.AppendFormat(UniqueIDs[i].Formatter, UniqueIDs[i].Value);
                                    SQLQuery.Append(",");
                                }
                            }

                            foreach (PropertyInfo FieldData in Fields.Values)
                            {
                                // Each value is formatted with the first DBFieldAttribute of its
                                // property.
                                DBFieldAttribute[] DBFormatter = (DBFieldAttribute[])FieldData.GetCustomAttributes(typeof(DBFieldAttribute), false);

                                for (int i = 0; i < DBFormatter.Length; i++)
                                {
                                    SQLQuery.AppendFormat(DBFormatter[i].Formatter, RunTimeProperty<ObjType>.GetPropertyValue<object>(Data, FieldData.Name));
                                    SQLQuery.Append(",");
                                    break;
                                }
                            }

                            // The trailing comma left by the loops is trimmed before the closing
                            // parenthesis.
                            if ((SQLQuery.Length > 0) && (SQLQuery[SQLQuery.Length - 1] == ','))
                            {
                                SQLQuery.Remove(SQLQuery.Length - 1, 1);
                            }

                            SaveToDatabase = true;
                            SQLQuery.Append(@")");
                        }
                    }
                    else
                    {
                        SaveToDatabase = true;

                        if (DeleteRow)
                        {
                            // A delete removes every row that matches the WHERE clause, not just
                            // one.
                            SQLQuery = new StringBuilder(@"DELETE FROM ");
                            SQLQuery.Append(TableName);
                        }
                        else
                        {
                            // An update sets every property that carries a DBFieldAttribute and
                            // reuses the same WHERE clause, so all matching rows change.
                            SQLQuery = new StringBuilder(@"UPDATE ");
                            SQLQuery.Append(TableName);
                            SQLQuery.Append(" SET ");

                            foreach (PropertyInfo FieldData in Fields.Values)
                            {
                                DBFieldAttribute[] DBFormatter = (DBFieldAttribute[])FieldData.GetCustomAttributes(typeof(DBFieldAttribute), false);

                                for (int i = 0; i < DBFormatter.Length; i++)
                                {
                                    SQLQuery.Append(FieldData.Name);
                                    SQLQuery.Append("=");
                                    SQLQuery.AppendFormat(DBFormatter[i].Formatter, RunTimeProperty<ObjType>.GetPropertyValue<object>(Data, FieldData.Name));
                                    SQLQuery.Append(", ");
                                    break;
                                }
                            }

                            // Trims the final comma and space left after the last assignment.
                            if ((SQLQuery.Length > 1) && (SQLQuery[SQLQuery.Length - 2] == ',') && (SQLQuery[SQLQuery.Length - 1] == ' '))
                            {
                                SQLQuery.Remove(SQLQuery.Length - 2, 2);
                            }
                        }

                        SQLQuery = SQLQuery.Append(SQLWhereClause.ToString());
                    }

                    if (SaveToDatabase)
                    {
                        ExecuteSQL(m_UserDB, SQLQuery.ToString(), null);

                        // After each delete, PackTable runs on the table's handle.
                        if (DeleteRow)
                        {
                            DBHandle = m_EdbDB.GetTableHandle(m_UserDB, TableName);
                            m_EdbDB.PackTable(DBHandle, 0);
                        }
                    }
                }
            }
            else
            {
                DataModified = true;
            }

            return DataModified;
        }

        /// <summary>
        /// Turns escape sequences stored as text into control characters; for example, the two
        /// characters backslash and n become one line feed.
        /// </summary>
        private static string ConvertDBString(string DBString)
        {
            DBString = DBString.Replace(@"\r\n", "\r\n");
            DBString = DBString.Replace(@"\r", "\r");
            DBString = DBString.Replace(@"\n", "\n");

            return DBString;
        }


        #region Datasimulation methods
        /// <summary>
        /// Starts the recursive walk with an empty definition map, so each definition ID is decided
        /// at most once per request.
        /// </summary>
        private List<CDataSimulationBuffer> GetFunctionsByNode(int SimulationNode)
        {
            List<CDataSimulationBuffer> Functions = new List<CDataSimulationBuffer>();
            Dictionary<int, bool> FunctionDefinitions = new Dictionary<int, bool>(); // DefinitionID, Include

            Functions = GetFunctionsByNodeRecursive(SimulationNode, ref FunctionDefinitions);

            return Functions;
        }

        /// <summary>
        /// Collects a node's included functions, then recurses into each distinct ParentNode value
        /// its rows name, other than the node itself. The first row seen for a definition ID
        /// decides it, in this node before its parents, so an excluded definition blocks the same
        /// ID further up. Example: node 5 excludes definition 10 and names parent 2; node 2
        /// includes definitions 10 and 11. The result is definition 11 only.
        /// </summary>
        private List<CDataSimulationBuffer> GetFunctionsByNodeRecursive(int SimulationNode, ref Dictionary<int, bool> FunctionDefinitions)
        {
            List<CDataSimulationBuffer> Functions = new List<CDataSimulationBuffer>();
            List<CDataSimulationBuffer> SimulationRoot;
            Dictionary<int, int> SubSimulationNodes = new Dictionary<int, int>();

            // Determine the 'super' root node, as data simulation is applied from
            // root to node
            if (m_DBDataSimulations.TryGetValue(SimulationNode, out SimulationRoot))
            {
                foreach (CDataSimulationBuffer DS in SimulationRoot)
                {
                    if (FunctionDefinitions.ContainsKey(DS.DefinitionID) == false)
                    {
                        // The map is passed by ref and shared across the recursion, so a decision
                        // made here holds for every parent visited later.
                        FunctionDefinitions.Add(DS.DefinitionID, ConvertEDBBoolToBool(DS.Include));

                        if (ConvertEDBBoolToBool(DS.Include))
                        {
                            Functions.Add(DS);
                        }
                    }

                    if (SubSimulationNodes.ContainsKey(DS.ParentNode) == false)
                    {
                        SubSimulationNodes.Add(DS.ParentNode, 0);
                    }
                }

                foreach (int ChildNode in SubSimulationNodes.Keys)
                {
                    // A row that names its own node as parent ends the walk at that node.
                    if (ChildNode != SimulationNode)
                    {
                        Functions.AddRange(GetFunctionsByNodeRecursive(ChildNode, ref FunctionDefinitions));
                    }
                }
            }

            return Functions;
        }
        #endregion

        #region Public enumerated definitions

        /// <summary>
        /// Member names must equal the Name column of the run-time select table. FillRunTimeQueries
        /// loads only matching rows, and SelectRows throws for a member with no SQL loaded.
        /// </summary>
        public enum DatabaseQueries : int
        {
            ECMTagAttrs, ItemBitmapAttrs, ItemStringAttrs, ItemFloatAttrs, PIDsWithNoItems, Plugins, Features,
            FeatureGroupItems, FeatureAttrs, PGNInfo, ParameterInfo, UnitFactors, CalSteps, DiagnosticCodeExceptions,
            MIDDescriptions, ScaleFactors, FMIDescriptions, CIDDescriptions, SPNDescriptions, PIDGeneralPrivateAttrs,
            PIDDescriptions, Applications, ApplicationECMs, DiagnosticCodes, ApplicationDiagnosticCodes, PIDValues,
            ECMDataSimulations, BDTDefinitions, BDTFiles, QualifiedData, Items, TestCommands
        }

        /// <summary>
        /// The members match the fixed SQL added by FillUserDBRunTimeQueries.
        /// </summary>
        public enum UserDatabaseQueries : int
        {
            PluginsEnabled, PIDValues, DiagnosticCodes, BDTFiles, QualifiedData
        }
        #endregion

        #region Private Variables

        private LANGUAGE m_Language;
        /// <summary>
        /// The engine object that every handle below belongs to.
        /// </summary>
        private EdbObjClass m_EdbDB;
        /// <summary>
        /// The engine instance handle from CreateInstance; -999999 until Open runs.
        /// </summary>
        private int m_DBInst;
        /// <summary>
        /// The main database handle; -999999 while not open.
        /// </summary>
        private int m_DB;
        /// <summary>
        /// The user database handle; -999999 while not open or after a failed rebuild.
        /// </summary>
        private int m_UserDB;

        private DatabaseVersion m_DatabaseVersion;
        private DatabaseVersion m_UserDatabaseVersion;
        /// <summary>
        /// Main-database SQL templates by query name, filled from the database at the end of
        /// OpenDB.
        /// </summary>
        private Dictionary<DatabaseQueries, string> m_RunTimeQueries;
        /// <summary>
        /// User-database SQL templates by query name, set as fixed text at the end of OpenDB.
        /// </summary>
        private Dictionary<UserDatabaseQueries, string> m_UserDBRunTimeQueries;

        private List<IPluginDataV1> m_AllPlugins;
        private Dictionary<int, UnitFactorsBuffer> m_UnitScalingAndOffset;
        private Dictionary<int, ScaleFactorBuffer> m_ScaleFactors;
        private List<IFMIDescriptionsV1> m_FMIDescriptions;

        /// <summary>
        /// Hashtable caches keyed by boxed int database datalink. Their values are the lists handed
        /// to callers.
        /// </summary>
        private Hashtable m_CIDDescriptions;
        private Hashtable m_MIDDescriptions;
        private Hashtable m_DiagnosticCodeExceptions;
        private List<ISPNDescriptionsV1> m_SPNDescriptions;
        /// <summary>
        /// Keyed by the 32-bit PID; filled together with m_PGNsToParameters by GetParameterInfo.
        /// </summary>
        private Dictionary<UInt32, IParameterInfoV1> m_ParameterInfo;
        private Dictionary<UInt32, List<IParameterInfoV1>> m_PGNsToParameters;
        private Dictionary<UInt32, IPGNInfoV1> m_PGNInfo;
 
        // Key is DATALINK & ID (PID or item) & node
        private Dictionary<int, Dictionary<uint, Dictionary<ushort, IItemAttributeV1>>> m_ItemAttributeMap;
        /// <summary>
        /// Database datalink, then item node, then item tag to item ID; filled one node at a time
        /// by GetItemNodes.
        /// </summary>
        private Dictionary<int, Dictionary<ushort, Dictionary<uint, ushort>>> m_ItemNodeToItemMap;
        /// <summary>
        /// Database datalink, then item node, then PID to the item tag and item ID it resolves to.
        /// </summary>
        private Dictionary<int, Dictionary<ushort, Dictionary<ulong, KeyValuePair<uint, ushort>>>> m_ItemNodeToPIDMap;

        // Key is PID
        private Hashtable m_PIDsWithNoItem;

        // Key is DATALINK & ECM Tag
        private Dictionary<int, Dictionary<ulong, IECMTagAttributeV1>> m_ECMTagAttributes;

        // Key is DBDatalink & PID
        private Dictionary<int, Dictionary<ulong, IPIDAttributeV1>> m_PIDAttributes;
        /// <summary>
        /// Database datalink and PID to description, in the current language.
        /// </summary>
        private Dictionary<int, Dictionary<ulong, IPIDDescriptionV1>> m_PIDDescriptions;
        
        // Key is DATALINK & FeatureTag & FeatureID
        private Dictionary<int, Dictionary<string, Dictionary<ushort, IFeatureAttrsV1>>> m_FeatureAttr;

        // Key is DATALINK & Feature Node (can't share with item node 'cuz they're different) & FeatureTag
        private Dictionary<int, Dictionary<ushort, Dictionary<string, ushort>>> m_FeatureNodeToFeatureTag;

        // Key is DATALINK & FeatureTag & FeatureID
        private Dictionary<int, Dictionary<string, Dictionary<ushort, List<IFeatureGroupItemsV1>>>> m_FeatureGroups;

        // Key is ProgramType
        private Dictionary<int, List<IApplicationV1>> m_Applications;

        // Key is ApplicationID
        private Dictionary<int, List<IApplicationECMV1>> m_ApplicationECMs;

        // Key is SimulationNode
        private Dictionary<int, List<CDataSimulationBuffer>> m_DBDataSimulations;
        
        // Key is DBDatalink & diagnostic code ID
        private Dictionary<int, Dictionary<int, CDiagnosticCodesV1>> m_ApplicationDiagnosticCodes;
        /// <summary>
        /// Filled once by GetBDTDefinitions.
        /// </summary>
        private List<IBDTDefinitionV1> m_BDTDefinitions;
        /// <summary>
        /// Application ID, then ECM tag, to the BDT file list.
        /// </summary>
        private Dictionary<int, Dictionary<ulong, List<IBDTFileV1>>> m_ApplicationBDTFiles;

        // Key is DBDatalink & FeatureTag & FeatureID
        private Dictionary<int, Dictionary<string, Dictionary<ushort, ITestCommandV1>>> m_CalCommands;

        #endregion

        #endregion
    }
}
