/*
 * Hosts ECM applications behind a COM-visible trainer object. Initialize must run first. On first
 * use it creates the settings manager, the ECM list and the application map, opens the simulator
 * database and starts a plugin factory with the AppDomain it returns. It then refills the map with
 * the applications for the given program type. GetApplications copies that map into COM entries.
 * StartApplication replaces any running ECMs with the ones started for a single ID, and
 * StopCurrentApplication stops and disposes them. CloseTrainer tears down the ECMs, the plugin
 * AppDomain and the database.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using ECM;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.VersionedData;
using ECMPlugin.Views.Enums;
using ECMPlugin.Adapters.Loader;

namespace TrainerWrapper
{
    [Guid("D6F88E95-8A27-4ae6-B6DE-0542A0FC7039")]
    [ComVisible(true)]
    public interface ITrainer
    {
        [DispId(1)]
        void Initialize(Int32 ProgramType, Int32 CurrentLanguage, String ProgramDirectory, String UserDatabaseDirectory);

        [DispId(2)]
        ICollTrainerApplications GetApplications();

        [DispId(3)]
        void StartApplication(Int32 ApplicationID);

        [DispId(4)]
        void StopCurrentApplication();

        [DispId(5)]
        void CloseTrainer();
    }

    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("TrainerWrapper.CComTrainer")]
    [Guid("13FE32AD-4BF8-495f-AB4D-6C61BD463EA4")]
    public class CComTrainer : ITrainer
    {
        private CSettingsDataManagerV1 m_SettingsManager;
        private List<CTormeNex> m_ECMs;
        /// <summary>
        /// Keyed by ApplicationID, so a repeated ID from the database makes Add throw; Initialize's
        /// catch swallows this and the map stays partly filled.
        /// </summary>
        private Dictionary<Int32, IApplicationV1> m_Applications;
        private CEDbSimulatorDatabase m_ParentManager;
        private PluginFactory m_PluginFactory;
        /// <summary>
        /// Produced by StartPluginFactory together with the factory, and unloaded in CloseTrainer.
        /// </summary>
        private AppDomain m_FactoryAppDomain;

        private LANGUAGE m_Language;
        private Int32 m_ProgramType;
        private String m_ProgramDirectory;
        private String m_UserDatabaseDirectory;

        public void CloseTrainer()
        {
            // m_ECMs stays null until Initialize has run, and StopCurrentApplication would throw
            // on a null list, so a close without a prior Initialize skips it.
            if (m_ECMs != null)
            {
                StopCurrentApplication();
            }

            if (m_FactoryAppDomain != null)
            {
                AppDomain.Unload(m_FactoryAppDomain);
            }

            if (m_ParentManager != null)
            {
                m_ParentManager.Dispose();
                m_ParentManager = null;
            }
            m_PluginFactory = null;
        }

        public void Initialize(Int32 ProgramType, Int32 Language, String ProgramDirectory, String UserDatabaseDirectory)
        {
            // Every exception is swallowed, so a COM caller sees no error, and the object keeps
            // whatever state was reached before the failure.
            try
            {
                m_ProgramType = ProgramType;
                // The cast does no range check, so any integer becomes a LANGUAGE value.
                m_Language = (LANGUAGE)Language;
                m_ProgramDirectory = ProgramDirectory;
                m_UserDatabaseDirectory = UserDatabaseDirectory;

                if (m_SettingsManager == null)
                {
                    //get the settings manager so that it remembers things
                    m_SettingsManager = new CSettingsDataManagerV1();
                }
                if (m_ECMs == null)
                {
                    m_ECMs = new List<CTormeNex>();
                }

                if (m_Applications == null)
                {
                    m_Applications = new Dictionary<Int32, IApplicationV1>();
                }

                // Stops the ECMs of an earlier run before the map is rebuilt, so none outlive the
                // application list they were started from.
                StopCurrentApplication();
                m_Applications.Clear();

                //open the database
                if (m_ParentManager == null)
                {
                    // The database is opened only on the first call; later calls with other
                    // directories or another language keep the already open database.
                    m_ParentManager = new CEDbSimulatorDatabase(m_Language, false);
                    m_ParentManager.Open(ProgramDirectory, UserDatabaseDirectory);
                }

                if (m_PluginFactory == null)
                {
                    if (false == PluginFactory.StartPluginFactory(ProgramDirectory, UserDatabaseDirectory, out m_PluginFactory, out m_FactoryAppDomain))
                    {
                        // On failure the map stays empty, and because m_PluginFactory is still
                        // null the next Initialize tries to start the factory again.
                        return;
                    }
                    m_PluginFactory.LoadAllPlugins(m_ParentManager.GetAllAvailablePlugins());
                }


                List<IApplicationV1> Apps = m_ParentManager.GetApplications(m_ProgramType);
                if (Apps != null)
                {
                    for (Int32 i = 0; i < Apps.Count; ++i)
                    {
                        m_Applications.Add(Apps[i].ApplicationID, Apps[i]);
                    }
                }
            }
            catch
            {
            }
        }

        public ICollTrainerApplications GetApplications()
        {
            CComCollTrainerApplications Apps = new CComCollTrainerApplications();
            // Entries follow the dictionary's enumeration order, which need not match the order
            // the database returned.
            foreach (IApplicationV1 App in m_Applications.Values)
            {
                Apps.Add(new CComTrainerApplication(App.ApplicationID, App.Name, App.Description));
            }
            return Apps;
        }

        public void StartApplication(Int32 ApplicationID)
        {
            try
            {
                // An unknown ID does nothing. Before Initialize the map is null, and the resulting
                // exception is caught here.
                if (m_Applications.ContainsKey(ApplicationID))
                {
                    if (m_ECMs.Count > 0)
                    {
                        //it appears that one is still loaded
                        StopCurrentApplication();
                    }

                    // The returned list replaces the field, so these are the ECMs that a later
                    // StopCurrentApplication or CloseTrainer will stop and dispose.
                    m_ECMs = CTormeNex.StartApplication(ApplicationID, 0, m_ParentManager, m_SettingsManager, m_PluginFactory);
                }
            }
            catch (Exception)
            {
            }
        }

        public void StopCurrentApplication()
        {
            // Each ECM is stopped before it is disposed. The list is then emptied, so a second
            // call finds nothing to stop. Before Initialize the list is null and this loop throws.
            for (int x = 0; x < m_ECMs.Count; ++x)
            {
                m_ECMs[x].StopECM();
                m_ECMs[x].Dispose();
            }
            m_ECMs.Clear();
        }
    }
}
