/*
 * Loads plugins into separate AppDomains, tracks them, and passes each incoming data-link message
 * through them in priority order. At construction it reads all available plugins from the database
 * and loads the enabled ones in one batch. Each loaded plugin is recorded in three maps that must
 * stay in step: by ID with its domain, by domain with its IDs, and by priority. Unloading disposes
 * the plugin, drops it from the maps and unloads its AppDomain once no plugin remains there.
 * Replies from plugins go to the outer message handler instead of back through the plugins.
 */
using System;
using System.Collections.Generic;
using Common.Messaging;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Adapters.Loader;
using ECMPlugin.Adapters;
using ECMPlugin.VersionedData;
using Common.Logging;


namespace MELVAVEL.Plugins
{
    /// <summary>
    /// Serves as the host view handed to each plugin through an adapter, and as a message handler
    /// that fans messages out to the loaded plugins.
    /// </summary>
    public class CPluginManager:CHostViewV1, IMessageHandler, IDisposable
    {
        /// <summary>
        /// Every plugin the database lists, keyed by plugin ID; it is filled once in the
        /// constructor and never shrinks, so only these IDs can be loaded.
        /// </summary>
        Dictionary<Guid, IPluginDataV1> m_AvailablePlugins;
        /// <summary>
        /// Loaded plugins with the AppDomain each lives in; a key here means the plugin is loaded
        /// and blocks a second load.
        /// </summary>
        private Dictionary<Guid, KeyValuePair<AppDomain, IPluginV1>> m_LoadedPlugins;
        /// <summary>
        /// Maps each AppDomain to the plugin IDs inside it, so an unload can tell when a domain has
        /// no plugins left.
        /// </summary>
        private Dictionary<AppDomain, List<Guid>> m_AppDomains;
        /// <summary>
        /// SortedDictionary enumerates keys in ascending order, so plugins with priority 1 see a
        /// message before plugins with priority 5.
        /// </summary>
        private SortedDictionary<int, List<IPluginV1>> m_SortedPlugins;

        private CPluginDatabaseV1 m_Database;
        private CSettingsV1 m_Settings;
        private IMessageHandler m_MessageHandler;

        private PluginFactory m_PluginFactory;
        private CObjectFactoryV1 m_ObjectFactory = new CObjectFactoryV1();
        /// <summary>
        /// The maps are created before SetAvailablePlugins runs, because that call loads the
        /// enabled plugins and fills them.
        /// </summary>
        public CPluginManager(CPluginDatabaseV1 Database, CSettingsV1 Settings, IMessageHandler MessageHandler, PluginFactory PFactory)
        {
            m_AvailablePlugins = new Dictionary<Guid, IPluginDataV1>();
            m_LoadedPlugins = new Dictionary<Guid, KeyValuePair<AppDomain, IPluginV1>>();
            m_AppDomains = new Dictionary<AppDomain, List<Guid>>();
            m_SortedPlugins = new SortedDictionary<int, List<IPluginV1>>();
            m_Database = Database;
            m_Settings = Settings;
            m_MessageHandler = MessageHandler;
            m_PluginFactory = PFactory;
            SetAvailablePlugins();
        }

        public void Dispose()
        {
            // Keys are copied first because UnloadPlugin removes entries from m_LoadedPlugins, and
            // changing a Dictionary while enumerating it throws. Unload failures are logged rather
            // than thrown, so every plugin is tried.
            List<System.Guid> PluginsGuids = new List<Guid>(m_LoadedPlugins.Keys);
            foreach (Guid PluginGuid in PluginsGuids)
            {
                UnloadPlugin(PluginGuid);
            }
        }

        #region Public
        /// <summary>
        /// Returns null when the plugin is not loaded, including when it is available but not yet
        /// loaded.
        /// </summary>
        public IPluginV1 this[Guid PluginID]
        {
            get
            {
                using (Logger log = new Logger("CPluginManager::Indexer"))
                {
                    IPluginV1 Plugin = null;
                    KeyValuePair<AppDomain, IPluginV1> FoundPlugin;
                    if (FindLoadedPlugin(PluginID, out FoundPlugin))
                    {
                        Plugin = FoundPlugin.Value;
                    }
                    return Plugin;
                }
            }
        }

        /// <summary>
        /// Returns false both when the plugin is already loaded and when its ID is not among the
        /// available plugins; it returns true only after the plugin is created, initialized and
        /// recorded.
        /// </summary>
        public bool LoadPlugin(Guid PluginID)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::LoadPlugin"))
            {
                bool Success = false;
                KeyValuePair<AppDomain, IPluginV1> LoadedPlugin;
                if (FindLoadedPlugin(PluginID, out LoadedPlugin))
                {
                    return Success;
                }

                AppDomain PluginHostDomain;
                IPluginDataV1 PluginToLoad;
                if ((PluginToLoad = FindAvailablePlugin(PluginID)) != null)
                {
                    IPluginV1 Plugin;
                    // The factory reports the AppDomain hosting the new plugin; that domain may
                    // already hold other plugins, hence the ContainsKey check below.
                    m_PluginFactory.InitializeRemotePlugin(PluginToLoad, out Plugin, out PluginHostDomain);

                    // Initialize runs before the plugin is recorded, so if it throws the plugin is
                    // absent from all three maps.
                    Plugin.Initialize(new CAdapterHostV1ViewToV1Interface(this), new CAdapterDatabaseV1InterfaceToV1Interface(m_Database), new CAdapterSettingsV1InterfaceToV1Interface(m_Settings));
                    m_LoadedPlugins.Add(
                        PluginID,
                        new KeyValuePair<AppDomain, IPluginV1>(PluginHostDomain, Plugin));

                    if(!m_AppDomains.ContainsKey(PluginHostDomain))
                    {
                        m_AppDomains.Add(PluginHostDomain, new List<Guid>());
                    }
                    m_AppDomains[PluginHostDomain].Add(PluginID);

                    if (!m_SortedPlugins.ContainsKey(PluginToLoad.Priority))
                    {
                        m_SortedPlugins.Add(PluginToLoad.Priority, new List<IPluginV1>());
                    }
                    m_SortedPlugins[PluginToLoad.Priority].Add(Plugin);
                    Success = true;
                }
                return Success;
            }
        }

        /// <summary>
        /// Reports no result: IDs that are already loaded or not available are skipped, and the
        /// rest are created in one factory call.
        /// </summary>
        public void LoadPlugins(List<Guid> PluginIDs)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::LoadPlugins"))
            {
                //so I don't have to create too many AppDomains, pull all plugins that need to be loaded into their folder and ask that they be loading into the
                //PluginHost together.
                AppDomain PluginHostDomain;
                List<IPluginDataV1> PluginsToLoad = new List<IPluginDataV1>();
                foreach (Guid PluginID in PluginIDs)
                {
                    KeyValuePair<AppDomain, IPluginV1> LoadedPlugin;
                    if (!FindLoadedPlugin(PluginID, out LoadedPlugin))
                    {
                        IPluginDataV1 PluginToLoad;
                        if ((PluginToLoad = FindAvailablePlugin(PluginID)) != null)
                        {
                            PluginsToLoad.Add(PluginToLoad);
                        }
                    }
                }
                // With nothing left to load the factory is not called, so no AppDomain is created.
                if (PluginsToLoad.Count > 0)
                {
                    Dictionary<Guid, IPluginV1> Plugins;
                    m_PluginFactory.InitializeRemotePlugins(PluginsToLoad, out Plugins, out PluginHostDomain);
                    foreach (IPluginDataV1 PluginToLoad in PluginsToLoad)
                    {
                        IPluginV1 Plugin;
                        // Plugins the factory did not return in the dictionary are skipped without
                        // error and stay unloaded.
                        if (Plugins.TryGetValue(PluginToLoad.PluginID, out Plugin))
                        {
                            Plugin.Initialize(new CAdapterHostV1ViewToV1Interface(this), new CAdapterDatabaseV1InterfaceToV1Interface(m_Database), new CAdapterSettingsV1InterfaceToV1Interface(m_Settings));
                            m_LoadedPlugins.Add(
                                PluginToLoad.PluginID,
                                new KeyValuePair<AppDomain, IPluginV1>(PluginHostDomain, Plugin));
                            // All plugins in the batch share PluginHostDomain, so only the first
                            // adds the domain entry and later ones append their IDs to it.
                            if (!m_AppDomains.ContainsKey(PluginHostDomain))
                            {
                                m_AppDomains.Add(PluginHostDomain, new List<Guid>());
                            }
                            m_AppDomains[PluginHostDomain].Add(PluginToLoad.PluginID);

                            if (!m_SortedPlugins.ContainsKey(PluginToLoad.Priority))
                            {
                                m_SortedPlugins.Add(PluginToLoad.Priority, new List<IPluginV1>());
                            }
                            m_SortedPlugins[PluginToLoad.Priority].Add(Plugin);
                            
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Does nothing for an ID that is not loaded. The plugin is disposed before its domain can
        /// be unloaded, because calls into an unloaded AppDomain fail.
        /// </summary>
        public void UnloadPlugin(Guid PluginID)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::UnloadPlugin"))
            {
                try
                {
                    KeyValuePair<AppDomain, IPluginV1> LoadedPlugin;
                    if (FindLoadedPlugin(PluginID, out LoadedPlugin))
                    {
                        AppDomain PluginHostDomain = LoadedPlugin.Key;
                        LoadedPlugin.Value.Dispose();

                        //remove plugin from board that is used to keep track of which appdomain a plugin has been loaded into
                        m_AppDomains[PluginHostDomain].Remove(PluginID);

                        //if this is the last plugin loaded into this appdomain, unload the appdomain, freeing any resources used
                        if (m_AppDomains[PluginHostDomain].Count == 0)
                        {
                            m_AppDomains.Remove(PluginHostDomain);
                            // Example: two plugins share a domain; unloading the first leaves one
                            // ID, so the domain stays, and unloading the second empties the list
                            // and unloads the domain.
                            AppDomain.Unload(PluginHostDomain);
                        }

                        m_LoadedPlugins.Remove(PluginID);

                        List<IPluginV1> PriorityQueue = null;
                        // The priority is not stored with the loaded plugin, so each priority list
                        // is searched for the instance; an emptied list is left in place.
                        foreach (List<IPluginV1> Value in m_SortedPlugins.Values)
                        {
                            if (Value.Contains(LoadedPlugin.Value))
                            {
                                PriorityQueue = Value;
                                break;
                            }
                        }
                        if (PriorityQueue != null)
                        { 
                            PriorityQueue.Remove(LoadedPlugin.Value);
                        }
                    }
                }
                catch (Exception ex)
                {
                    // Exceptions are logged and swallowed, and the steps after the failing one do
                    // not run.
                    log.LogException(ex, LogMessageType.UnhandledException);
                }
            }
        }
        #endregion
        #region Private
        /// <summary>
        /// Marks each plugin found in the enabled set as IsLoaded, then loads every plugin whose
        /// IsLoaded is true, including ones the database already flagged. Example: available A, B
        /// and C, with only B enabled and C already flagged, gives ToLoad = B, C.
        /// </summary>
        private void SetAvailablePlugins()
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::SetAvailablePlugins"))
            {
                List<IPluginDataV1> Plugins = m_Database.GetAllAvailablePlugins();
                Dictionary<Guid, bool> EnabledPlugins = m_Database.GetAllEnabledPlugins();
                List<Guid> ToLoad = new List<Guid>();

                for (int Index = 0; Index < Plugins.Count; ++Index)
                {
                    if (EnabledPlugins.ContainsKey(Plugins[Index].PluginID))
                        Plugins[Index].IsLoaded = true;

                    if(Plugins[Index].IsLoaded)
                        ToLoad.Add(Plugins[Index].PluginID);

                    m_AvailablePlugins.Add(Plugins[Index].PluginID, Plugins[Index]);
                }

                LoadPlugins(ToLoad);
            }

        }

        /// <summary>
        /// Returns null for an unknown ID, and callers treat null as not available.
        /// </summary>
        private IPluginDataV1 FindAvailablePlugin(Guid PluginID)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::FindAvailablePlugin"))
            {
                IPluginDataV1 FoundPlugin = null;
                if (m_AvailablePlugins.ContainsKey(PluginID))
                {
                    FoundPlugin = m_AvailablePlugins[PluginID];
                }
                return FoundPlugin;
            }
        }
       
        /// <summary>
        /// On a miss LoadedPlugin is the default pair, with a null domain and a null plugin, and
        /// false is returned.
        /// </summary>
        private bool FindLoadedPlugin(Guid PluginID, out KeyValuePair<AppDomain, IPluginV1> LoadedPlugin)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::FindLoadedPlugin"))
            {
                bool Success = false;
                LoadedPlugin = new KeyValuePair<AppDomain, IPluginV1>();
                if (m_LoadedPlugins.ContainsKey(PluginID))
                {
                    LoadedPlugin = m_LoadedPlugins[PluginID];
                    Success = true;
                }
                return Success;
            }
        }

        #endregion
        /// <summary>
        /// Called by plugins through the host adapter; the reply goes to the outer message handler,
        /// not back through the plugins. MessageToRespond must not be null, since its RawData is
        /// read for the logger name.
        /// </summary>
        public override void Response(IDataLinkMessageV1 MessageToRespond)
        {
            using (Logger log = new Logger("CPluginManager::Response: "+MessageToRespond.RawData.ToString()))
            {
                m_MessageHandler.ProcessMessage(MessageToRespond);
            }
        }


        /// <summary>
        /// Passes the message to plugins from the lowest priority key upward, in load order within
        /// a key. A plugin that throws is logged and treated as continuing, because
        /// MessageInstructions keeps its earlier value, which is always ContinueProcessingMessage
        /// at that point.
        /// </summary>
        public void ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            using (Common.Logging.Logger log = new Common.Logging.Logger("CPluginManager::ProcessMessage: "+ MessageToProcess.RawData.ToString()))
            {
                MessageProcessingInstructions MessageInstructions = MessageProcessingInstructions.ContinueProcessingMessage;
                foreach (List<IPluginV1> Level in m_SortedPlugins.Values)
                {
                    foreach (IPluginV1 Plugin in Level)
                    {
                        try
                        {
                            MessageInstructions = Plugin.ProcessMessage(MessageToProcess);
                        }
                        catch (Exception ex)
                        {
                            log.LogException(ex, LogMessageType.UnhandledException);
                        }
                        //if this plugin has set the instructions to stop processing the message, stop processing it here and continue the loop outside the foreach
                        if (MessageInstructions == MessageProcessingInstructions.StopProcessingThisMessage)
                            break;

                    }
                    //if this plugin has set the instructions to stop processing the message, stop processing it here and return.
                    if (MessageInstructions == MessageProcessingInstructions.StopProcessingThisMessage)
                        break;
                }
                
            }
        }

        /// <summary>
        /// Returns the same factory instance on every call, the one created with the manager.
        /// </summary>
        public override IObjectFactoryV1 GetObjectFactory()
        {
            return (IObjectFactoryV1)m_ObjectFactory;
        }
    }

}
