/*
 * Loads plugin assemblies into separate AppDomains and wraps each plugin object in an adapter that
 * generated code constructs. StartPluginFactory creates a domain holding a factory, and every
 * later call on the returned proxy runs there. LoadAllPlugins starts a thread that holds m_locker
 * while it emits PluginCreator.dll, with one static CreateAdapter_ method per plugin base type,
 * and writes an App.config of codeBase entries. InitializeRemotePlugin(s) take m_locker, so they
 * wait for that load, then build a domain using the App.config and create each plugin there
 * through RemotePluginCreator and its creator delegate.
 */
using System;
using System.IO;
using System.Resources;
using System.Reflection;
using System.Reflection.Emit;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using ECMPlugin.Views;
using ECMPlugin.Views.Interfaces;
using System.Globalization;
using System.Threading;
using System.Security.Policy;
using System.Security;
using System.Xml;

namespace ECMPlugin.Adapters.Loader
{
    public class PluginFactory : MarshalByRefObject
    {
        /// <summary>
        /// A null lease means the remoting proxy to this factory never expires while the host holds
        /// it.
        /// </summary>
        public override object InitializeLifetimeService() { return null; }

        //for sending messages from a thread to instantiate a plugin
        object m_locker = new object();
        // Set by the loading thread once it holds m_locker, so no plugin domain is created before the adapters exist.
        AutoResetEvent m_LockTaken = new AutoResetEvent(false);

        //variables
        public delegate IPluginV1 AdapterCreator(object Plugin);
        public delegate object PluginCreator();

        /// <summary>
        /// The key is String.GetHashCode of PluginPath + PluginName, an int widened to long. The
        /// value is the base type the plugin derives from, not the plugin's own type, so plugins
        /// sharing a base share one adapter entry.
        /// </summary>
        private Dictionary<long, Type> m_AllPlugins; //key = an unique id generated from plugin name and plugin dll name, value = a plugin
        /// <summary>
        /// A null value means the CreateAdapter_ method is emitted but its delegate is not yet
        /// bound; GenerateDelegates fills it in.
        /// </summary>
        private Dictionary<Type, AdapterCreator> m_AllAdapters; //key = plugin adapter type, value = plugin adapter creator
        private Dictionary<Type, Type> m_AdapterTypes; //key = plugin type, value = adapter type
        /// <summary>
        /// Serves both as the ApplicationName of plugin domains and as the subdirectory of UserPath
        /// holding PluginCreator.dll and App.config.
        /// </summary>
        private static readonly String m_APPDOMAINNAME = "PluginCreation";
        private static readonly String m_PLUGINCREATOR = "PluginCreator.dll";
        private static readonly String m_APPCONFIG = "App.config";

        private static Assembly RemotePluginCreatorAssembly = Assembly.GetAssembly(typeof(RemotePluginCreator));
        private static Type RemotePluginCreatorType = typeof(RemotePluginCreator);
        /// <summary>
        /// Delegate type used by GenerateDelegates to bind each emitted static method.
        /// </summary>
        Type m_AdapterDelegateType = typeof(AdapterCreator);
        Type m_PluginDelegateType = typeof(PluginCreator);

        private String m_ExecutionPath;
        private String m_UserPath;
        private String m_DynamicAssemblyPath;

        /// <summary>
        /// Runs inside the factory domain: StartPluginFactory passes ExecutionPath and UserPath
        /// through CreateInstanceAndUnwrap. UserPath must be fully qualified, because it becomes a
        /// DynamicBase.
        /// </summary>
        public PluginFactory(String ExecutionPath, String UserPath)
        {
            m_ExecutionPath = ExecutionPath;
            m_UserPath = UserPath;
            m_DynamicAssemblyPath = GetDynamicAssemblyPath(m_UserPath);
            m_AllPlugins = new Dictionary<long, Type>();
            m_AllAdapters = new Dictionary<Type, AdapterCreator>();
            m_AdapterTypes = new Dictionary<Type, Type>();
        }


        //Remote adapter creator delegate
        private class RemotePluginCreator : MarshalByRefObject
        {            
            /// <summary>
            /// Same unlimited lease as the factory, so the proxy held by the factory stays valid.
            /// </summary>
            public override object InitializeLifetimeService(){ return null; }
            // Created in the plugin's domain, before the creator delegate is passed in.
            public RemotePluginCreator() { AppDomain.CurrentDomain.AssemblyResolve += MyResolveEventHandler; }
            /// <summary>
            /// Runs in the plugin domain, where this object was created. It loads the plugin
            /// assembly, creates PluginName through its parameterless constructor and hands the
            /// object to the delegate. The delegate's static CreateAdapter_ method then constructs
            /// the adapter.
            /// </summary>
            public IPluginV1 Invoke(AdapterCreator RemoteAdapterCreator, String PluginName, String PluginPath)
            {
                return RemoteAdapterCreator(Assembly.LoadFrom(PluginPath).CreateInstance(PluginName));
            }
        }

        //Called when a new AppDomain is created.  Loads a specific assembly (or sets a specific path if assemblies are not found)
        private static Assembly MyResolveEventHandler(object sender, ResolveEventArgs args)
        {
            Assembly myAssembly = null;
            String FilenameToOpen = String.Empty;

            // Only names in display form ("Name, Version=..., Culture=...") are handled. The
            // simple name before the first comma gets ".dll" added and is looked up under
            // PrivateBinPath. Any other name, or a file not found there, returns null.
            if (args.Name.Contains(","))
            {
                FilenameToOpen = args.Name.Substring(0, args.Name.IndexOf(",")) + ".dll";
                // The emitted PluginCreator.dll lies in the domain's dynamic directory, which Mono does not probe.
                String DynamicFile = Path.Combine(AppDomain.CurrentDomain.DynamicDirectory ?? String.Empty, FilenameToOpen);
                String BinPath = AppDomain.CurrentDomain.SetupInformation.PrivateBinPath;
                if (File.Exists(DynamicFile))
                    myAssembly = Assembly.LoadFrom(DynamicFile);
                else if (!String.IsNullOrEmpty(BinPath) && File.Exists(Path.Combine(BinPath, FilenameToOpen)))
                    myAssembly = Assembly.LoadFrom(Path.Combine(BinPath, FilenameToOpen));
            }
            return myAssembly;
        }

        //Call from ECM thread (my wrapper)
        public static Boolean StartPluginFactory(String ExecutionPath, String UserPath, out PluginFactory NewFactory, out AppDomain NewAppDomain)
        {
            Boolean bLoaded = true;
            NewFactory = null;
            NewAppDomain = null;

            try
            {
                AppDomainSetup AppDomInfo = new AppDomainSetup();
                // Ensures UserPath\PluginCreation exists before the loader thread saves files
                // there.
                CreateDynamicAssemblyPath(UserPath);

                Object[] Args = new object[2];
                // Shadow copying runs the domain from copies of the assemblies rather than from
                // the files in ExecutionPath.
                AppDomInfo.ShadowCopyFiles = "true";
                AppDomInfo.ApplicationBase = ExecutionPath;                
                NewAppDomain = AppDomain.CreateDomain("PluginFactory", null, AppDomInfo);
                
                Args[0] = ExecutionPath;
                Args[1] = UserPath;
                // PluginFactory is a MarshalByRefObject, so the caller receives a proxy and the
                // constructor and all later methods run in the new domain.
                NewFactory = (PluginFactory)NewAppDomain.CreateInstanceAndUnwrap(Assembly.GetAssembly(typeof(PluginFactory)).FullName, typeof(PluginFactory).FullName, false, BindingFlags.Default, null, Args, CultureInfo.CurrentCulture, null, null);
            }
            catch (Exception)
            {                
                bLoaded = false;
            }

            return bLoaded;
        }


        /// <summary>
        /// The AppDomainSetup only holds values; the only effect is creating the directory
        /// UserPath\PluginCreation.
        /// </summary>
        private static void CreateDynamicAssemblyPath(String UserPath)
        {
            //CREATE PATH
            AppDomainSetup AppDomInfo = new AppDomainSetup();
            AppDomInfo.ApplicationName = m_APPDOMAINNAME;
            AppDomInfo.DynamicBase = UserPath; //must be fully qualified
            if (!Directory.Exists(Path.Combine(AppDomInfo.DynamicBase, m_APPDOMAINNAME)))
            {
                Directory.CreateDirectory(Path.Combine(AppDomInfo.DynamicBase, m_APPDOMAINNAME));
            }
        }

        //Shared by application and app domain that creates the plugin assembly
        private static String GetDynamicAssemblyPath(String UserPath)
        {
            AppDomainSetup AppDomInfo = new AppDomainSetup();
            AppDomInfo.ApplicationName = m_APPDOMAINNAME;
            AppDomInfo.DynamicBase = UserPath; //must be fully qualified
            return Path.Combine(AppDomInfo.DynamicBase, m_APPDOMAINNAME);
        }

        /// <summary>
        /// Base class a plugin type must strictly derive from to be recognised; GetPluginType
        /// returns null for every other type.
        /// </summary>
        private Type m_TypeOfCPluginV1 = typeof(CPluginViewV1);

        //Shared by application and app domain that creates the plugin assembly
        private void CreateDynamicType(out AssemblyBuilder CreatedAssembly, out TypeBuilder PluginCreatorType)
        {
            AssemblyName myAssemblyName = new AssemblyName();
            myAssemblyName.Name = "PluginCreator";
            CreatedAssembly = AppDomain.CurrentDomain.DefineDynamicAssembly(myAssemblyName, AssemblyBuilderAccess.RunAndSave, m_DynamicAssemblyPath);
            ModuleBuilder ThisModule = CreatedAssembly.DefineDynamicModule(myAssemblyName.Name, m_PLUGINCREATOR);
            PluginCreatorType = ThisModule.DefineType("PluginCreator", TypeAttributes.Public | TypeAttributes.Serializable);
        }

        
        /// <summary>
        /// Must run after every CreateDynamicMethod call for this TypeBuilder. Once the type is
        /// baked, no more methods can be added to it.
        /// </summary>
        private void GenerateDelegates(AssemblyBuilder CreatedAssembly, TypeBuilder PluginCreatorType)
        {
            Delegate AdapterDelegate;
            AdapterCreator CreatorMethod;
            List<long> AllKeys = new List<long>(m_AllPlugins.Keys);

            // Baking must come before Save and before GetMethod can return the emitted methods.
            PluginCreatorType.CreateType();
            // Writes PluginCreator.dll to m_DynamicAssemblyPath. Plugin domains load it from there
            // when they deserialize a creator delegate.
            CreatedAssembly.Save(m_PLUGINCREATOR);

            Type AdapterType;
            foreach (long PluginKey in AllKeys)
            {
                AdapterType = m_AllPlugins[PluginKey];
                //get all delegates
                if (m_AllAdapters.TryGetValue(AdapterType, out CreatorMethod))
                {
                    // Several plugin keys can map to one base type. The null check binds each base
                    // type's method only once.
                    if (CreatorMethod == null)
                    {
                        // The emitted method returns the adapter type, which GetAdapter only
                        // accepts if it implements IPluginV1; return-type variance lets it bind to
                        // AdapterCreator. With throwOnBindFailure false, a failed bind yields null
                        // and the entry stays null.
                        AdapterDelegate = Delegate.CreateDelegate(m_AdapterDelegateType, PluginCreatorType.GetMethod("CreateAdapter_" + AdapterType.FullName), false);
                        if (AdapterDelegate != null)
                        {
                            m_AllAdapters[AdapterType] = (AdapterCreator)AdapterDelegate;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Records the plugin key and, the first time a base type is seen, emits a static method
        /// named CreateAdapter_ plus that base type's full name. The method takes an object and
        /// returns a new AdapterType built from it. Later plugins with the same base reuse that
        /// method.
        /// </summary>
        private void CreateDynamicMethod(TypeBuilder PluginCreatorType, Type PluginType, Type AdapterType, Type TypeDerivedFrom, Int64 HashValue)
        {
            Type m_TypeOfTValue = typeof(object);
            if (!m_AllPlugins.ContainsKey(HashValue))
            {
                m_AllPlugins.Add(HashValue, TypeDerivedFrom);
            }
            if (!m_AllAdapters.ContainsKey(TypeDerivedFrom))
            {
                // The lookup uses the concrete plugin type. The default binder also matches the
                // adapter constructor that GetAdapter found taking the base type, since the plugin
                // type is assignable to it.
                ConstructorInfo TransmitterConstructor = AdapterType.GetConstructor(new Type[] { PluginType });
                MethodBuilder OutMethod = PluginCreatorType.DefineMethod("CreateAdapter_" + TypeDerivedFrom.FullName, MethodAttributes.Public | MethodAttributes.Static, AdapterType, new Type[] { m_TypeOfTValue });
                ILGenerator OutILGen = OutMethod.GetILGenerator();
                // The IL loads the object argument, calls the adapter constructor with it and
                // returns the new adapter.
                OutILGen.Emit(OpCodes.Ldarg_0);
                OutILGen.Emit(OpCodes.Newobj, TransmitterConstructor);
                OutILGen.Emit(OpCodes.Ret);
                // A null placeholder marks the method as emitted; GenerateDelegates replaces it
                // with the bound delegate.
                m_AllAdapters.Add(TypeDerivedFrom, null);
            }
        }

        /// <summary>
        /// Builds the skeleton configuration/runtime/assemblyBinding that
        /// AddAssemblyToConfiguration fills. The assemblyBinding element carries the asm.v1
        /// namespace the runtime reads binding entries from.
        /// </summary>
        private void CreateAssemblyConfiguration(XmlDocument CurrentConfiguration)
        {
            XmlProcessingInstruction NewInstruction = CurrentConfiguration.CreateProcessingInstruction("xml", "version='1.0' encoding='UTF-8'");
            CurrentConfiguration.AppendChild(NewInstruction);
            XmlNode NewNode = CurrentConfiguration.AppendChild(CurrentConfiguration.CreateElement("configuration"));
            NewNode = NewNode.AppendChild(CurrentConfiguration.CreateElement("runtime"));
            NewNode = NewNode.AppendChild(CurrentConfiguration.CreateElement("assemblyBinding", "urn:schemas-microsoft-com:asm.v1"));
        }

        /// <summary>
        /// Finds or adds a dependentAssembly whose assemblyIdentity matches the assembly's name,
        /// public key token and culture. It then appends a codeBase with the assembly's version and
        /// location, so plugin domains using this App.config can find the assembly.
        /// </summary>
        private void AddAssemblyToConfiguration(Assembly NewAssembly, XmlDocument CurrentConfiguration)
        {
            XmlNode CurrentNode, AssemblyBindingNode;
            XmlAttribute NewAttribute;
            XmlElement AssemblyIdentityElement, CodeBaseElement;

            String AssemblyName = NewAssembly.GetName().Name;

            String PublicKey = String.Empty;
            // Hex of the public key token, for example bytes 0xB7 0x7A give "B77A"; an unsigned
            // assembly has an empty token and gives "".
            foreach (byte b in NewAssembly.GetName().GetPublicKeyToken()) PublicKey += b.ToString("X2");

            String CultureName = NewAssembly.GetName().CultureInfo.Name;
            // The invariant culture's name is empty; the configuration syntax expects "neutral"
            // instead.
            if (CultureName == String.Empty) CultureName = "neutral";

            String Version = NewAssembly.GetName().Version.ToString();
            String Codebase = NewAssembly.CodeBase;


            XmlNamespaceManager NamespaceMgr = new XmlNamespaceManager(CurrentConfiguration.NameTable);
            String StringQuery = "//ns:assemblyBinding";
            String AssemblyQuery = "//ns:assemblyBinding/ns:dependentAssembly/ns:assemblyIdentity[@name='";
            AssemblyQuery += AssemblyName;
            AssemblyQuery += "' and @publicKeyToken='";
            AssemblyQuery += PublicKey;
            AssemblyQuery += "' and @culture='";
            AssemblyQuery += CultureName + "']";
            NamespaceMgr.AddNamespace("ns", "urn:schemas-microsoft-com:asm.v1");
            // For example, the query matches assemblyIdentity[@name='MyPlugin' and
            // @publicKeyToken='' and @culture='neutral'].
            AssemblyBindingNode = CurrentConfiguration.SelectSingleNode(AssemblyQuery, NamespaceMgr);
            if (AssemblyBindingNode == null)
            {
                CurrentNode = CurrentConfiguration.SelectSingleNode(StringQuery, NamespaceMgr);
                // Without the skeleton from CreateAssemblyConfiguration there is no
                // assemblyBinding, and nothing is added.
                if (CurrentNode == null)
                {
                    return;
                }

                //add <dependentAssembly> node
                XmlElement NewDepNodeSub = CurrentConfiguration.CreateElement("dependentAssembly", "urn:schemas-microsoft-com:asm.v1");
                CurrentNode.AppendChild(NewDepNodeSub);

                //add <assemblyIdentity
                AssemblyIdentityElement = CurrentConfiguration.CreateElement("assemblyIdentity", "urn:schemas-microsoft-com:asm.v1");
                NewDepNodeSub.AppendChild(AssemblyIdentityElement);

                NewAttribute = CurrentConfiguration.CreateAttribute("name");
                NewAttribute.Value = AssemblyName;
                AssemblyIdentityElement.Attributes.Append(NewAttribute);

                NewAttribute = CurrentConfiguration.CreateAttribute("publicKeyToken");
                NewAttribute.Value = PublicKey;
                AssemblyIdentityElement.Attributes.Append(NewAttribute);

                NewAttribute = CurrentConfiguration.CreateAttribute("culture");
                NewAttribute.Value = CultureName;
                AssemblyIdentityElement.Attributes.Append(NewAttribute);

                CurrentNode = NewDepNodeSub;
            }
            else
            {
                // The parent of an existing assemblyIdentity is its dependentAssembly, so the new
                // codeBase goes beside the identity already there.
                CurrentNode = AssemblyBindingNode.ParentNode;
            }

            CodeBaseElement = CurrentConfiguration.CreateElement("codeBase", "urn:schemas-microsoft-com:asm.v1");
            CurrentNode.AppendChild(CodeBaseElement);

            NewAttribute = CurrentConfiguration.CreateAttribute("version");
            NewAttribute.Value = Version;
            CodeBaseElement.Attributes.Append(NewAttribute);

            NewAttribute = CurrentConfiguration.CreateAttribute("href");
            // CodeBase is the assembly's location as a file URI.
            NewAttribute.Value = NewAssembly.CodeBase;
            CodeBaseElement.Attributes.Append(NewAttribute);
        }

        /// <summary>
        /// Thread entry started by LoadAllPlugins, receiving the factory and the plugin list as one
        /// KeyValuePair. m_locker is held until PluginCreator.dll and App.config are saved, so
        /// InitializeRemotePlugin(s) block until loading is done.
        /// </summary>
        private static void LoadPluginMessageThread(Object ThisPluginFactoryAndPlugins)
        {
            //get local variables
            PluginFactory ThisPluginFactory = ((KeyValuePair<PluginFactory, List<IPluginDataV1>>)ThisPluginFactoryAndPlugins).Key;
            List<IPluginDataV1> AllPlugins = ((KeyValuePair<PluginFactory, List<IPluginDataV1>>)ThisPluginFactoryAndPlugins).Value;

            lock (ThisPluginFactory.m_locker)
            {
                // Wakes LoadAllPlugins as soon as the lock is held; the lock stays held for the
                // whole load.
                ThisPluginFactory.m_LockTaken.Set();
                XmlDocument NewConfigDocument = new XmlDocument();

                //If this was in a constructor, construction would fail since the object has not yet been marshaled.  Reserialize the object by re-executing in another function.
                AssemblyBuilder CreatedAssembly;
                TypeBuilder PluginCreatorType;
                ThisPluginFactory.CreateDynamicType(out CreatedAssembly, out PluginCreatorType);
                ThisPluginFactory.CreateAssemblyConfiguration(NewConfigDocument);

                //generate methods
                long UniqueID;
                Assembly PluginAssembly;
                Type PluginType, AdapterType, TypeDerivedFrom;
                foreach (IPluginDataV1 ThisPlugin in AllPlugins)
                {
                    // The same formula is used in CreateAdapter. For example, PluginPath
                    // "Plugins\A.dll" and PluginName "Ns.APlugin" hash the string
                    // "Plugins\A.dllNs.APlugin".
                    UniqueID = (ThisPlugin.PluginPath + ThisPlugin.PluginName).GetHashCode();

                    // A plugin whose assembly is not installed is left out like one whose type is not found.
                    if (!ThisPluginFactory.m_AllPlugins.ContainsKey(UniqueID) && File.Exists(Path.Combine(ThisPluginFactory.m_ExecutionPath, ThisPlugin.PluginPath)))
                    {
                        // PluginPath is taken as relative to ExecutionPath. If it is already
                        // absolute, Path.Combine returns it unchanged. A file that is no loadable
                        // assembly is left out like one that is not installed.
                        try
                        {
                            PluginAssembly = Assembly.LoadFrom(Path.Combine(ThisPluginFactory.m_ExecutionPath, ThisPlugin.PluginPath));
                        }
                        catch (Exception)
                        {
                            continue;
                        }
                        // With throwOnError false, a missing type name yields null and the plugin
                        // is skipped.
                        PluginType = PluginAssembly.GetType(ThisPlugin.PluginName, false);

                        if (PluginType != null)
                        {
                            // Only a plugin whose type derives from CPluginViewV1 and whose base
                            // type has an adapter gets a creator method and an App.config entry.
                            if ((TypeDerivedFrom = ThisPluginFactory.GetPluginType(PluginType)) != null)
                            {
                                if (ThisPluginFactory.GetAdapter(TypeDerivedFrom, out AdapterType))
                                {
                                    ThisPluginFactory.CreateDynamicMethod(PluginCreatorType, PluginType, AdapterType, TypeDerivedFrom, UniqueID);
                                    ThisPluginFactory.AddAssemblyToConfiguration(PluginAssembly, NewConfigDocument);
                                }
                            }
                        }
                    }
                }

                // Only after every plugin is processed can the type be baked, saved and bound to
                // delegates.
                ThisPluginFactory.GenerateDelegates(CreatedAssembly, PluginCreatorType);
                // Plugin domains point their ConfigurationFile at this App.config.
                NewConfigDocument.Save(Path.Combine(ThisPluginFactory.m_DynamicAssemblyPath, m_APPCONFIG));
            }
        }

        public void LoadAllPlugins(List<IPluginDataV1> AllPlugins)
        {
            // Loading happens on a separate thread; this call returns once that thread holds m_locker.
            // Callers learn about completion through m_locker, when they take it in
            // InitializeRemotePlugin(s).
            Thread NewThread = new Thread(new ParameterizedThreadStart(LoadPluginMessageThread));
            NewThread.Start(new KeyValuePair<PluginFactory, List<IPluginDataV1>>(this, AllPlugins));
            m_LockTaken.WaitOne();
        }
      
        //Called by the plugin factory AppDomain to determine what type of plugin it derives from
        private Type GetPluginType(Type PluginType)
        {
            Type TypeOutput = null;

            if (PluginType.IsSubclassOf(m_TypeOfCPluginV1))
            {
                TypeOutput = m_TypeOfCPluginV1;
            }            
            return TypeOutput;
        }

        //Called by the plugin factory AppDomain to get an adapter
        private Boolean GetAdapter(Type DerivedFromType, out Type AdapterType)
        {
            Boolean bFoundAdapter = false;
            AdapterType = null;

            //key = plugin type, value = adapter type
            if (m_AdapterTypes.TryGetValue(DerivedFromType, out AdapterType))
            {
                bFoundAdapter = true;
            }
            else
            {
                Assembly CurrentAssembly = Assembly.GetAssembly(typeof(Adapter));
                Type[] AllTypes = CurrentAssembly.GetTypes();
                int Length = AllTypes.Length;
                // GetInterface is matched by the interface's full name.
                String RequestedInterface = typeof(IPluginV1).FullName;

                ConstructorInfo CurrentConstructor = null;
                ParameterInfo[] CurrentConstructorParamInfo;
                for (int i = 0; i < Length && !bFoundAdapter; i++)
                {
                    //only check for classes that derive from IPluginV1
                    if (AllTypes[i].GetInterface(RequestedInterface) != null)
                    {
                        foreach (System.Attribute CurrentAttrib in System.Attribute.GetCustomAttributes(AllTypes[i]))
                        {
                            if (CurrentAttrib is Adapter)
                            {
                                try
                                {
                                    if ((CurrentConstructor = AllTypes[i].GetConstructor(new Type[] { DerivedFromType })) != null)
                                    {
                                        if (((CurrentConstructorParamInfo = CurrentConstructor.GetParameters()) != null) && (CurrentConstructorParamInfo.Length == 1))
                                        {
                                            AdapterType = AllTypes[i];
                                            m_AdapterTypes.Add(DerivedFromType, AdapterType);
                                            bFoundAdapter = true;
                                            // The break leaves the attribute loop; bFoundAdapter
                                            // then stops the outer type loop.
                                            break;
                                        }
                                    }
                                }
                                catch (MissingMethodException)
                                {
                                }
                                catch (AmbiguousMatchException)
                                {
                                }
                                catch (ArgumentNullException)
                                {
                                }
                            }
                        }
                    }
                }
            }

            return bFoundAdapter;
        }
        
        /// <summary>
        /// Only looks up an existing creator; it creates nothing. It returns true when both the
        /// hash and the base type are registered, which can still leave AdapterObject null if
        /// GenerateDelegates could not bind that base type.
        /// </summary>
        public Boolean CreateAdapter(IPluginDataV1 Plugin, out AdapterCreator AdapterObject)
        {
            Boolean fCreated = false;
            AdapterObject = null;
            Type PluginType;
            Int64 UniqueID = (Plugin.PluginPath + Plugin.PluginName).GetHashCode();
            if (fCreated = m_AllPlugins.TryGetValue(UniqueID, out PluginType))
            {
                fCreated = m_AllAdapters.TryGetValue(PluginType, out AdapterObject);
            }

            return fCreated;
        }


        /// <summary>
        /// Creates one domain per plugin, named after PluginName, and returns false if any step
        /// throws. NewDomain may still be set then, because the domain is created before the
        /// plugin. When no creator is registered, no domain is created.
        /// </summary>
        public Boolean InitializeRemotePlugin(IPluginDataV1 PluginToLoad, out IPluginV1 LoadedPlugin, out AppDomain NewDomain)
        {
            Boolean bLoaded = false;
            LoadedPlugin = null;
            NewDomain = null;

            try
            {
                AdapterCreator CreatorMethod;
                // Taking m_locker waits for a running LoadAllPlugins thread to finish.
                lock (m_locker)
                {
                    if (CreateAdapter(PluginToLoad, out CreatorMethod))
                    {
                        String PluginPath = Path.Combine(m_ExecutionPath, PluginToLoad.PluginPath);

                        AppDomainSetup AppDomInfo = new AppDomainSetup();
                        AppDomInfo.ShadowCopyFiles = "true";
                        AppDomInfo.ApplicationBase = m_ExecutionPath;
                        // For example, ExecutionPath C:\App and PluginPath Plugins\A.dll give the
                        // PrivateBinPath C:\App\Plugins, which the resolve handler searches.
                        AppDomInfo.PrivateBinPath = Path.GetDirectoryName(PluginPath);
                        AppDomInfo.ApplicationName = m_APPDOMAINNAME;
                        AppDomInfo.DynamicBase = m_UserPath;
                        AppDomInfo.ConfigurationFile = Path.Combine(m_DynamicAssemblyPath, m_APPCONFIG);

                        NewDomain = AppDomain.CreateDomain(PluginToLoad.PluginName, null, AppDomInfo);

                        // Constructing RemotePluginCreator in the new domain registers the resolve
                        // handler there before the delegate is passed in.
                        RemotePluginCreator ThisAssembly = (RemotePluginCreator)NewDomain.CreateInstanceAndUnwrap(Assembly.GetAssembly(typeof(RemotePluginCreator)).FullName, typeof(RemotePluginCreator).FullName, false, BindingFlags.Default, null, null, CultureInfo.CurrentCulture, null, null);
                        LoadedPlugin = ThisAssembly.Invoke(CreatorMethod, PluginToLoad.PluginName, PluginPath);

                        bLoaded = true;
                    }
                }
            }
            catch (Exception)
            {
            }

            return bLoaded;
        }


        /// <summary>
        /// Loads all plugins into one shared domain named "ECM", keyed by PluginID. It returns true
        /// if at least one plugin loaded. Failures in creating the domain are not caught here; each
        /// plugin's own failure is skipped.
        /// </summary>
        public Boolean InitializeRemotePlugins(List<IPluginDataV1> PluginsToLoad, out Dictionary<Guid, IPluginV1> LoadedPlugins, out AppDomain NewDomain)
        {
            Boolean bLoaded = false;
            LoadedPlugins = new Dictionary<Guid, IPluginV1>();
            NewDomain = null;

            AdapterCreator CreatorMethod;
            lock (m_locker)
            {
                AppDomainSetup AppDomInfo = new AppDomainSetup();
                AppDomInfo.ShadowCopyFiles = "true";
                AppDomInfo.ApplicationBase = m_ExecutionPath;
                AppDomInfo.ApplicationName = m_APPDOMAINNAME;
                AppDomInfo.DynamicBase = m_UserPath;
                AppDomInfo.ConfigurationFile = Path.Combine(m_DynamicAssemblyPath, m_APPCONFIG);
                String PluginPath;
                foreach (IPluginDataV1 Plugin in PluginsToLoad)
                {
                    PluginPath = Path.Combine(m_ExecutionPath, Plugin.PluginPath);
                    // PrivateBinPath starts as null; concatenation gives, for example,
                    // "C:\App\Plugins;C:\App\Other;" with a trailing semicolon.
                    AppDomInfo.PrivateBinPath += (Path.GetDirectoryName(PluginPath) + ";");
                }

                NewDomain = AppDomain.CreateDomain("ECM", null, AppDomInfo);
                RemotePluginCreator ThisAssembly = (RemotePluginCreator)NewDomain.CreateInstanceAndUnwrap(Assembly.GetAssembly(typeof(RemotePluginCreator)).FullName, typeof(RemotePluginCreator).FullName, false, BindingFlags.Default, null, null, CultureInfo.CurrentCulture, null, null);

                IPluginV1 TmpPlugin;
                foreach (IPluginDataV1 NewPlugin in PluginsToLoad)
                {
                    try
                    {
                        if (CreateAdapter(NewPlugin, out CreatorMethod))
                        {
                            TmpPlugin = ThisAssembly.Invoke(CreatorMethod, NewPlugin.PluginName, Path.Combine(m_ExecutionPath, NewPlugin.PluginPath));
                            // A second plugin with an already used PluginID makes Add throw, and
                            // the catch skips that plugin.
                            LoadedPlugins.Add(NewPlugin.PluginID, TmpPlugin);
                            bLoaded = true;
                        }
                    }
                    catch (Exception)
                    { 
                        //this plugin did not work out - skip it
                    }
                }

            }

            return bLoaded;
        }
    }
}
