using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Reflection.Emit;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    ///  This is a TypeComparer used for the Dictionary function delegate.  It
    ///  is specialized because the key to this dictionary is a type object and
    ///  we need to create a key with multiple types.  That means we can not use 
    ///  the default comparer since it expects a single type.
    /// </summary>
    [Serializable]
    public class TypeComparer : IEqualityComparer<Type[]>
    {
        /// <summary>
        /// Tests List<Type> for equality.
        /// </summary>
        /// <param name="x">One of the lists to be compared.</param>
        /// <param name="y">The other list to be compared.</param>
        /// <returns>True if all the types contained in both lists are the same.  False, if they are not</returns>
        public bool Equals(Type[] x, Type[] y)
        {
            // Two arrays are equal only when they have the same length and hold the same types in
            // the same order, so (int, string) and (string, int) are different keys. Neither array
            // may be null, because Length is read without a check.
            bool same = false;

            if (x.Length == y.Length)
            {
                same = true;
                // The loop stops at the first mismatch, since a single differing position is
                // enough to make the lists unequal.
                for (int Loop = 0; Loop < x.Length && same != false; Loop++)
                {
                    if (x[Loop].Equals(y[Loop]) == false)
                    {
                        same = false;
                    }
                }
            }

            return (same);
        }

        /// <summary>
        /// Returns the hash code for a list of types.  This way the dictionary
        /// can quickly get the correct element.
        /// </summary>
        /// <param name="obj">List of types to get hash code for.</param>
        /// <returns>Hash Code that represents the list of types.</returns>
        public int GetHashCode(Type[] obj)
        {
            // Adding the type hashes ignores order, so (int, string) and (string, int) share a
            // hash code. Equals still tells them apart, so this costs only a bucket collision. An
            // empty array hashes to 0.
            int HashCode = 0;

            // Taking the modulus at every step keeps the running sum small. A negative type hash
            // can still make the result negative, which the dictionary accepts.
            for (int Loop = 0; Loop < obj.Length; Loop++)
            {
                // Get a WEAK HashCode... Not worried about collisions.
                HashCode = (HashCode + obj[Loop].GetHashCode()) % 43000;
            }

            return (HashCode);
        }
    }

    /// <summary>
    /// This class manages creating a new object given an interface.  This deals
    /// with multiple version at once.  For example you can create an obejct of CDiagCodesV1
    /// or CDiagCodesV2.
    /// IExample CurrentVersion = CObjectFactoryV1.CreateObject<IExample>();
    /// will return either CDiagCodesV1 or CDiagCodesV2 depending on what version
    /// the enum is set to.
    /// </summary>
    [Serializable()]
    public class CObjectFactoryV1 : IObjectFactoryV1
    {
        /// <summary>
        /// This is a mapping between an Object/Interface to a TypeComparer.  The TypeComparer creates
        /// the method signature for the Object or Interface.  Note: a static constructor can be called
        /// with an object even though it is an interface.  That is why this dictionary only requires
        /// one dictionary as opposed to two.
        /// 
        /// TypeList: Interface and Constructor Typelist are both the same for a given signature
        /// DelegateType mapping: Interface Function Delegate [since object is an interface and not an object]
        /// 
        /// Once this data gets created it needs to be stored.  This is a dictionary of
        /// dictionaries.
        /// The Key for this Dictionary is the Interface Type.
        /// The value for this dictionary is another dictionary.
        /// The Key for the inner dictionary is the typelist
        /// The Value for the inner dictionary is the delegate created by the Reflection emit code.
        /// </summary>
        private Dictionary<Type, Dictionary<Type[], System.Delegate>> m_InterfaceToTypesToCreationDelegate =
                                new Dictionary<Type, Dictionary<Type[], System.Delegate>>();

        /// <summary>
        /// This method maps the interfaces to an object type.  Note, since
        /// objects may also have a static constructor, the lookup dictionary for
        /// the delegates is m_InterfaceToTypesToCreationDelegate.  This mapping
        /// gets used when originally mapping the interface-constructor signature
        /// to a reflection emit delegate.
        /// </summary>
        private Dictionary<Type, Type> m_InterfaceToObject = new Dictionary<Type, Type>();

        /// <summary>
        /// Constructor.  This is where all of the different Interface to object mappings
        /// will take place.
        /// </summary>
        public CObjectFactoryV1()
        {
            // The order of these two calls matters. ObjectToStaticFunctionMappings adds the
            // IPIDBaseV1 entry with Dictionary.Add, so running it a second time for the same
            // interface would throw on the duplicate key.
            TypeMappings();
            ObjectToStaticFunctionMappings();
        }

        //
        //  These are the templates for 0 to 10 constructor paramters.
        // 
        #region CreateObject Methods

        /// <summary>
        /// These are the method signatures for the reflection emit delegates.
        /// These are the ones utilized if the emit delegate finds a 0 to
        /// 10 handler.  These methods need to handle calling the desired
        /// constructor based on number of parametes.  This is done via a
        /// code structure notation that allows the compile to create a template
        /// instance of the function for the desired delegates.
        /// 
        /// The following methods list 0 to 10 creator delegates
        /// Usage:
        /// IExample CurrentVersion = CObjectFactoryV1.CreateObject<IExample>();
        /// will return either CDiagCodesV1 or CDiagCodesV2 depending on what version
        /// the enum is set to.
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj>()
        {
            // With no arguments, Type.EmptyTypes selects the parameterless constructor. Cached
            // entries for the same interface are shared with every overload that has a matching
            // type list.
            ObjectCreator0Param Delegate = GetDelegate<ObjectCreator0Param>(typeof(Obj), Type.EmptyTypes);
            return ((Obj)Delegate());
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1>(P1 Param1)
        {
            Type ObjectType = typeof(Obj);
            // The lookup key is built from the runtime types of the arguments, not from the
            // generic P1. A null argument therefore throws here, and a derived-type argument only
            // matches a constructor or cached entry keyed by that exact derived type.
            ObjectCreator1Param<P1> Delegate = GetDelegate<ObjectCreator1Param<P1>>(ObjectType, GetTypes(Param1.GetType()));
            return ((Obj)Delegate(Param1));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2>(P1 Param1, P2 Param2)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of both arguments in order. Any null argument throws
            // before the lookup is made.
            ObjectCreator2Param<P1, P2> Delegate = GetDelegate<ObjectCreator2Param<P1, P2>>(ObjectType,
                                        GetTypes(Param1.GetType(), Param2.GetType()));
            return ((Obj)Delegate(Param1, Param2));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3>(P1 Param1, P2 Param2, P3 Param3)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the three arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator3Param<P1, P2, P3> Delegate = GetDelegate<ObjectCreator3Param<P1, P2, P3>>(ObjectType,
                                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param4">Parameter 4</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4>(P1 Param1, P2 Param2, P3 Param3, P4 Param4)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the four arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator4Param<P1, P2, P3, P4> Delegate = GetDelegate<ObjectCreator4Param<P1, P2, P3, P4>>(ObjectType,
                                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param4">Parameter 4</param>
        /// <param name="Param5">Parameter 5</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the five arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator5Param<P1, P2, P3, P4, P5> Delegate = GetDelegate<ObjectCreator5Param<P1, P2, P3, P4, P5>>(ObjectType,
                                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <typeparam name="P6">Parameter 6 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param4">Parameter 4</param>
        /// <param name="Param5">Parameter 5</param>
        /// <param name="Param6">Parameter 6</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the six arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator6Param<P1, P2, P3, P4, P5, P6> Delegate = GetDelegate<ObjectCreator6Param<P1, P2, P3, P4, P5, P6>>(ObjectType,
                                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType(), Param6.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5, Param6));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <typeparam name="P6">Parameter 6 Type</typeparam>
        /// <typeparam name="P7">Parameter 7 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param4">Parameter 4</param>
        /// <param name="Param5">Parameter 5</param>
        /// <param name="Param6">Parameter 6</param>
        /// <param name="Param7">Parameter 7</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7>(P1 Param1, P2 Param2, P3 Param3, P4 Param4,
                                                                 P5 Param5, P6 Param6, P7 Param7)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the seven arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator7Param<P1, P2, P3, P4, P5, P6, P7> Delegate = GetDelegate<ObjectCreator7Param<P1, P2, P3, P4, P5, P6, P7>>(ObjectType,
                                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType(), Param6.GetType(),
                                         Param7.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5, Param6, Param7));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <typeparam name="P6">Parameter 6 Type</typeparam>
        /// <typeparam name="P7">Parameter 7 Type</typeparam>
        /// <typeparam name="P8">Parameter 8 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param4">Parameter 4</param>
        /// <param name="Param5">Parameter 5</param>
        /// <param name="Param6">Parameter 6</param>
        /// <param name="Param7">Parameter 7</param>
        /// <param name="Param8">Parameter 8</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8>(P1 Param1, P2 Param2, P3 Param3, P4 Param4,
                                                                     P5 Param5, P6 Param6, P7 Param7, P8 Param8)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the eight arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator8Param<P1, P2, P3, P4, P5, P6, P7, P8> Delegate =
                GetDelegate<ObjectCreator8Param<P1, P2, P3, P4, P5, P6, P7, P8>>(ObjectType,
                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType(), Param6.GetType(),
                Param7.GetType(), Param8.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <typeparam name="P6">Parameter 6 Type</typeparam>
        /// <typeparam name="P7">Parameter 7 Type</typeparam>
        /// <typeparam name="P8">Parameter 8 Type</typeparam>
        /// <typeparam name="P9">Parameter 9 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param5">Parameter 5</param>
        /// <param name="Param6">Parameter 6</param>
        /// <param name="Param7">Parameter 7</param>
        /// <param name="Param8">Parameter 8</param>
        /// <param name="Param9">Parameter 9</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9>(P1 Param1, P2 Param2, P3 Param3, P4 Param4,
                                                                         P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the nine arguments in order, so a null argument
            // throws before the lookup is made.
            ObjectCreator9Param<P1, P2, P3, P4, P5, P6, P7, P8, P9> Delegate =
                    GetDelegate<ObjectCreator9Param<P1, P2, P3, P4, P5, P6, P7, P8, P9>>(ObjectType,
                    GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType(), Param6.GetType(),
                     Param7.GetType(), Param8.GetType(), Param9.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8, Param9));
        }

        /// <summary>
        /// See CreateObject
        /// </summary>
        /// <typeparam name="Obj">Interface Object</typeparam>
        /// <typeparam name="P1">Parameter 1 Type</typeparam>
        /// <typeparam name="P2">Parameter 2 Type</typeparam>
        /// <typeparam name="P3">Parameter 3 Type</typeparam>
        /// <typeparam name="P4">Parameter 4 Type</typeparam>
        /// <typeparam name="P5">Parameter 5 Type</typeparam>
        /// <typeparam name="P6">Parameter 6 Type</typeparam>
        /// <typeparam name="P7">Parameter 7 Type</typeparam>
        /// <typeparam name="P8">Parameter 8 Type</typeparam>
        /// <typeparam name="P9">Parameter 9 Type</typeparam>
        /// <typeparam name="P10">Parameter 10 Type</typeparam>
        /// <param name="Param1">Parameter 1</param>
        /// <param name="Param2">Parameter 2</param>
        /// <param name="Param3">Parameter 3</param>
        /// <param name="Param5">Parameter 5</param>
        /// <param name="Param6">Parameter 6</param>
        /// <param name="Param7">Parameter 7</param>
        /// <param name="Param8">Parameter 8</param>
        /// <param name="Param9">Parameter 9</param>
        /// <param name="Param10">Parameter 10</param>
        /// <returns>Instance of Desired Version of Object</returns>
        public Obj CreateObject<Obj, P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>(P1 Param1, P2 Param2, P3 Param3, P4 Param4,
                                                                     P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9, P10 Param10)
        {
            Type ObjectType = typeof(Obj);
            // The key is the runtime types of the ten arguments in order. The emitted code loads
            // arguments 4 to 9 with Ldarg_S.
            ObjectCreator10Param<P1, P2, P3, P4, P5, P6, P7, P8, P9, P10> Delegate =
                GetDelegate<ObjectCreator10Param<P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>>(ObjectType,
                GetTypes(Param1.GetType(), Param2.GetType(), Param3.GetType(), Param4.GetType(), Param5.GetType(), Param6.GetType(),
                Param7.GetType(), Param8.GetType(), Param9.GetType(), Param10.GetType()));
            return ((Obj)Delegate(Param1, Param2, Param3, Param4, Param5, Param6, Param7, Param8, Param9, Param10));
        }
        #endregion

        /// <summary>
        /// The following methods help to determine the code structure pattern necessary to
        /// setup the reflection emit delegate.  A method signature needs to be determined
        /// via a code structure.  Each Create Object method call has a different code
        /// structure that needs to be build.  This method return the type array of the
        /// parameters that are plugged into the method.
        /// </summary>
        /// <param name="Types">The types of all of the method calls that are plugged into the create object function.</param>
        /// <returns>The type list of all of the method calls.</returns>
        protected Type[] GetTypes(params Type[] Types)
        {
            // The params array is returned as-is, and it becomes the dictionary key when a new
            // delegate is cached. Callers must not modify it afterwards.
            return (Types);
        }

        /// <summary>
        /// In this function, all of the Interface to Object mappings need to be defined.  This
        /// method basically creates the dictionary that is utilized in determining what object
        /// needs to be constructed.
        /// </summary>
        protected void TypeMappings()
        {
            // Each interface may be mapped only once, because Dictionary.Add throws on a duplicate
            // key. Interfaces missing from this map can be created only through entries added in
            // ObjectToStaticFunctionMappings.
            m_InterfaceToObject.Add(typeof(IPIDBaseV1), typeof(CPIDBaseV1));
            m_InterfaceToObject.Add(typeof(IByteDataV1), typeof(CByteDataV1));
            m_InterfaceToObject.Add(typeof(IATAMessageV1), typeof(Messages.CATAMessageV1));
            m_InterfaceToObject.Add(typeof(ICDLMessageV1), typeof(Messages.CCDLMessageV1));
            m_InterfaceToObject.Add(typeof(IJ1939MessageV1), typeof(Messages.CJ1939MessageV1));
            m_InterfaceToObject.Add(typeof(ICIDDescriptionsV1), typeof(CCIDDescriptionsV1));
            m_InterfaceToObject.Add(typeof(IJ1939ProprietaryAckV1), typeof(CJ1939ProprietaryAckV1));
            m_InterfaceToObject.Add(typeof(IFMIDescriptionsV1), typeof(CFMIDescriptionsV1));
            m_InterfaceToObject.Add(typeof(IDiagnosticCodesV1), typeof(CDiagnosticCodesV1));
            m_InterfaceToObject.Add(typeof(IEventHistogramDataV1), typeof(CEventHistogramDataV1));
            m_InterfaceToObject.Add(typeof(IBDTFileV1), typeof(CBDTFileV1));
            m_InterfaceToObject.Add(typeof(IQualifiedDataV1), typeof(CQualifiedDataV1));

        }

        /// <summary>
        /// Object To Static Methods.  This method makes static members
        /// that have names in special cases such as List of items identify
        /// what objects can be created from that list.
        /// </summary>
        protected void ObjectToStaticFunctionMappings()
        {
            // These entries bypass the emitted constructors. A request for IPIDBaseV1 with a
            // UInt64, String or List<byte> argument calls CPIDBaseV1.GetPID instead of a
            // constructor.
            Dictionary<Type[], System.Delegate> TypeToConstructorLookup = new Dictionary<Type[], Delegate>(new TypeComparer());
            // The key is the exact runtime type of the argument, so a UInt32 argument would not
            // match this entry and would fall through to constructor lookup.
            TypeToConstructorLookup.Add(GetTypes(typeof(UInt64)), new ObjectCreator1Param<UInt64>(CPIDBaseV1.GetPID));
            TypeToConstructorLookup.Add(GetTypes(typeof(String)), new ObjectCreator1Param<String>(CPIDBaseV1.GetPID));
            TypeToConstructorLookup.Add(GetTypes(typeof(List<byte>)), new ObjectCreator1Param<List<Byte>>(CPIDBaseV1.GetPID));
            m_InterfaceToTypesToCreationDelegate.Add(typeof(IPIDBaseV1), TypeToConstructorLookup);

            TypeToConstructorLookup = new Dictionary<Type[], Delegate>(new TypeComparer());
            TypeToConstructorLookup.Add(GetTypes(typeof(String)), new ObjectCreator1Param<String>(CEventHistogramDataV1.TransformXMLToHistogramData));
            // The List<IEventHistogramDataV1> key has no entry in m_InterfaceToObject. Creating it
            // with anything other than a single String argument therefore throws an
            // ArgumentException in GetDelegate.
            m_InterfaceToTypesToCreationDelegate.Add(typeof(List<IEventHistogramDataV1>), TypeToConstructorLookup);

            TypeToConstructorLookup = new Dictionary<Type[], Delegate>(new TypeComparer());
            // Keying on typeof(String) lets CreateObject<String, List<IEventHistogramDataV1>>
            // return XML. The argument's runtime type must be exactly List<IEventHistogramDataV1>
            // to match.
            TypeToConstructorLookup.Add(GetTypes(typeof(List<IEventHistogramDataV1>)),
                new ObjectCreator1Param<List<IEventHistogramDataV1>>(CEventHistogramDataV1.TransformHistogramDataToXML));
            // This entry also makes the String "interface" resolvable, but only for this one
            // argument type.
            m_InterfaceToTypesToCreationDelegate.Add(typeof(String), TypeToConstructorLookup);
        }

        /// <summary>
        /// The basic purpose of this method is to manage the gathering of the
        /// delegate that is needed to construct the object.  This should likely
        /// be the base point for optimization if the program becomes too sluggish.
        /// </summary>
        /// <typeparam name="DelegateType">The delegate type expected from the method call.  This is what gets returned.</typeparam>
        /// <param name="InterfaceType">The type of the object where the delegate will be stored.</param>
        /// <param name="TypeList">A type list that represents the method signature of the constructor.</param>
        /// <returns>The delegate to the constructor specified by the interface type and method signature list.</returns>
        protected DelegateType GetDelegate<DelegateType>(Type InterfaceType, Type[] TypeList) where DelegateType : class
        {
            Type ObjectType;

            // Look up Delegate to creation function
            Dictionary<Type[], System.Delegate> TypeListMapping;
            // Emitted delegates are cached under the type list plus the requested delegate type,
            // so calls with different declared parameter types get separate entries.
            DelegateType Obj = default(DelegateType);

            // See if there is a mapping to the delegate and invoke the
            // mapping to the delegate
            if (m_InterfaceToTypesToCreationDelegate.TryGetValue(InterfaceType, out TypeListMapping) == false)
            {
                // Create the new delegate mapping and add it to the lookup table
                TypeListMapping = new Dictionary<Type[], Delegate>(new TypeComparer());
                // An empty inner map is cached even when the lookup below then throws, so later
                // calls skip this step.
                m_InterfaceToTypesToCreationDelegate.Add(InterfaceType, TypeListMapping);
            }

            // Get the delegate
            Delegate Creator;
            Type[] DelegateKey = TypeList.Concat(new Type[] { typeof(DelegateType) }).ToArray();
            if ((TypeListMapping.TryGetValue(TypeList, out Creator) == false || (Creator is DelegateType) == false) &&
                TypeListMapping.TryGetValue(DelegateKey, out Creator) == false)
            {
                // The object mapping is consulted only on a cache miss. This means statically
                // registered entries work without any interface-to-object mapping.
                if (m_InterfaceToObject.TryGetValue(InterfaceType, out ObjectType) == false)
                {
                    throw new ArgumentException(string.Format("CObjectFactoryV1::GetDelegate - " +
                        "Interface {0} is not defined in the mapping from interfaces to objects.  " +
                        "Add the mapping to CObjectFactoryV1::TypeMappings before calling CObjectFactoryV1::CreateObject",
                        InterfaceType.Name));
                }

                // Delegate is not cached for this type of function.  Create one cache
                // it and then return the type.  Note: Since the delegate has to return
                // a particular object, we cast the delegate type with a generic type since
                // there is no way to constrain the create delegate.
                Creator = CreateDelegate<DelegateType>(ObjectType, TypeList);
                // CreateDelegate either throws or returns a delegate, so this check acts only as a
                // guard.
                if (Creator == null)
                {
                    throw new ArgumentException(string.Format("CObjectFactoryV1::GetDelegate - " +
                            "Fatal error binding Interface {0} to constructor.",
                            InterfaceType.Name));
                }

                // Add the delegate to the dictionaries
                TypeListMapping.Add(DelegateKey, Creator);
            }
            // The cache stores entries as System.Delegate. This cast restores the generic delegate
            // type the caller asked for.
            Obj = Creator as DelegateType;       //  Force dynamic typing.

            return (Obj);
        }

        /// <summary>
        /// This is where the Run Time Delegates get created and then stored into memory
        /// for use later on.
        /// </summary>
        /// <typeparam name="DelegateType">The type of delegate to create.  In other words, the function header.</typeparam>
        /// <param name="ObjectType">The type of object in which the delegate will map to</param>
        /// <param name="TypeList">A method signature list of types</param>
        /// <returns>A delegate object to the constructor corresponding to the method signaute and object</returns>
        protected Delegate CreateDelegate<DelegateType>(Type ObjectType, Type[] TypeList)
        {
            Delegate Creator = null;
            ConstructorInfo ObjCreator;

            // Get the constructor that matches the type list
            ObjCreator = ObjectType.GetConstructor(TypeList);
            if (ObjCreator == null)
            {
                throw new ArgumentException(string.Format("CObjectFactoryV1::CreateDelegate - " +
                            "Interface {0} does not contain constructor with the specified arguments.",
                            ObjectType.Name));
            }

            // Create the dynamic memory
            Type[] ParameterTypes = typeof(DelegateType).GetMethod("Invoke").GetParameters().Select(p => p.ParameterType).ToArray();
            DynamicMethod Method = new DynamicMethod("OBJECTCREATION_" + ObjectType.Name, typeof(Object), ParameterTypes,
                                                    ObjectType);

            ILGenerator Code = Method.GetILGenerator();


            // Emit Load Arg
            ParameterInfo[] Parameters = ObjCreator.GetParameters();
            // The arguments are pushed in declaration order so that Newobj receives them in the
            // order the constructor expects. The short forms cover the first four arguments, and
            // Ldarg_S takes an index that fits in a byte.
            for (int Loop = 0; Loop < Parameters.Length; Loop++)
            {
                if (Loop < 4)
                {
                    switch (Loop)
                    {
                        case 0: Code.Emit(OpCodes.Ldarg_0); break;
                        case 1: Code.Emit(OpCodes.Ldarg_1); break;
                        case 2: Code.Emit(OpCodes.Ldarg_2); break;
                        case 3: Code.Emit(OpCodes.Ldarg_3); break;
                    }
                }
                else
                {
                    Code.Emit(OpCodes.Ldarg_S, (byte)Loop);
                }
                if (ParameterTypes[Loop] != Parameters[Loop].ParameterType && ParameterTypes[Loop].IsValueType == false)
                {
                    Code.Emit(OpCodes.Unbox_Any, Parameters[Loop].ParameterType);
                }
            }

            // Emit Construct
            Code.Emit(OpCodes.Newobj, ObjCreator);

            // Emit return
            Code.Emit(OpCodes.Ret);

            // The method's parameter types come from DelegateType, and arguments whose declared
            // type differs from the constructor's are cast above before construction.
            Creator = Method.CreateDelegate(typeof(DelegateType));

            return (Creator);
        }

        /// <summary>
        /// These are the proto-types for the delegates that are utilized in the runtime delegate
        /// code generation.  These methods get used in the template function template form.  A
        /// delegate needs to be created for every kind of parameter list that is utilized in
        /// instantiating a class.
        /// </summary>
        /// <returns>The new object that was created.</returns>
        private delegate Object ObjectCreator0Param();
        /// <summary>
        /// Each arity needs its own delegate shape so that an emitted method can be bound to a
        /// strongly typed signature.
        /// </summary>
        private delegate Object ObjectCreator1Param<P1>(P1 Param1);
        private delegate Object ObjectCreator2Param<P1, P2>(P1 Param1, P2 Param2);
        private delegate Object ObjectCreator3Param<P1, P2, P3>(P1 Param1, P2 Param2, P3 Param3);
        private delegate Object ObjectCreator4Param<P1, P2, P3, P4>(P1 Param1, P2 Param2, P3 Param3, P4 Param4);
        private delegate Object ObjectCreator5Param<P1, P2, P3, P4, P5>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5);
        private delegate Object ObjectCreator6Param<P1, P2, P3, P4, P5, P6>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6);
        private delegate Object ObjectCreator7Param<P1, P2, P3, P4, P5, P6, P7>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7);
        private delegate Object ObjectCreator8Param<P1, P2, P3, P4, P5, P6, P7, P8>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8);
        private delegate Object ObjectCreator9Param<P1, P2, P3, P4, P5, P6, P7, P8, P9>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9);
        private delegate Object ObjectCreator10Param<P1, P2, P3, P4, P5, P6, P7, P8, P9, P10>(P1 Param1, P2 Param2, P3 Param3, P4 Param4, P5 Param5, P6 Param6, P7 Param7, P8 Param8, P9 Param9, P10 Param10);
    }
}
