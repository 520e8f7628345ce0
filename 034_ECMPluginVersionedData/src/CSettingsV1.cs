using System;
using System.Linq;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Every property reads or writes through the shared data manager under this instance's ID, so
    /// two objects with the same instance see the same values.
    /// </summary>
    public class CSettingsV1 : ISettingsV1
    {
        #region -- Declarations --

        /// <summary>
        /// GlobalSetting maps to CSettingsDataManagerV1.GlobalInstanceID; LocalSetting uses this
        /// object's instance.
        /// </summary>
        public enum SettingsInstance { GlobalSetting, LocalSetting };

        #endregion

        #region -- Construction --
        
        /// <summary>
        /// Instance is the key for every local setting and event registration made through this
        /// object.
        /// </summary>
        public CSettingsV1(CSettingsDataManagerV1 DataManager, int Instance)
        {
            m_DataManager = DataManager;
            m_Instance = Instance;
        }

        #endregion

        #region -- Private Members --

        CSettingsDataManagerV1 m_DataManager;
        int m_Instance;

        #endregion

        #region -- Public Interface --
        
        public int Instance
        {
            get { return m_Instance; }
        }

        #region -- Required Properties and Events --

        /// <summary>
        /// Use this property to set/retrieve the current DATALINK - which should only be set when connected.
        /// </summary>
        public DATALINK DataLink
        {
            // No default is given, so an unstored value returns default(DATALINK).
            get { return GetSetting<DATALINK>(SettingsInstance.LocalSetting, "CurrentSettings", "DataLink"); }
            set { SaveSetting<DATALINK>(SettingsInstance.LocalSetting, "CurrentSettings", "DataLink", true, value); }
        }

        /// <summary>
        /// Use this property to set/retrieve the current DeviceID - which should only be set when connected.
        /// </summary>
        public UInt64 DeviceID
        {
            // No default is given, so an unstored DeviceID returns 0. Saves pass false, so the
            // value is not written to the database at this time.
            get { return GetSetting<UInt64>(SettingsInstance.LocalSetting, "CurrentSettings", "DeviceID"); }
            set { SaveSetting<UInt64>(SettingsInstance.LocalSetting, "CurrentSettings", "DeviceID", false, value); }
        }

        /// <summary>
        /// Use this property to set/retrieve the current SecurityLevel - which should only be set when connected.
        /// </summary>
        public SECURITYLEVEL SecurityLevel
        {
            // Defaults to UNPRIVILAGED when unstored. Like DeviceID, saves are not written to the
            // database at this time.
            get { return GetSetting<SECURITYLEVEL>(SettingsInstance.LocalSetting, "CurrentSettings", "SecurityLevel", SECURITYLEVEL.UNPRIVILAGED); }
            set { SaveSetting<SECURITYLEVEL>(SettingsInstance.LocalSetting, "CurrentSettings", "SecurityLevel", false, value); }
        }

        /// <summary>
        /// Use this property to set/retrieve the current SecurityMode - which should only be set when connected.
        /// </summary>
        public SECURITYMODE SecurityMode
        {
            // Defaults to LOCAL when unstored, and saves are written to the database.
            get { return GetSetting<SECURITYMODE>(SettingsInstance.LocalSetting, "CurrentSettings", "SecurityMode", SECURITYMODE.LOCAL); }
            set { SaveSetting<SECURITYMODE>(SettingsInstance.LocalSetting, "CurrentSettings", "SecurityMode", true, value); }
        }

        /// <summary>
        /// Indicated if the CDL Event Diag Protocol is supported
        /// </summary>
        public Boolean SupportCDLEventDiagProtocol
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "SupportCDLEventDiagProtocol", true); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "SupportCDLEventDiagProtocol", true, value); }
        }

        /// <summary>
        /// The EventSystemVersionLevel to use
        /// </summary>
        public int EventSystemVersionLevel
        {
            // Defaults to 2 when no value is stored.
            get { return GetSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventSystemVersionLevel", 2); }
            set { SaveSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventSystemVersionLevel", true, value); }
        }
        
        #endregion
       
        #region -- Optional Properties and Events --
        
        public Boolean DiagnosticCodesSupported
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DiagnosticCodesSupported", true); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DiagnosticCodesSupported", true, value); }
        }

        public Boolean EventCodesSupported
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventCodesSupported", true); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventCodesSupported", true, value); }
        }

        public Boolean J1939SPNCodesSupported
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "J1939SPNCodesSupported", false); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "J1939SPNCodesSupported", true, value); }
        }

        public Int32 UpdateRate
        {
            // Defaults to 5000 when no value is stored.
            get { return GetSetting<Int32>(SettingsInstance.LocalSetting, "DiagnosticSettings", "UpdateRate", 5000); }
            set { SaveSetting<Int32>(SettingsInstance.LocalSetting, "DiagnosticSettings", "UpdateRate", true, value); }
        }

        public Boolean HeartbeatMessagesEnabled
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "HeartbeatMessagesEnabled", true); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "DiagnosticSettings", "HeartbeatMessagesEnabled", true, value); }
        }

        /// <summary>
        /// The sequence numbers default to 0 and every set is saved to the database.
        /// </summary>
        public int DiagnosticSequenceNumber
        {
            get { return GetSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DiagnosticSequenceNumber", 0); }
            set { SaveSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DiagnosticSequenceNumber", true, value); }
        }

        public int EventSequenceNumber
        {
            get { return GetSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventSequenceNumber", 0); }
            set { SaveSetting<int>(SettingsInstance.LocalSetting, "DiagnosticSettings", "EventSequenceNumber", true, value); }
        }

        public bool DropTableMessages
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DropTableMessages", false); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DropTableMessages", true, value); }
        }

        public bool DescriptionsSupported
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DescriptionsSupported", true); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DescriptionsSupported", true, value); }
        }

        public bool DataGroupsSupported
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DataGroupsSupported", true); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DataGroupsSupported", true, value); }
        }

        public bool OptionalDataGroupsSupported
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "OptionalDataGroupsSupported", false); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "OptionalDataGroupsSupported", true, value); }
        }

        public bool DataEventGroup1Supported
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DataEventGroup1Supported", false); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "DataEventGroup1Supported", true, value); }
        }

        public bool ActiveDataGroupSupported
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "ActiveDataGroupSupported", true); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "ActiveDataGroupSupported", true, value); }
        }

        public bool RespondInMultipleMessages
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "RespondInMultipleMessages", false); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "DiagnosticSettings", "RespondInMultipleMessages", true, value); }
        }

        #endregion
                
        #region -- Additional Properties and Events --
        
        public Boolean SavePIDWritesInDatabase
        {
            get { return GetSetting<Boolean>(SettingsInstance.LocalSetting, "PIDReadWriteSettings", "SavePIDWritesInDatabase", false); }
            set { SaveSetting<Boolean>(SettingsInstance.LocalSetting, "PIDReadWriteSettings", "SavePIDWritesInDatabase", true, value); }
        }

        //Calibrations
        public bool AutoIncrementStepAfterStartCommand
        {
            get { return GetSetting<bool>(SettingsInstance.LocalSetting, "Calibrations", "AutoIncrementStepAfterStartCommand", true); }
            set { SaveSetting<bool>(SettingsInstance.LocalSetting, "Calibrations", "AutoIncrementStepAfterStartCommand", true, value); }
        }

        #endregion
    
        #region -- Required Events --
        /// <summary>
        /// Event to signal that the DataLink has changed.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<DATALINK>> DataLinkChanged
        {
            // Handlers are registered under this object's instance, so they hear only local
            // changes of this key, never global ones.
            add { m_DataManager.RegisterForEvent<DATALINK>(m_Instance, "CurrentSettings", "DataLink", value); }
            remove { m_DataManager.DeRegisterForEvent<DATALINK>(m_Instance, "CurrentSettings", "DataLink", value); }
        }
        
        /// <summary>
        /// Event to signal that the DeviceID has changed.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<UInt64>> DeviceIDChanged
        {
            add { m_DataManager.RegisterForEvent<UInt64>(m_Instance, "CurrentSettings", "DeviceID", value); }
            remove { m_DataManager.DeRegisterForEvent<UInt64>(m_Instance, "CurrentSettings", "DeviceID", value); }
        }

        /// <summary>
        /// Event to signal that the SecurityLevel has changed.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<SECURITYLEVEL>> SecurityLevelChanged
        {
            add { m_DataManager.RegisterForEvent<SECURITYLEVEL>(m_Instance, "CurrentSettings", "SecurityLevel", value); }
            remove { m_DataManager.DeRegisterForEvent<SECURITYLEVEL>(m_Instance, "CurrentSettings", "SecurityLevel", value); }
        }

        #endregion
               
        #endregion

        #region -- Private Methods --

        /// <summary>
        /// Get a setting.
        /// </summary>
        /// <typeparam name="T">Type of data to return as.</typeparam>
        /// <param name="Instance">Instance from which to retrieve setting.</param>
        /// <param name="NameSpace">NameSpace under which to find setting.</param>
        /// <param name="Name">Name of the setting to retrieve.</param>
        /// <returns>The value of the setting. Will return the 'default' value if the setting was not found.</returns>
        public T GetSetting<T>(SettingsInstance Instance, string NameSpace, string Name)
        {
            // Returns default(T) when the data manager has no entry, for example 0 for an int and
            // false for a bool.
            int NewInstance = m_Instance;
            T val = default(T);

            if (Instance == SettingsInstance.GlobalSetting)
            {
                NewInstance = CSettingsDataManagerV1.GlobalInstanceID;
            }

            ISettingsObject<T> o = m_DataManager.GetSetting<T>(NewInstance, NameSpace, Name);

            if (o != null)
            {
                val = o.GetInternalObject();
            }

            return val;

        }

        /// <summary>
        /// Get a setting with a desired default value.
        /// </summary>
        /// <typeparam name="T">Type of data to return.</typeparam>
        /// <param name="Instance">Instance from which to retrieve setting.</param>
        /// <param name="NameSpace">NameSpace under which to find setting.</param>
        /// <param name="Name">Name of the setting to retrieve.</param>
        /// <param name="defaultValue">Default value to return if setting is not found.</param>
        /// <returns>The value of the setting. Will return the specified 'Default' value if the setting was not found.</returns>
        public T GetSetting<T>(SettingsInstance Instance, string NameSpace, string Name, T defaultValue)
        {
            // The given default is returned only when the data manager has no entry; a stored
            // value always wins.
            int NewInstance = m_Instance;
            T val = defaultValue;

            if (Instance == SettingsInstance.GlobalSetting)
            {
                NewInstance = CSettingsDataManagerV1.GlobalInstanceID;
            }

            ISettingsObject<T> o = m_DataManager.GetSetting<T>(NewInstance, NameSpace, Name);

            if (o != null)
            {
                val = o.GetInternalObject();
            }

            return val;

        }

        /// <summary>
        /// Save a setting.
        /// </summary>
        /// <typeparam name="T">Type of data.</typeparam>
        /// <param name="Instance">Instance under which to save.</param>
        /// <param name="NameSpace">NameSpace under which to save setting.</param>
        /// <param name="Name">Name of setting to save.</param>
        /// <param name="SaveToDataBase">True if setting should be saved to database, false if setting should not be saved to database at this time.</param>
        /// <param name="SettingToSave">Setting to save.</param>
        public void SaveSetting<T>(SettingsInstance Instance, string NameSpace, string Name, Boolean SaveToDataBase, T SettingToSave)
        {
            int NewInstance = m_Instance;

            if (Instance == SettingsInstance.GlobalSetting)
            {
                NewInstance = CSettingsDataManagerV1.GlobalInstanceID;
            }

            // The value is wrapped in a new CSettingsObject each time. SaveToDataBase false keeps
            // the change out of the database for now.
            m_DataManager.SaveSetting<T>(NewInstance, NameSpace, Name, SaveToDataBase, new CSettingsObject<T>(SettingToSave));
        }

        #endregion
    }
}
