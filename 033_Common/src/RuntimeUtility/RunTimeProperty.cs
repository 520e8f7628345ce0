/*
 * Sets properties from strings and creates objects through small methods emitted at run time, each
 * built once per key and then served from a static cache. The static constructor fills the Parse
 * lookup before any member runs, so SetPropertyValue can convert text for the listed primitive
 * types. CreateObject builds one constructor-calling delegate per type. Both SetPropertyValue
 * overloads build a setter per object type and member name in one shared cache, so a setter built
 * by either overload is reused by the other.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using System.Reflection.Emit;

namespace Common.RuntimeUtility
{
    public class RunTimeProperty
    {
        public delegate object ObjectCreator();
        private delegate void SetPropertyDelegate<ObjectType>(ObjectType obj, string Value);
        /// <summary>
        /// Maps each supported value type to its static Parse(string) method; a value-type property
        /// missing here makes the indexer throw KeyNotFoundException while its setter is built, and
        /// the setter's catch absorbs it.
        /// </summary>
        private static Dictionary<Type, MethodInfo> m_TypeConversions = null;
        /// <summary>
        /// Setter cache keyed by the object type and member name.
        /// </summary>
        private static Dictionary<KeyValuePair<Type, string>, Delegate> m_SetTypeDelegates = null;
        /// <summary>
        /// Holds one emitted constructor delegate per requested type, created on first use by
        /// CreateObject.
        /// </summary>
        private static Dictionary<Type, ObjectCreator> m_ObjectCreationDelegates = null;
        public static Type ObjectCreatorType;
        private static Type TypeOfObject;
        static RunTimeProperty()
        {
            ObjectCreatorType = typeof(ObjectCreator);
            TypeOfObject = typeof(object);
            m_ObjectCreationDelegates = new Dictionary<Type, ObjectCreator>();
            m_SetTypeDelegates = new Dictionary<KeyValuePair<Type, string>, Delegate>();
            m_TypeConversions = new Dictionary<Type, MethodInfo>();
            InitTypes();
        }
        /// <summary>
        /// Covers sbyte through ulong, char, bool, double and float; decimal and other value types
        /// get no entry.
        /// </summary>
        private static void InitTypes()
        {
            m_TypeConversions.Add(typeof(sbyte), typeof(sbyte).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(byte), typeof(byte).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(char), typeof(char).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(short), typeof(short).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(ushort), typeof(ushort).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(int), typeof(int).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(uint), typeof(uint).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(long), typeof(long).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(ulong), typeof(ulong).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(bool), typeof(bool).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(double), typeof(double).GetMethod("Parse", new Type[] { typeof(string) }));
            m_TypeConversions.Add(typeof(float), typeof(float).GetMethod("Parse", new Type[] { typeof(string) }));
        }
        /// <summary>
        /// On the first call for a type, builds a dynamic method that runs newobj on the public
        /// parameterless constructor and returns the result as object. Later calls reuse the cached
        /// delegate and only pay for the cast to ObjectType.
        /// </summary>
        public static ObjectType CreateObject<ObjectType>()
        {
            Type ObjType = typeof(ObjectType);
            ObjectCreator CreatorDelegate;
            if (!m_ObjectCreationDelegates.TryGetValue(ObjType, out CreatorDelegate))
            {   // Create the delegate if it doesnt exist.
                DynamicMethod method = new DynamicMethod("OBJECTCREATION_" + ObjType.Name, typeof(object), null, ObjType);
                ILGenerator il = method.GetILGenerator();
                il.Emit(OpCodes.Newobj, ObjType.GetConstructor(new Type[] { }));
                il.Emit(OpCodes.Ret);
                CreatorDelegate = (ObjectCreator)method.CreateDelegate(ObjectCreatorType);
                m_ObjectCreationDelegates.Add(ObjType, CreatorDelegate);
            }
            return ((ObjectType)CreatorDelegate());
        }

        /// <summary>
        /// Converts Value with the property type's Parse when that type is a value type, passes it
        /// as is otherwise, then calls the public set accessor through a cached delegate. Any
        /// failure, whether building the setter, parsing or inside the setter, is caught and leaves
        /// the object unchanged without notice. A failed build adds nothing to the cache, so the
        /// next call tries again.
        /// </summary>
        public static void SetPropertyValue<ObjectType, ValueType>(ObjectType obj, PropertyInfo PropertyClass, string MemberName, string Value)
        {
            try
            {
                KeyValuePair<Type, string> MemberKey = new KeyValuePair<Type, string>(typeof(ObjectType), MemberName);
                Delegate SetDelegate;
                // Once a key is cached, PropertyClass is no longer read, so the setter is chosen
                // by type and member name alone.
                if (!m_SetTypeDelegates.TryGetValue(MemberKey, out SetDelegate))
                {
                    MethodInfo SetMethod = PropertyClass.GetSetMethod();
                    DynamicMethod method = new DynamicMethod("SETTER", typeof(void), new Type[] { PropertyClass.DeclaringType, typeof(string) }, PropertyClass.DeclaringType);
                    ILGenerator il = method.GetILGenerator();
                    il.Emit(OpCodes.Ldarg_0);   // Object
                    il.Emit(OpCodes.Ldarg_1);   // Value
                    // Value types go through the Parse lookup first; for an int property, "42"
                    // becomes 42 before the setter call.
                    if (PropertyClass.PropertyType.IsValueType)
                        il.EmitCall(OpCodes.Call, m_TypeConversions[PropertyClass.PropertyType], null);
                    il.EmitCall(OpCodes.Callvirt, SetMethod, null);
                    il.Emit(OpCodes.Ret);
                    // The key holds ObjectType, so the cached delegate always matches the cast
                    // below.
                    SetDelegate = method.CreateDelegate(typeof(SetPropertyDelegate<ObjectType>));
                    m_SetTypeDelegates.Add(MemberKey, SetDelegate);
                }
                ((SetPropertyDelegate<ObjectType>)SetDelegate)(obj, Value);
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Builds the same emitted setter as the overload above, but looks the property up by name
        /// with GetProperty on every call, even when the setter is already cached. A name with no
        /// public property fails while the setter is built, and the catch swallows it.
        /// </summary>
        public static void SetPropertyValue<ObjectType, ValueType>(ObjectType obj, string MemberName, string Value)
        {
            try
            {
                Type ClassType = typeof(ObjectType);
                KeyValuePair<Type, string> MemberKey = new KeyValuePair<Type, string>(ClassType, MemberName);
                Delegate SetDelegate;
                PropertyInfo PropertyClass = ClassType.GetProperty(MemberName);
                if (!m_SetTypeDelegates.TryGetValue(MemberKey, out SetDelegate))
                {
                    MethodInfo SetMethod = PropertyClass.GetSetMethod();
                    DynamicMethod method = new DynamicMethod("SETTER", typeof(void), new Type[] { ClassType, typeof(string) }, PropertyClass.DeclaringType);
                    ILGenerator il = method.GetILGenerator();
                    il.Emit(OpCodes.Ldarg_0);   // Object
                    il.Emit(OpCodes.Ldarg_1);   // Value
                    if (PropertyClass.PropertyType.IsValueType)
                        il.EmitCall(OpCodes.Call, m_TypeConversions[PropertyClass.PropertyType], null);
                    il.EmitCall(OpCodes.Callvirt, SetMethod, null);
                    il.Emit(OpCodes.Ret);
                    SetDelegate = method.CreateDelegate(typeof(SetPropertyDelegate<ObjectType>));
                    m_SetTypeDelegates.Add(MemberKey, SetDelegate);
                }
                ((SetPropertyDelegate<ObjectType>)SetDelegate)(obj, Value);
            }
            catch (Exception)
            {
            }
        }
    }
}
