using System;

using System.Reflection;


using System.Runtime.Remoting;

using System.Windows.Forms;
using System.IO;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters.Loader
{
    /// <summary>
    /// Loads plugin assemblies and builds adapters inside whatever application domain this object
    /// lives in; as a MarshalByRefObject it is used from other domains through a proxy rather than
    /// copied across.
    /// </summary>
    public class CRemoteLoader : System.MarshalByRefObject
    {
        string m_PluginPath;
        string m_PluginName;

        /// <summary>
        /// Returning null gives the remoting lease an infinite lifetime, so the proxy held by the
        /// host never times out while the domain is alive.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            //NOTE* Currently the ILease Sponsor has an infinite lifetime with this version of NET.


            return null;
        }

        private static Assembly MyResolveEventHandler(object sender, ResolveEventArgs args)
        {
            Assembly MyAssembly = null;
            String DLLName = String.Empty;
            if (args.Name.Contains(","))
            {
                DLLName = args.Name.Substring(0, args.Name.IndexOf(","));
                DLLName = DLLName + ".dll";
                String BinPath = AppDomain.CurrentDomain.SetupInformation.PrivateBinPath;
                if (!String.IsNullOrEmpty(BinPath) && File.Exists(Path.Combine(BinPath, DLLName)))
                    MyAssembly = Assembly.LoadFrom(Path.Combine(BinPath, DLLName));
            }
            return MyAssembly;

        }

        /// <summary>
        /// Stores the path and class name used by the parameterless InitializeRemoteObject
        /// overload.
        /// </summary>
        public CRemoteLoader(string PluginPath, string PluginName)
        {
            m_PluginPath = PluginPath;
            m_PluginName = PluginName;

            // Each constructed loader adds its own handler to the domain, so several loaders in
            // one domain register the handler more than once.
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(MyResolveEventHandler);
        }

        /// <summary>
        /// This constructor leaves the stored path and name null, so only the overload that takes
        /// both as arguments can be used with it.
        /// </summary>
        public CRemoteLoader()
        {
            AppDomain.CurrentDomain.AssemblyResolve += new ResolveEventHandler(MyResolveEventHandler);
        }

        /// <summary>
        /// This method will create a type T object.
        /// </summary>
        /// <typeparam name="T">The returned object will implement the type T interface, and contain an object that 
        /// implements type T.  T must also implement the ECM interface being used such as IPIDObjectV1.</typeparam>
        /// <param name="PluginPath">The complete path to the plugin assembly</param>
        /// <param name="PluginName">A string containing the full name of the plugin class</param>
        /// <returns>Type T object wrapping the Plugin.</returns>
        public T InitializeRemoteObject<T>(string PluginPath, string PluginName) where T : class
        {
            // A one-element array because it is passed directly as the constructor argument list
            // to CreateInstance.
            object[] args = new object[1];
            T returnedObject = default(T);
            //Get the adapter assembly.
            Assembly adapter = Assembly.GetAssembly(typeof(Adapter));
            //Get the plugin assembly
            Assembly plugin = Assembly.LoadFrom(PluginPath);
            // Any failure while creating the plugin is swallowed here and reported instead through
            // the null check below.
            try
            {
                args[0] = plugin.CreateInstance(PluginName);
            }
            catch (System.Exception e)
            {
                e.ToString();//Warning Bandaid
            }
            // CreateInstance also returns null when the class name is not found in the assembly,
            // so both that case and a thrown exception end up as AssemblyNotLoadedException.
            if (args[0] == null)
                throw new AssemblyNotLoadedException("Plugin: " + PluginName + " in assembly: " + PluginPath + " not found.");

            //Get all the types contained in the adapter assembly.
            Type[] adapterTypes = adapter.GetTypes();

            //Go through each class in the dll until we find the 
            //class the correspondes to the type we are trying to create.
            object adapterInstance = null;
            // The loop stops at the first adapter type that was built successfully. If none fits,
            // the method returns null and does not throw.
            for (int i = 0; i < adapterTypes.Length && returnedObject == null; i++)
            {
                //look for only the class that matches the type T class.
                if (adapterTypes[i].GetInterface(typeof(T).FullName) != null)
                {
                    //Ok we have found a class within the adapter that matches the 
                    //inplementation of type T, so we will now find the Adapter attribute.
                    Attribute[] attrb = (Attribute[])Attribute.GetCustomAttributes(adapterTypes[i]);

                    //check each attribute to find if the Adapter attribute and the adapter class that matches the type T
                    //this will expectedly be the first match on the first adapter attribute found.
                    foreach (Attribute attribute in attrb)
                    {


                        // Only types marked with the Adapter attribute are considered, so a type
                        // that merely implements T is never instantiated.
                        if (attribute is ECMPlugin.Adapters.Adapter)
                        {

                            // The exact-type constructor lookup is needed because adapters can
                            // have several one-argument constructors; without it the match could
                            // be ambiguous.
                            try
                            {
                                //We need to find a constructor that takes the object type that is being adapted.
                                //We will get an ambiguous match exception if this is not done.
                                if (adapterTypes[i].GetConstructor(new Type[] { args[0].GetType() }) != null)
                                {
                                    // The plugin object is passed as the sole constructor
                                    // argument, and the resulting adapter wraps it.
                                    adapterInstance = adapter.CreateInstance(adapterTypes[i].FullName, false,
                                    BindingFlags.Default, null, args,
                                    System.Globalization.CultureInfo.CurrentCulture, null);

                                    returnedObject = (T)adapterInstance;
                                }

                            }
                            catch (MissingMethodException)
                            {
                                //It is expected that some constructors will have an ambiguous match because we have multiple
                                //constructors that take different objects.  This means we will be checking against multiple
                                //constructors. 
                                returnedObject = default(T);
                                // A failed construction resets the result and moves on to the next
                                // attribute or type instead of aborting the search.
                                continue;
                            }
                            catch (System.Reflection.AmbiguousMatchException)
                            {
                                returnedObject = default(T);
                                continue;
                            }
                            catch (System.ArgumentNullException)
                            {
                                returnedObject = default(T);
                                continue;
                            }



                            // After a successful or skipped constructor check, the rest of this
                            // type's attributes are not examined.
                            break;//break out of check attribute loop.

                        }

                    }//end check attribute

                }//end if the correct class type found.
            }//end look for class.

            return returnedObject;
        }

        /// <summary>
        /// Same search as the overload above, but it uses the path and class name given to the
        /// two-argument constructor.
        /// </summary>
        public T InitializeRemoteObject<T>() where T:class
        {
            object[] args = new object[1];
            T returnedObject = default(T);
            //Get the adapter assembly.
            Assembly adapter = Assembly.GetAssembly(typeof(Adapter));
            //Get the plugin assembly
            Assembly plugin = Assembly.LoadFrom(m_PluginPath);
            try
            {
                args[0] = plugin.CreateInstance(m_PluginName);
            }
            catch (System.Exception e)
            {
                e.ToString();//Warning Bandaid
            }
            // Null here covers both a class name that is not in the assembly and a swallowed
            // exception from CreateInstance.
            if (args[0] == null)
                throw new AssemblyNotLoadedException("Plugin: " + m_PluginName + " in assembly: " + m_PluginPath + " not found.");

            //Get all the types contained in the adapter assembly.
            Type[] adapterTypes = adapter.GetTypes();

            //Go through each class in the dll until we find the 
            //class the correspondes to the type we are trying to create.
            object adapterInstance = null;
            // Returns null when no adapter type has a constructor that accepts the plugin's
            // concrete type.
            for (int i = 0; i < adapterTypes.Length && returnedObject == null; i++)
            {
                //look for only the class that matches the type T class.
                if (adapterTypes[i].GetInterface(typeof(T).FullName) != null)
                {
                    //Ok we have found a class within the adapter that matches the 
                    //inplementation of type T, so we will now find the Adaptor attribute.
                    Attribute[] attrb = (Attribute[])Attribute.GetCustomAttributes(adapterTypes[i]);

                    //check each attribute to find if the Adaptor attribute and the adaptor class that matches the type T
                    //this will expectedly be the first match on the first adaptor attribute found.
                    foreach (Attribute attribute in attrb)
                    {


                        if (attribute is ECMPlugin.Adapters.Adapter)
                        {

                            try
                            {
                                //We need to find a constructor that takes the object type that is being adapted.
                                //We will get an ambiguous match exception if this is not done.
                                if (adapterTypes[i].GetConstructor(new Type[] { args[0].GetType() }) != null)
                                {
                                    adapterInstance = adapter.CreateInstance(adapterTypes[i].FullName, false,
                                            BindingFlags.Default, null, args,
                                            System.Globalization.CultureInfo.CurrentCulture, null);

                                    returnedObject = (T)adapterInstance;
                                }

                            }
                            catch (MissingMethodException)
                            {
                                //It is expected that some constructors will have an ambiguous match because we have multiple
                                //constructors that take different objects.  This means we will be checking against multiple
                                //constructors. 
                                returnedObject = default(T);
                                continue;
                            }
                            catch (System.Reflection.AmbiguousMatchException)
                            {
                                returnedObject = default(T);
                                continue;
                            }
                            catch (System.ArgumentNullException)
                            {
                                returnedObject = default(T);
                                continue;
                            }



                            break;//break out of check attribute loop.

                        }

                    }//end check attribute

                }//end if the correct class type found.
            }//end look for class.

            return returnedObject;
        }
    }

}
