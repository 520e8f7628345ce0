using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Class to act as a connection to the EDB and to buffer plugin data
    /// </summary>
    public class CPluginDatabaseV1 : IPluginDatabaseInterfaceV1
    {
        #region Private Members

        private CEDbSimulatorDatabase m_Database;
        private int m_Instance;
        private ulong m_DeviceID;

        /// <summary>
        /// This member is used to hold the events for each PID in the databse.
        /// </summary>
        private Dictionary<ulong, EventHandler<CPIDChangeEventArgsV1>> m_PIDChangeEvents;

        /// <summary>
        /// This member is used to simulate data values as defined in the Application Data Simulation File and the Plugin Data Simulation File
        /// </summary>
        private CDataSimulation m_DataSimulations;

        /// <summary>
        /// This member is used to hold all the PID value for the current instance of the application.  
        /// The reason it is being held in memory is to keep the value simulation changing them for each call, i.e. values change each time 
        /// the PID is read.
        /// </summary>
        private Dictionary<DATALINK, Dictionary<ulong, IPIDBaseV1>> m_PIDValues;

        /// <summary>
        /// This member is used to hold all the qualified data for all PID values
        /// </summary>
        private Dictionary<DATALINK, Dictionary<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>>> m_QualifiedValues;

        /// <summary>
        /// This is the member that will hold all diagnostic codes in the application.
        /// </summary>
        private Dictionary<DATALINK, List<IDiagnosticCodesV1>> m_DiagnosticCodes;

        /// <summary>
        /// This is the locker that will use to isolate the diagnostic codes for updates or retrieval
        /// </summary>
        private object DiagCodesLocker = new object();

        /// <summary>
        /// This is the locker that we will use to isolate PIDs when they are being updated.
        /// </summary>
        private object PIDLocker = new object();

        /// <summary>
        /// This is the locker that we will use to isolate the BDT Files when they are being updated.
        /// </summary>
        private object BDTFileLocker = new object();

        /// <summary>
        /// This is a member to hold all the plugins that are enabled
        /// </summary>
        private Dictionary<Guid, bool> m_EnabledPlugins;

        /// <summary>
        /// This is a member that will hold all the BDT files in this instance
        /// </summary>
        private List<IBDTFileV1> m_BDTFiles;

        #endregion

        #region ctor

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Database">The database connection object as defined by CEDbSimulatorDatabase - EDBXLib</param>
        /// <param name="Instance">The current instance of the application from which this object was created</param>
        public CPluginDatabaseV1(CEDbSimulatorDatabase Database, int Instance)
        {
            m_Database = Database;
            m_Instance = Instance;

            // Initialize PID change events
            m_PIDChangeEvents = new Dictionary<ulong, EventHandler<CPIDChangeEventArgsV1>>();

            // Initialize data simulation
            m_DataSimulations = new CDataSimulation(this);

            // Initalize the other member variabls.
            m_PIDValues = new Dictionary<DATALINK, Dictionary<ulong, IPIDBaseV1>>();
            m_QualifiedValues = new Dictionary<DATALINK, Dictionary<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>>>();
            m_DiagnosticCodes = new Dictionary<DATALINK, List<IDiagnosticCodesV1>>();
            // Null means the enabled plugins have not been read yet. GetAllEnabledPlugins fills
            // this once and then returns the same dictionary.
            m_EnabledPlugins = null;
        }
        #endregion

        #region Public Functions 

        /// <summary>
        /// This function will initialize the object when the device id changes *Depricated*
        /// </summary>
        /// <param name="DataLink">The DATALINK enum to init the device ID for.</param>
        /// <param name="DeviceID">The new device id</param>
        /// <remarks>
        /// This function sets all of the database objects to a new device ID.  When we are simulating we will choose a device id and set all 
        /// the data to that device id.  This will change the data pulled from the database.  This function just re-initializes all of the data
        /// to the new device ID.
        /// </remarks>
        public void Initialize(DATALINK DataLink, ulong DeviceID)
        {
            // This overload only changes the device ID and drops the PID and qualified caches.
            // Diagnostic codes, simulations and BDT files are kept as they were.
            m_DeviceID = DeviceID;

            // Clear out all of the old PIDs for this instance
            lock (this.PIDLocker)
            {
                m_PIDValues.Remove(DataLink);
                m_QualifiedValues.Remove(DataLink);
            }
        }

        /// <summary>
        /// Function that initializes all of the database objects in this instance to eliminate unnecessary hits on the EDB file
        /// </summary>
        /// <param name="DataLink">The DataLink to initialize the plugin for.</param>
        /// <param name="ApplicationID">The ID of the current application</param>
        /// <param name="DeviceID">The device ID of the application</param>
        /// <param name="SimulationNode">The pipe node value, i.e. what XML node we are going to use to simulate data</param>
        public void Initialize(DATALINK DataLink, ulong DeviceID, int ApplicationID, int SimulationNode)
        {
            // Set the simulation device ID to the same as this applicaiton instance
            m_DeviceID = DeviceID;

            // Clear out all of the old PIDs for this instance
            lock (this.PIDLocker)
            {
                m_PIDValues.Remove(DataLink);
                m_QualifiedValues.Remove(DataLink);
            }
            // Diagnostic codes are removed here. The new list is stored further down with the
            // indexer, which replaces any entry added in between.
            lock (this.DiagCodesLocker)
            {
                m_DiagnosticCodes.Remove(DataLink);
            }

            // Get the diagnostic codes for the application
            List<IDiagnosticCodesV1> DTCs;
            // DTCs are read from the application and device tables here. The per-instance table is
            // used only by GetDiagnosticCodes when no entry is cached.
            m_Database.FillApplicationDiagnostics(DataLink, ApplicationID, DeviceID, out DTCs);

            // Get the simulation information
            m_DataSimulations.SetFunctions(m_Database.GetApplicationECMDataSimulations(DataLink, SimulationNode), DataLink);

            // Get all of the BAT test commands for this ECM
            m_Database.FillTestCommands(DataLink, ApplicationID, DeviceID);

            // Get all of the BDT Files
            m_BDTFiles = new List<IBDTFileV1>(m_Database.GetApplicationBDTFiles(ApplicationID, DeviceID));

            // Add the DTCs to the data member
            lock (this.DiagCodesLocker)
            {
                m_DiagnosticCodes[DataLink] = DTCs;
            }
        }

        /// <summary>
        /// USED FOR PLUGIN CREATOR ONLY - This function is used to get all available plugins in the database.
        /// </summary>
        /// <returns>List of IPluginData</returns>
        /// <remarks>
        /// USED FOR PLUGIN CREATOR ONLY
        /// </remarks>
        public List<IPluginDataV1> GetAllAvailablePlugins()
        {
            return m_Database.GetAllAvailablePlugins();
        }

        /// <summary>
        /// USED FOR PLUGIN CREATOR ONLY - This function is used to get all the enabled plugins at a given instance of the application
        /// </summary>
        /// <returns>Dictionary of plugin IDs and whether they are enabled</returns>
        public Dictionary<Guid, bool> GetAllEnabledPlugins()
        {
            if (m_EnabledPlugins == null)
            {
                // Read only once per object. Later changes in the database are not seen until a
                // new instance is created.
                m_Database.GetAllEnabledPlugins(m_Instance, out m_EnabledPlugins);
            }

            return m_EnabledPlugins;
        }

        /// <summary>
        /// This is the function to get the scale factor and offset
        /// </summary>
        /// <param name="Index">UnitScaleIndex to get the scale factor and offset for.</param>
        /// <param name="ScaleFactor">Return value scale factor for given index.</param>
        /// <param name="Offset">Return value offset for given index.</param>
        /// <returns>True if found</returns>
        public bool GetUnitScalingAndOffset(int Index, out double ScaleFactor, out double Offset)
        {
            return m_Database.GetUnitScalingAndOffset(Index, out ScaleFactor, out Offset);
        }

        /// <summary>
        /// Gets the scale factor for the given unit scale index.
        /// </summary>
        /// <param name="Index">UnitScaleIndex to get scale factor for.</param>
        /// <param name="ScaleFactor">Return value scale factor for given index.</param>
        /// <returns>True is scale factor is found for the given UnitScaleIndex.</returns>
        public bool GetScaleFactor(int Index, out double ScaleFactor)
        {
            return m_Database.GetScaleFactor(Index, out ScaleFactor);
        }

        /// <summary>
        /// Gets the CID descriptions from the database and returns them as a list.
        /// </summary>
        /// <returns>List of CID descriptions.</returns>
        public List<ICIDDescriptionsV1> GetCIDDescriptions(DATALINK Datalink)
        {
            return m_Database.GetCIDDescriptions(Datalink);
        }

        /// <summary>
        /// Gets the SPN descriptions from the database as a list
        /// </summary>
        /// <returns>List of SPNDescriptions</returns>
        public List<ISPNDescriptionsV1> GetSPNDescriptions()
        {
            return m_Database.GetSPNDescriptions();
        }

        /// <summary>
        /// Gets the BAT command for the given datalink
        /// </summary>
        /// <param name="Datalink">The driver</param>
        /// <param name="Feature">The feature to get the command for</param>
        /// <param name="FoundCalStep">Return value for the cal step</param>
        /// <returns>True is a CalStep is returned</returns>
        public bool GetTestCommand(DATALINK Datalink, string Feature, out ITestCommandV1 FoundCalStep)
        {
            // Device-specific queries use m_DeviceID. It keeps its default of zero until one of
            // the Initialize overloads has run.
            return m_Database.GetTestCommand(Datalink, m_DeviceID, Feature, out FoundCalStep);
        }

        /// <summary>
        /// Gets all of the FMI descriptions from the database as a list.
        /// </summary>
        /// <returns>List of FMI descriptions.</returns>
        public List<IFMIDescriptionsV1> GetFMIDescriptions()
        {
            return m_Database.GetFMIDescriptions();
        }

        /// <summary>
        /// Gets the MIDDescriptions based on MID type and returns them as a list.
        /// </summary>
        /// <param name="Datalink">CalComm Datalink to get MIDs for.</param>
        /// <returns>List of MID descriptions.</returns>
        public List<IMIDDescriptionsV1> GetMIDDescriptions(DATALINK Datalink)
        {
            return m_Database.GetMIDDescriptions(Datalink);
        }

        /// <summary>
        /// Gets the diagnostic code exceptions for the given datalink and returns them as a list.
        /// </summary>
        /// <param name="Datalink">CalComm Datalink to get the exceptions for.</param>
        /// <returns>List of diagnostic code exceptions.</returns>
        public List<IDiagnosticCodeExceptionsV1> GetDiagnosticCodeExceptions(DATALINK Datalink)
        {
            return m_Database.GetDiagnosticCodeExceptions(Datalink);
        }

        /// <summary>
        /// This function will get the parameter info for a given PID
        /// </summary>
        /// <param name="PIDTag">a single PID tag or a bitwise OR'd group of PID tags.</param>
        /// <param name="ParamInfo">Return value conatining the parameter info</param>
        /// <returns>true if found</returns>
        public bool GetParameterInfo(ulong PIDTag, out IParameterInfoV1 ParamInfo)
        {
            return m_Database.GetParameterInfo(PIDTag, out ParamInfo);
        }

        /// <summary>
        /// This function gets all parameter infos for a given PGN tag
        /// </summary>
        /// <param name="PGNTag">bit wise OR'd group of pgntags</param>
        /// <returns>list of IParameterinfoInterfaceV1</returns>
        public List<IParameterInfoV1> GetParametersFromPGN(uint PGNTag)
        {
            return m_Database.GetParametersFromPGN(PGNTag);
        }

        /// <summary>
        /// This function gets the information about the paramater group number.
        /// </summary>
        /// <param name="PGNTag">Single or bitwise OR'd </param>
        /// <param name="PGNInfo">Return value the PGN information</param>
        /// <returns>True if infromation was returned</returns>
        public bool GetPGNInfo(uint PGNTag, out IPGNInfoV1 PGNInfo)
        {
            return m_Database.GetPGNInfo(PGNTag, out PGNInfo);
        }

        /// <summary>
        /// This function will get the item attributes from a PIDTag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="PIDTag">PID tag</param>
        /// <param name="Item">The return value for the item attribute</param>
        /// <returns>True if an Item was returned</returns>
        public bool GetItemAttributeFromPID(DATALINK Datalink, ulong PIDTag, out IItemAttributeV1 Item)
        {
            return m_Database.GetItemAttributeFromPID(Datalink, m_DeviceID, PIDTag, out Item);
        }

        /// <summary>
        /// This function will get the item attributes from an item tag and item ID
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="ItemTag">Item tag</param>
        /// <param name="ItemID">Item ID</param>
        /// <param name="Item">The return value for the item attribute</param>
        /// <returns>True if an Item was returned</returns>
        public bool GetItemAttributesFromItemAndID(DATALINK Datalink, uint ItemTag, ushort ItemID, out IItemAttributeV1 Item)
        {
            return m_Database.GetItemAttributesFromItemAndID(Datalink, ItemTag, ItemID, out Item);
        }

        /// <summary>
        /// This function will get the item attributes from an item tag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="ItemTag">Item tag</param>
        /// <param name="Item">The return value for the item attribute</param>
        /// <returns>True if an Item was returned</returns>
        public bool GetItemAttributesFromItemTag(DATALINK Datalink, uint ItemTag, out IItemAttributeV1 Item)
        {
            return m_Database.GetItemAttributesFromItemTag(Datalink, m_DeviceID, ItemTag, out Item);
        }

        /// <summary>
        /// This function will return the PID description for a given Datalink and PID tag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="PIDTag">Parameter ID Tag</param>
        /// <param name="PIDDescription">Return value a IPIDDescriptionV1</param>
        /// <returns>true if found</returns>
        public bool GetPIDDescription(DATALINK Datalink, ulong PIDTag, out IPIDDescriptionV1 PIDDescription)
        {
            return m_Database.GetPIDDescription(Datalink, PIDTag, out PIDDescription);
        }

        /// <summary>
        /// Gets whether or not a PID is set to have no item attribute associated with it - engine readings for instance.
        /// </summary>
        /// <param name="PIDTag">PID tag to search the NOITEMATTRS table for</param>
        /// <returns>true if PID has no item attributes</returns>
        public bool IsPIDWithNoItem(ulong PIDTag)
        {
            return m_Database.IsPIDWithNoItem(PIDTag);
        }

        /// <summary>
        /// This function will return the tag attributes from the given datalink with a given ECM Tag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="ECMTag">ECM tag to get the attributes for</param>
        /// <param name="ECMAttribute">Return value for the ECM tag attribute</param>
        /// <returns>true if found</returns>
        public bool GetECMTagAttributes(DATALINK Datalink, uint ECMTag, out IECMTagAttributeV1 ECMAttribute)
        {
            return m_Database.GetECMTagAttributes(Datalink, ECMTag, out ECMAttribute);
        }

        /// <summary>
        /// This function will return the Parameter Interface for a given PID Tag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="PIDTag">PID tag to search</param>
        /// <param name="PIDAttribute">Return value of the method - the info on the given tag</param>
        /// <returns>true if found</returns>
        public bool GetPIDAttributes(DATALINK Datalink, ulong PIDTag, out IPIDAttributeV1 PIDAttribute)
        {
            return m_Database.GetPIDAttributes(Datalink, PIDTag, out PIDAttribute);
        }

        /// <summary>
        /// This function will return the Feature Attribute with a given Tag
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="FeatureTag">Tag to get the attribute informaiton from</param>
        /// <param name="FeatureAttr">Return value for the attribute</param>
        /// <returns>True if found</returns>
        public bool GetFeatureAttr(DATALINK Datalink, string FeatureTag, out IFeatureAttrsV1 FeatureAttr)
        {
            return m_Database.GetFeatureAttr(Datalink, m_DeviceID, FeatureTag, out FeatureAttr);
        }

        /// <summary>
        /// This function will return the Feature Group Items for a given feature attribute
        /// </summary>
        /// <param name="Datalink">Datalink to get information from</param>
        /// <param name="FeatureTag">Tag to get the attribute informaiton from</param>
        /// <param name="FeatureGroupItems">Return value for the feature group items</param>
        /// <returns>True if found</returns>
        public bool GetFeatureGroupItems(DATALINK Datalink, string FeatureTag, out List<IFeatureGroupItemsV1> FeatureGroupItems)
        {
            return m_Database.GetFeatureGroupItems(Datalink, m_DeviceID, FeatureTag, out FeatureGroupItems);
        }

        /// <summary>
        /// This function will return the list of feature attributes
        /// </summary>
        /// <param name="Datalink">Datalink to get the feature attributes from</param>
        /// <returns>The Feature Attributes</returns>
        public List<IFeatureAttrsV1> GetFeatureAttrs(DATALINK Datalink)
        {
            return m_Database.GetFeatureAttrs(Datalink, m_DeviceID);
        }

        /// <summary>
        /// This function will return the list of BDT definitions
        /// </summary>
        /// <returns>The BDT Definitions</returns>
        public List<IBDTDefinitionV1> GetBDTDefinitions()
        {
            return m_Database.GetBDTDefinitions();
        }

        /// <summary>
        /// This function will return the byte information from a PID
        /// </summary>
        /// <param name="Datalink">The datalink to use when reading</param>
        /// <param name="PIDTag">The PID tag we are looking for</param>
        /// <param name="Data">Return value for the byte information</param>
        /// <returns>true if found</returns>
        public bool GetPIDValue(DATALINK Datalink, ulong PIDTag, out IByteDataV1 Data)
        {
            // Depends on the other overload always setting a PID object, which it does because it
            // creates one whenever the tag is not cached. Its result is always true.
            IPIDBaseV1 TempPID;

            // Get the PID
            bool Ret = GetPIDValue(Datalink, PIDTag, out TempPID);

            // Return the byte information
            Data = TempPID.PIDData;

            return Ret;
        }

        /// <summary>
        /// This function will return the PID object with all it's information
        /// </summary>
        /// <param name="Datalink">The datalink to use when reading</param>
        /// <param name="PIDTag">The PID tag we are looking for</param>
        /// <param name="PID">Return value for the PID object</param>
        /// <returns>true if found</returns>
        public bool GetPIDValue(DATALINK Datalink, ulong PIDTag, out IPIDBaseV1 PID)
        {
            // The return value is always true. A tag missing from the cache is created on the spot
            // rather than reported as not found.
            bool Ret = false;
            PID = null;

            // Lock the PID value list until we are done getting the information
            lock (this.PIDLocker)
            {
                // Get the list for the given datalink
                Dictionary<ulong, IPIDBaseV1> PIDList;
                // The first read for a datalink loads its PID and qualified values from the
                // database. Initialize drops these caches so the next read reloads them with the
                // current m_DeviceID.
                if (!m_PIDValues.TryGetValue(Datalink, out PIDList))
                {
                    // Not found, check the database for the info
                    InitializePIDValues(Datalink);

                    // Make sure the value was initialized.
                    PIDList = m_PIDValues[Datalink];
                }

                // A tag with no saved value gets a new PID object from CPIDBaseV1.GetPID. That
                // object is cached, so later reads return the same instance and any simulated
                // changes to it carry over.
                if (!PIDList.TryGetValue(PIDTag, out PID))
                {
                    // Create the PID
                    PID = CPIDBaseV1.GetPID(PIDTag);

                    // Check to see if there is qualified data for this PID
                    List<IQualifiedDataV1> QualifiedData;
                    // Qualified data is attached only when the database held some for this tag.
                    // Otherwise QualifiedData on the new PID is left as GetPID created it.
                    if (TryGetQualifiedData(Datalink, PIDTag, out QualifiedData))
                    {
                        // Uses the fresh list built by TryGetQualifiedData, not the cached
                        // dictionary's value collection.
                        PID.QualifiedData = QualifiedData;
                    }

                    // Add the PID to the list
                    PIDList.Add(PIDTag, PID);
                }


                // Even if the PID is already contained in the database we still may need to simulated values for it
                m_DataSimulations.PIDRead(PIDTag);
            }

            // Always return true
            Ret = true;

            return Ret;
        }

        /// <summary>
        /// USED FOR PLUGIN CREATOR ONLY - This function is used to set a PID value.
        /// </summary>
        /// <param name="Datalink">The driver</param>
        /// <param name="PIDTag">a single PID tag, bitwise OR'd PID tags not allowed</param>
        /// <param name="Data">The value to save in the database for the PID</param>
        /// <param name="SaveToDatabase">bool flag to write the value in the database, used for debug only on tests files</param>
        /// <remarks>
        /// USED FOR PLUGIN CREATOR ONLY
        /// 
        /// This function will set the value in the database.  This is used to set the file information in the database
        /// when creating a connection file.
        /// </remarks>
        public void SetPIDValue(DATALINK Datalink, ulong PIDTag, IByteDataV1 Data, bool SaveToDatabase)
        {
            // Variable used to get the PID information
            IPIDBaseV1 CurrentValue;

            if (Data == null)
            {
                throw new ArgumentNullException("IByteDataV1 Data");
            }

            // Lock the PID value list until we are done getting the information
            lock (this.PIDLocker)
            {
                // Get the current value of the PID.
                GetPIDValue(Datalink, PIDTag, out CurrentValue);

                // Check to see if the data is null, if so we need to add a NULL value so it can be
                // set in the database. 
                if (Data.Count == 0)
                {
                    // This adds a byte to the caller's own Data object. An empty value becomes a
                    // single zero byte so that a row can still be written to the value table.
                    Data.Add(0);
                }

                // Use the update function. The update function 
                // will correctly set the bit length and data length, setting the data alone left it out of sync
                CurrentValue.UpdateData(Data.GetAllData(), false);

                // If you save the data value its not default data anymore
                // Need to set the default data to false to write out to the database
                CurrentValue.DefaultData = false;

                // Notify PIDChange
                PIDChanged(PIDTag, CurrentValue);
            }

            // Only save the database if we are finished with the test step
            // this flag was setup so that we could have saved values for debuging purposes only
            if (SaveToDatabase)
            {
                // Save the new data to the database
                m_Database.SavePIDValue(Datalink, m_Instance, PIDTag, m_DeviceID, CurrentValue);
            }
        }

        /// <summary>
        /// USED FOR PLUGIN CREATOR ONLY - This function is used to set a PID value.
        /// </summary>
        /// <param name="Datalink">The driver</param>
        /// <param name="PIDTag">a single PID tag, bitwise OR'd PID tags not allowed</param>
        /// <param name="PID">The value to save in the database for the PID</param>
        /// <param name="SaveToDatabase">bool flag to write the value in the database</param>
        /// <remarks>
        /// USED FOR PLUGIN CREATOR ONLY
        /// 
        /// This function will set the value in the database.  This is used to set the file information in the database
        /// when creating a connection file.
        /// </remarks>
        public void SetPIDValue(DATALINK Datalink, ulong PIDTag, IPIDBaseV1 PID, bool SaveToDatabase)
        {
            Dictionary<ulong, IPIDBaseV1> PIDList;
            if (PID == null)
            {
                throw new ArgumentNullException("IPIDBaseV1 PID");
            }

            // Check the PID Type
            IPIDBaseV1 NewPID = PID;

            // Lock the PID value list until we are done getting the information
            lock (this.PIDLocker)
            {
                // Check to see if this is the write type
                if (PID.PID != PIDTag)
                {
                    // Create the new PID
                    NewPID = CPIDBaseV1.GetPID(PIDTag);
                    NewPID.CopyDataOnly(PID);
                }

                // Make sure that it contains at least once byte - NULL if it needs to, so it can write to the value table in the database
                if (NewPID.DataLength == 0)
                {
                    // Same rule as the byte-data overload: a PID with no data gets one zero byte
                    // before it is cached or saved.
                    NewPID.Add(0);
                }

                // If you save the data value its not default data anymore
                // Need to set the default data to false to write out to the database
                NewPID.DefaultData = false;

                // Check to see if the PID value already exists.
                if (!m_PIDValues.TryGetValue(Datalink, out PIDList))
                {
                    // Not found, check the database for the info
                    InitializePIDValues(Datalink);
                    PIDList = m_PIDValues[Datalink];
                }

                // Check to see if the PID is in the list
                if (!PIDList.ContainsKey(PIDTag))
                {
                    // Not found - just add the PID
                    PIDList.Add(PIDTag, NewPID);
                }
                else
                {
                    // Just set the value.
                    PIDList[PIDTag] = NewPID;
                }

                // Notify PIDChange
                PIDChanged(PIDTag, NewPID);
            }

            // Only save the database if we are finished with the test step
            // this flag was setup so that we could have saved values for debuging purposes only
            if (SaveToDatabase)
            {
                // Save the new data to the database
                m_Database.SavePIDValue(Datalink, m_Instance, PIDTag, m_DeviceID, NewPID);
            }

        }

        /// <summary>
        /// Function to get the diagnostic codes
        /// </summary>
        /// <param name="Datalink">Datalink of the plugin.</param>
        public List<IDiagnosticCodesV1> GetDiagnosticCodes(DATALINK Datalink)
        {
            List<IDiagnosticCodesV1> DTCs;

            // We are going to isolate the diagnostic codes so we dont accidentally get too many copies
            lock (this.DiagCodesLocker)
            {
                // Check to see if the DTCs are in our database
                if (!m_DiagnosticCodes.TryGetValue(Datalink, out DTCs))
                {
                    // Not there, read from the database
                    m_Database.FillDiagnosticCodesTable(Datalink, m_Instance, out DTCs);

                    // Put them in our local data member
                    m_DiagnosticCodes.Add(Datalink, DTCs);
                }
            }

            // We have the DTCs - return them
            return DTCs;
        }

        /// <summary>
        /// Sets the diagnostic code to the database.
        /// </summary>
        /// <param name="Datalink">Datalink associated with the DTC.</param>
        /// <param name="CID">Component or system ID of the DTC.</param>
        /// <param name="FMI">Failure mode identifier of the DTC.</param>
        /// <param name="DiagnosticCode">The information to save</param>
        /// <param name="DeleteRow">if true delete the row from the database</param>
        public void SetDiagnosticCodes(DATALINK Datalink, int CID, byte FMI, IDiagnosticCodesV1 DiagnosticCode, bool DeleteRow)
        {
            // First, get the list of diagnostic codes
            List<IDiagnosticCodesV1> DTCs;  // Reference to DTC's

            // The null checks run after the lock is taken, so an invalid argument throws only once
            // the lock has been acquired. The lock is still released when the exception leaves.
            lock (this.DiagCodesLocker)
            {
                // Variable for the diagnostic code
                IDiagnosticCodesV1 TempDiagnosticCode = null;

                // CID and FMI are dereferenced when updating an existing entry, so all three must
                // be non-null.
                if (DiagnosticCode == null || DiagnosticCode.CID == null || DiagnosticCode.FMI == null)
                {
                    throw new ArgumentNullException("IDiagnosticCodesInterfaceV1 DiagnosticCode");
                }

                // Get the DTCs
                DTCs = GetDiagnosticCodes(Datalink);

                // Fine the DTC we are looking for
                foreach (IDiagnosticCodesV1 DTC in DTCs)
                {
                    // Looik for a DTC match
                    if (DTC != null && DTC.CID != null && DTC.FMI != null && DTC.CID.CID == CID && DTC.FMI.FMI == FMI)
                    {
                        // Found it
                        TempDiagnosticCode = DTC;
                        break;
                    }
                }

                // See what we are doing, deleting or updatign an existing row, or creating a new row
                if (DeleteRow)
                {
                    // Only if we find the row
                    if (TempDiagnosticCode != null)
                    {
                        // Delete the row                
                        DTCs.Remove(TempDiagnosticCode);
                    }
                }
                else if (TempDiagnosticCode != null)
                {
                    // Update an existing
                    // Make copies
                    ICIDDescriptionsV1 TempCID;
                    // The stored entry is given the results of Copy instead of the caller's CID
                    // and FMI objects. The remaining fields are assigned directly, so
                    // HistogramData is the caller's reference.
                    DiagnosticCode.CID.Copy(out TempCID);

                    IFMIDescriptionsV1 TempFMI;
                    DiagnosticCode.FMI.Copy(out TempFMI);

                    TempDiagnosticCode.CID = TempCID;
                    TempDiagnosticCode.FMI = TempFMI;
                    TempDiagnosticCode.ActivationTime = DiagnosticCode.ActivationTime;
                    TempDiagnosticCode.Count = DiagnosticCode.Count;
                    TempDiagnosticCode.First = DiagnosticCode.First;
                    TempDiagnosticCode.Last = DiagnosticCode.Last;
                    TempDiagnosticCode.RTCFirst = DiagnosticCode.RTCFirst;
                    TempDiagnosticCode.RTCSecond = DiagnosticCode.RTCSecond;
                    TempDiagnosticCode.SecurityLevel = DiagnosticCode.SecurityLevel;
                    TempDiagnosticCode.Status = DiagnosticCode.Status;
                    TempDiagnosticCode.HistogramData = DiagnosticCode.HistogramData;
                }
                else
                {
                    // New DTC
                    DTCs.Add(DiagnosticCode);
                }

                // Save the information to the database.
                m_Database.SaveDiagnosticCode(m_Instance, Datalink, CID, FMI, DiagnosticCode, DeleteRow);
            }
        }

        /// <summary>
        /// This function is used to save a jff table to the database for the plugin
        /// </summary>
        /// <param name="BlockID">The block ID for a given jff blob</param>
        /// <param name="Index">The index from 0 - n for each row in the jff, used for ordering.</param>
        /// <param name="BDTFile">jff/bdt file to save</param>
        /// <param name="DeleteRow">if true delete the row form the database</param>
        public void SetBDTFile(int BlockID, int Index, IBDTFileV1 BDTFile, bool DeleteRow)
        {
            IBDTFileV1 TempBDTFile;

            lock (this.BDTFileLocker)
            {
                TempBDTFile = null;

                // Verify its not null
                if (BDTFile == null)
                {
                    throw new ArgumentNullException("IBDTFileV1 BDTFile");
                }

                // First get a list of all the BDT files
                GetBDTFiles();

                // Find the file 
                foreach (IBDTFileV1 File in m_BDTFiles)
                {
                    // Look for a file match
                    if (File.BlockID == BlockID && File.Index == Index)
                    {
                        // Found it
                        TempBDTFile = File;
                        break;
                    }
                }

                // See what we are doin odeleting or udating an existing row, or creating a new row
                if (DeleteRow)
                {
                    // Only if we find the row
                    if (TempBDTFile != null)
                    {
                        // Delete the row                
                        m_BDTFiles.Remove(TempBDTFile);
                    }
                }
                else if (TempBDTFile != null)
                {
                    // Update an existing
                    TempBDTFile.File = new List<byte>(BDTFile.File);
                }
                else
                {
                    // New file
                    m_BDTFiles.Add(BDTFile);
                }

                // Save the information to the database.
                m_Database.SaveBDTFile(m_Instance, BlockID, Index, BDTFile, DeleteRow);
            }
        }

        /// <summary>
        /// This function will return all the BDT files for the current connection.
        /// </summary>
        /// <returns>List of all the BDT files</returns>
        public List<IBDTFileV1> GetBDTFiles()
        {
            // Check to see if we have already filled the list of BDT files
            if (m_BDTFiles == null)
            {
                lock (this.BDTFileLocker)
                {
                    // Loads the per-instance table. After Initialize, the list already holds the
                    // application files, so this does not run.
                    m_BDTFiles = new List<IBDTFileV1>(m_Database.GetBDTFiles(m_Instance));
                }
            }

            // Return our member variable
            return m_BDTFiles;
        }

        /// <summary>
        /// Threadsafe function to register for a PID change event.
        /// </summary>
        /// <param name="PIDTag">PID tag that will generate the event when it changes.</param>
        /// <param name="NewEventHandler">NewEventHandler that will be registered.</param>
        public void RegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            lock (m_PIDChangeEvents)
            {
                // If this PID doesn't exist yet
                if (!this.m_PIDChangeEvents.ContainsKey(PIDTag))
                {
                    // Add it
                    this.m_PIDChangeEvents.Add(PIDTag, null);
                }

                // Remove and then add the new eventhandler
                this.m_PIDChangeEvents[PIDTag] =
                    (EventHandler<CPIDChangeEventArgsV1>)Delegate.Remove(this.m_PIDChangeEvents[PIDTag], NewEventHandler);

                // Add
                this.m_PIDChangeEvents[PIDTag] =
                    (EventHandler<CPIDChangeEventArgsV1>)Delegate.Combine(this.m_PIDChangeEvents[PIDTag], NewEventHandler);

            }
        }

        /// <summary>
        /// Threadsafe funciton to unregister for a PID change event.
        /// </summary>
        /// <param name="PIDTag">PID tag to unregister EventHandler for.</param>
        /// <param name="NewEventHandler">NewEventHandler to be unregistered.</param>
        public void UnRegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            lock (m_PIDChangeEvents)
            {
                // If the event handler exists, remove it
                if (m_PIDChangeEvents.ContainsKey(PIDTag))
                {
                    this.m_PIDChangeEvents[PIDTag] =
                        (EventHandler<CPIDChangeEventArgsV1>)Delegate.Remove(this.m_PIDChangeEvents[PIDTag], NewEventHandler);
                }
            }
        }

        /// <summary>
        /// Loops through every EventHandler and removes the NewEventHandler from it.
        /// </summary>
        /// <param name="NewEventHandler">EventHandler to remove</param>
        /// <remarks>
        /// Typically used in cleanup routines.
        /// </remarks>
        public void UnRegisterAllPIDChangeEvents(EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            List<ulong> TempList;

            // Gte our registered events.
            lock (m_PIDChangeEvents)
            {
                // The keys are copied first because assigning through the indexer while
                // enumerating Keys throws InvalidOperationException in .NET Framework.
                TempList = new List<ulong>(m_PIDChangeEvents.Keys);

                // Remove the event handler from all of our events
                for (int i = 0; i < TempList.Count; i++)
                {
                    // If the handler is not registered for a key, Delegate.Remove returns that
                    // key's delegate unchanged.
                    m_PIDChangeEvents[TempList[i]] = (EventHandler<CPIDChangeEventArgsV1>)Delegate.Remove(m_PIDChangeEvents[TempList[i]], NewEventHandler);
                }
            }
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Calls the events
        /// </summary>
        /// <param name="PID">PID that changed.</param>
        /// <param name="PIDValue">PIDValue to send to custom event handler.</param>
        private void PIDChanged(ulong PID, IPIDBaseV1 PIDValue)
        {
            // Handlers are invoked while this lock is held. A handler may register or unregister
            // on the same thread because the lock is reentrant, but other threads wait until all
            // handlers return.
            lock (m_PIDChangeEvents)
            {
                // Make sure the key is there and its not null
                if (m_PIDChangeEvents.ContainsKey(PID) && m_PIDChangeEvents[PID] != null)
                {
                    // Invoke the method
                    m_PIDChangeEvents[PID].Invoke(this, new CPIDChangeEventArgsV1(PIDValue));
                }
            }
        }

        /// <summary>
        /// This function will set the given value functions from an xml node
        /// </summary>
        /// <param name="Datalink">Datalink to use when setting the value functions</param>
        /// <param name="SimulationNode">The pipe node value, i.e. what XML node we are going to use to simulate data</param>
        public void SetApplicationECMDataSimulations(DATALINK Datalink, int SimulationNode)
        {
            // Replaces the simulation functions for this datalink only. Cached PID values are
            // kept, and the new functions apply from the next read onward.
            m_DataSimulations.SetFunctions(m_Database.GetApplicationECMDataSimulations(Datalink, SimulationNode), Datalink);
        }

        /// <summary>
        /// This function will retrieve all data from the PIDS table and load it into our databse
        /// </summary>
        /// <param name="Datalink">Datalink to load data from</param>
        protected void InitializePIDValues(DATALINK Datalink)
        {

            // REmove the old dictionary if it exists
            if (m_PIDValues.ContainsKey(Datalink))
            {
                m_PIDValues.Remove(Datalink);
            }

            // Remove the qualified data if it exists
            if (m_QualifiedValues.ContainsKey(Datalink))
            {
                m_QualifiedValues.Remove(Datalink);
            }

            // Fill the dictionary
            Dictionary<ulong, IPIDBaseV1> PIDValues;

            // Our PID values
            m_Database.FillPIDValues(m_Instance, Datalink, m_DeviceID, out PIDValues);

            Dictionary<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>> QualifiedData;
            // Both tables are read with the current m_DeviceID. If Initialize changes the device
            // ID later, these caches are dropped.
            m_Database.FillQualifiedData(m_Instance, Datalink, m_DeviceID, out QualifiedData);

            // Add to the database
            m_PIDValues.Add(Datalink, PIDValues);
            // Qualified data is kept per tag even when the tag has no saved PID value.
            // TryGetQualifiedData uses it when such a PID is created later on read.
            m_QualifiedValues.Add(Datalink, QualifiedData);

            // Needs to be linked together
            // Go through link them together
            IPIDBaseV1 PID;
            // Only tags present in both tables are linked here. For example, qualified data for a
            // tag with no saved value is not attached until that tag is first read.
            foreach (KeyValuePair<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>> KVP in QualifiedData)
            {
                if (PIDValues.TryGetValue(KVP.Key, out PID))
                {
                    // Each PID gets its own list built from the dictionary values. Adding to or
                    // removing from that list does not change the cached dictionary.
                    PID.QualifiedData = new List<IQualifiedDataV1>(KVP.Value.Values);
                }
            }
        }

        /// <summary>
        /// Thsi function is used to fill qualified data for a PID with no saved data.
        /// </summary>
        /// <param name="Datalink">Datalink to load data from</param>
        /// <param name="PIDTag">The tag of the PID to check</param>
        /// <param name="QualifiedData">Return value for the qualified data of the PID</param>
        protected bool TryGetQualifiedData(DATALINK Datalink, ulong PIDTag, out List<IQualifiedDataV1> QualifiedData)
        {
            bool Ret = false;
            QualifiedData = null;

            // Get the driver
            Dictionary<ulong, Dictionary<QualifiedDataType, IQualifiedDataV1>> TempTable;
            Dictionary<QualifiedDataType, IQualifiedDataV1> QualifiedDataDict;

            // Check to see if its in the list
            if (m_QualifiedValues.TryGetValue(Datalink, out TempTable) && TempTable.TryGetValue(PIDTag, out QualifiedDataDict))
            {
                Ret = true;
                // The list is a new copy of the values, and its order is the dictionary's
                // enumeration order rather than a sorted one.
                QualifiedData = new List<IQualifiedDataV1>(QualifiedDataDict.Values);
            }

            // Return if there was data
            return Ret;
        }

        #endregion
    }
}
