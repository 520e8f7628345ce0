using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters.Loader
{
    /// <summary>
    /// CUnLoadedPlugin has two static methods that allow loading plugin libraries.
    /// </summary>
    public static class CUnLoadedPlugin
    {
        /// <summary>
        /// This constructor initializes the static field m_ExecutionPath.
        /// </summary>
        static CUnLoadedPlugin()
        {
            // The static constructor runs once, before first use. Plugin paths and the domain
            // ApplicationBase are resolved against this directory.
            m_ExecutionPath = System.AppDomain.CurrentDomain.BaseDirectory;
        }

        /// <summary>
        /// This method loads plugin libraries into one new AppDomain, returning the plugin objects to the caller.
        /// </summary>
        /// <param name="Plugins">This parameter will contain the plugin data objects of the plugins to be loaded.</param>
        /// <param name="Host">This parameter will contain an implementation of the IPluginHostV1 interface.</param>
        /// <param name="Database">This parameter will contain an implementation of the IPluginDatabaseInterface interface.</param>
        /// <param name="Settings">This parameter will contain an implementation of the ISettingsV1 interface.</param>
        /// <param name="NewPlugins">This parameter will contain the loaded plugins created by this method.</param>
        /// <param name="NewDomain">This parameter will contain the AppDomain that created the new plugins.</param>
        public static void LoadPlugins(List<IPluginDataV1> Plugins, IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings, out List<IPluginV1> NewPlugins, out System.AppDomain NewDomain)
        {
            NewPlugins = new List<IPluginV1>();
            NewDomain = null;

            IPluginV1 Plugin;
            string PluginPath;

            System.AppDomainSetup Setup;

            CRemoteLoader Loader = null;

            Setup = new System.AppDomainSetup();
            // Shadow copying loads plugin assemblies from cached copies, so the DLLs on disk are
            // not locked while loaded.
            Setup.ShadowCopyFiles = "true";
            Setup.ApplicationBase = m_ExecutionPath;
            Setup.ApplicationName = "ECM";
            // All plugins in the list share this single domain, so unloading it unloads every one
            // of them.
            NewDomain = System.AppDomain.CreateDomain("ECM", null, Setup);

            // CRemoteLoader is created inside the new domain, and only a proxy returns here. Its
            // assembly must be resolvable from ApplicationBase.
            Loader = (CRemoteLoader)NewDomain.CreateInstanceFromAndUnwrap(System.Reflection.Assembly.GetAssembly(typeof(CRemoteLoader)).Location,
                                                                          typeof(CRemoteLoader).FullName,
                                                                          false,
                                                                          System.Reflection.BindingFlags.Default,
                                                                          null,
                                                                          null,
                                                                          System.Globalization.CultureInfo.CurrentCulture,
                                                                          null,
                                                                          null);

            foreach (IPluginDataV1 PluginData in Plugins)
            {
                // PluginPath is combined with the base directory. If it is already rooted,
                // Path.Combine returns it unchanged.
                PluginPath = System.IO.Path.Combine(m_ExecutionPath, PluginData.PluginPath);

                // Initialize runs immediately after loading. An exception leaves the domain
                // already created and returned through NewDomain, with the plugins loaded so far
                // already in NewPlugins.
                Plugin = Loader.InitializeRemoteObject<IPluginV1>(PluginPath, PluginData.PluginName);
                Plugin.Initialize(Host, Database, Settings);
                NewPlugins.Add(Plugin);
            }
        }

        /// <summary>
        /// This method loads a plugin library returning a plugin object to the caller.
        /// </summary>
        /// <param name="PluginPath">This parameter will contain the path to the plugin dll.</param>
        /// <param name="PluginName">This parameter will contain the name of the plugin dll.</param>
        /// <param name="Host">This parameter will contain an implementation of the IPluginHostV1 interface.</param>
        /// <param name="Database">This parameter will contain an implementation of the IPluginDatabaseInterface interface.</param>
        /// <param name="Settings">This parameter will contain an implementation of the ISettingsV1 interface.</param>
        /// <param name="NewPlugin">This parameter will contain the loaded plugin created by this method.</param>
        /// <returns>Will return the created appdomain.</returns>
        public static System.AppDomain LoadPlugin(string PluginPath, string PluginName, IPluginHostV1 Host, IPluginDatabaseInterfaceV1 Database, ISettingsV1 Settings, out IPluginV1 NewPlugin)
        {
            // Unlike LoadPlugins, this creates one domain per plugin, so each plugin can be
            // unloaded on its own.
            System.AppDomain Domain = null;
            NewPlugin = null;
            System.AppDomainSetup Setup;
            CRemoteLoader Loader = null;
            object[] ConstructorArgs = new object[2];

            PluginPath = System.IO.Path.Combine(m_ExecutionPath , PluginPath);
            // The first constructor argument is the location to the plugin dll.
            ConstructorArgs[0] = PluginPath;
            // The second constructor argument is the name of the dll.
            ConstructorArgs[1] = PluginName;

            // Create the new appdomain.
            Setup = new System.AppDomainSetup();
            Setup.ShadowCopyFiles = "true";
            Setup.ApplicationBase = m_ExecutionPath;
            // Adding the plugin's folder to the probing path lets its dependencies resolve from
            // beside the DLL.
            Setup.PrivateBinPath = System.IO.Path.GetDirectoryName(PluginPath);
            Setup.ApplicationName = System.IO.Path.GetFileNameWithoutExtension(PluginName);
            Domain = System.AppDomain.CreateDomain(PluginName, null, Setup);

            // Here the path and name go to the CRemoteLoader constructor, while LoadPlugins passes
            // them to InitializeRemoteObject instead.
            Loader = (CRemoteLoader)Domain.CreateInstanceFromAndUnwrap(System.Reflection.Assembly.GetAssembly(typeof(CRemoteLoader)).Location,
                                                                       typeof(CRemoteLoader).FullName,
                                                                       false,
                                                                       System.Reflection.BindingFlags.Default,
                                                                       null,
                                                                       ConstructorArgs,
                                                                       System.Globalization.CultureInfo.CurrentCulture,
                                                                       null,
                                                                       null);

            NewPlugin = Loader.InitializeRemoteObject<IPluginV1>();
            // If Initialize throws, the domain is not returned, and the caller has no reference
            // with which to unload it.
            NewPlugin.Initialize(Host, Database, Settings);

            return Domain;
        }

        public static string ExecutionPath
        {
            get
            {
                return m_ExecutionPath;
            }
        }

        // Static fields.
        private static string m_ExecutionPath;
    }
}
