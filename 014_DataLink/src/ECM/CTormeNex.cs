/*
 * Runs one simulated device instance by building a plugin database, settings object, communication
 * adapter wrapper and plugin manager, and wiring the wrapper into the manager. StartApplication
 * creates and starts one instance for each application/ECM pair of an application. StartECM
 * records the device, link and port, can re-initialize the database, copies the device ID and link
 * into the settings, and then starts the wrapper. StopECM stops the wrapper, while Dispose
 * releases the plugin manager.
 */
using System;
using System.Collections.Generic;
using Common;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using Common.Enums;

namespace ECM
{
    public class CTormeNex : IDisposable
    {
        private MELVAVEL.Plugins.CPluginManager m_PluginManager;
        private DataLink.CCommAdapterWrapper m_Comm;
        private ECMPlugin.VersionedData.CPluginDatabaseV1 m_DataManager;
        private ECMPlugin.VersionedData.CSettingsV1 m_Settings;
        /// <summary>
        /// Cast to UInt32 and passed to the wrapper's Startup as this instance's number.
        /// </summary>
        private int m_Instance;
        private UInt64 m_ECM = 0;
        private ECMPlugin.Views.Enums.DATALINK m_DataLink = ECMPlugin.Views.Enums.DATALINK.ETHERNET;
        private Common.Enums.COMPORT m_ComPort = Common.Enums.COMPORT.COM1;

        public CTormeNex( ECMPlugin.VersionedData.CPluginDatabaseV1 DataManager, int Instance, ECMPlugin.VersionedData.CSettingsV1 Settings, ECMPlugin.Adapters.Loader.PluginFactory PFactory)
        {
            m_Instance = Instance;
            m_DataManager = DataManager;
            m_Settings = Settings;
            m_Comm = new DataLink.CCommAdapterWrapper();
            // The wrapper is created first because the plugin manager is given it, and StartECM
            // later starts this same wrapper with that manager.
            m_PluginManager = new MELVAVEL.Plugins.CPluginManager(m_DataManager, m_Settings, m_Comm , PFactory);
        }

        ~CTormeNex()
        {
            Dispose();
        }

        /// <summary>
        /// Only the plugin manager is released here; the finalizer calls this same method.
        /// </summary>
        public void Dispose()
        {
            if (m_PluginManager != null)
            {
                m_PluginManager.Dispose();
            }
        }

        /// <summary>
        /// Instance numbers are consecutive from StartingInstance: for example, 5 with three pairs
        /// gives instances 5, 6 and 7. If there are no pairs, the returned list is empty.
        /// </summary>
        public static List<CTormeNex> StartApplication(int ApplicationID, int StartingInstance, ECMPlugin.VersionedData.CEDbSimulatorDatabase ParentManager, ECMPlugin.VersionedData.CSettingsDataManagerV1 SettingsManager, ECMPlugin.Adapters.Loader.PluginFactory PFactory)
        {
            var temp = new List<CTormeNex>();
            CTormeNex ecm;
            ECMPlugin.VersionedData.CPluginDatabaseV1 dataManager;
            foreach (IApplicationECMV1 appECM in ParentManager.GetApplicationECMs(ApplicationID))
            {
                //Get an instance of the file manager for this applicationECM pair.
                dataManager = ParentManager.CreatePluginDatabase(StartingInstance, appECM.Datalink, appECM.ApplicationID, appECM.ECMTag,
                    appECM.SimulationNode);

                //Create the TormeNex
                ecm = new CTormeNex(dataManager, StartingInstance, new ECMPlugin.VersionedData.CSettingsV1(SettingsManager, StartingInstance), PFactory);

                //Start the TormeNex
                ecm.StartECM(appECM.ECMTag, appECM.Datalink, COMPORT.COM1, false);

                //add to temp list
                temp.Add(ecm);

                //Update the instance ID
                StartingInstance++;
            }

            return temp;
        }

        /// <summary>
        /// The baud rate is always 38400, whatever the link or port.
        /// </summary>
        public bool StartECM(UInt64 ECM, ECMPlugin.Views.Enums.DATALINK DataLink, Common.Enums.COMPORT ComPort, bool InitializeData)
        {
            m_ECM = ECM;
            m_DataLink = DataLink;
            m_ComPort = ComPort;

            //re-initialize the file manager if needed
            if (InitializeData)
            {
                m_DataManager.Initialize(DataLink, ECM);
            }

            //update the settings
            m_Settings.DeviceID = ECM;
            m_Settings.DataLink = DataLink;

            //Start the VSE
            m_Comm.Startup(m_PluginManager, DataLink, ComPort, BAUDRATE.BAUDRATE_38400, ECM, (UInt32)m_Instance);

            return true;
        }

        /// <summary>
        /// Works like the four-argument overload with InitializeData set to true, so the database
        /// is always re-initialized.
        /// </summary>
        public bool StartECM(UInt64 ECM, ECMPlugin.Views.Enums.DATALINK DataLink, Common.Enums.COMPORT ComPort)
        {
            m_ECM = ECM;
            m_DataLink = DataLink;
            m_ComPort = ComPort;            

            m_DataManager.Initialize(DataLink, ECM);

            //update the settings
            m_Settings.DeviceID = ECM;
            m_Settings.DataLink = DataLink;

            //Start the VSE
            m_Comm.Startup(m_PluginManager, DataLink, ComPort, BAUDRATE.BAUDRATE_38400, ECM, (UInt32)m_Instance);

            return true;
        }

        /// <summary>
        /// Uses COM1 as the port, and through the three-argument overload it also re-initializes
        /// the database.
        /// </summary>
        public bool StartECM(UInt64 ECM, ECMPlugin.Views.Enums.DATALINK DataLink)
        {
            return StartECM(ECM, DataLink, COMPORT.COM1);
        }


        /// <summary>
        /// Always returns true. The plugin manager stays alive until Dispose is called.
        /// </summary>
        public bool StopECM()
        {
            m_Comm.Stop();
            return true;
        }

        public bool LoadPlugin(Guid PluginID)
        {
            return m_PluginManager.LoadPlugin(PluginID);
        }

        public ECMPlugin.VersionedData.CPluginDatabaseV1 DataManager
        {
            get { return m_DataManager; }
        }
        
        public MELVAVEL.Plugins.CPluginManager PluginManager
        {
            get { return m_PluginManager; }
        }

        /// <summary>
        /// These values come from the latest StartECM call. Before any start they are 0, ETHERNET
        /// and COM1.
        /// </summary>
        public UInt64 ECM
        {
            get { return m_ECM; }
        }

        public ECMPlugin.Views.Enums.DATALINK DataLink
        {
            get { return m_DataLink; }
        }

        public Common.Enums.COMPORT ComPort
        {
            get { return m_ComPort; }
        }
    }
}
