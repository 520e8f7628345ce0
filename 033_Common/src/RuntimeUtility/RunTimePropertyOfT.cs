// This needs to be a class instead of a struct, because the Delegates may not 
// be valid for construction of the object due to the structure being copied 
// before initialization.
using System;
using System.Reflection;
using System.Reflection.Emit;
using System.Collections;
using System.Collections.Generic;

namespace Common.RuntimeUtility
{
  /// <summary>
  /// Generic helper that reads and writes properties of ObjectType by name, caching one delegate
  /// per property type and per property accessor so reflection lookup is not repeated on each call.
  /// </summary>
  public class RunTimeProperty<ObjectType> where ObjectType:new()
  {
    public delegate object ObjectCreator();

    public static Type ObjectCreatorType = typeof(ObjectCreator);
    /// <summary>
    /// Keyed by property type full name, so all properties of the same type share one generic
    /// helper delegate.
    /// </summary>
    static Hashtable m_SetTypeDelegates = new Hashtable();
    static Hashtable m_GetTypeDelegates = new Hashtable();
    static Dictionary<Type, ObjectCreator> m_ObjectCreationDelegates= new Dictionary<Type,ObjectCreator>();

    private delegate MemberType GetPropertyDelegate<MemberType>(ObjectType obj);
    private delegate void SetPropertyDelegate<MemberType>(ObjectType obj, MemberType Value);

    /// <summary>
    /// Builds a dynamic method that calls the parameterless constructor, caches it per type and
    /// reuses it on later calls; the new() constraint guarantees that constructor exists.
    /// </summary>
    public static ObjectType CreateObject()
    {
      Type ObjType = typeof(ObjectType);
      ObjectCreator Del;
      if (!m_ObjectCreationDelegates.TryGetValue(ObjType, out Del))
      {
        // Owning the dynamic method by ObjType lets the emitted code reach a non-public
        // constructor of that type.
        DynamicMethod Meth = new DynamicMethod("OBJECTCREATION_" + ObjType.Name, typeof(object), null, ObjType);
        ILGenerator Gen = Meth.GetILGenerator();
        Gen.Emit(OpCodes.Newobj, ObjType.GetConstructor(Type.EmptyTypes));
        Gen.Emit(OpCodes.Ret);
        Del = (ObjectCreator)Meth.CreateDelegate(ObjectCreatorType);
        // The cache is a plain Dictionary with no lock, so two threads creating the same type at
        // once can both reach Add and one will throw.
        m_ObjectCreationDelegates.Add(ObjType, Del);
      }
      return (ObjectType)Del();
    }

    /// <summary>
    /// Gets the value of the specified property for the Object
    /// </summary>
    /// <typeparam name="ReturnType">Type the property will be converted into</typeparam>
    /// <param name="MemberName">Name of the property to get</param>
    /// <returns></returns>
    public static ReturnType GetPropertyValue<ReturnType>(ObjectType obj, String MemberName)
    {
      ReturnType Ret;
      Type OType = typeof(ObjectType);
      Delegate PropertyDel = null;
      PropertyInfo PInfo = OType.GetProperty(MemberName, BindingFlags.Public | BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
      MethodInfo GetPropInfo = null;
      // Looked up on every call even when the cached delegate is used; MakeGenericMethod below
      // needs the open generic form.
      MethodInfo MeminfoGenHelper = typeof(MethodHelperObj).GetMethod("GetHelper", BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Public);

      //If the property you are trying to access is a valid property
      if (PInfo != null)
      {
        GetPropInfo = PInfo.GetGetMethod(true);
        //If the property has at least one Get method
        if (GetPropInfo != null)
        {
          //Register a delegate and get it back
          MethodHelperObj.GetMethod Getter;

          if (m_GetTypeDelegates.Contains(PInfo.PropertyType.FullName))
          {
            PropertyDel = (Delegate)m_GetTypeDelegates[PInfo.PropertyType.FullName];
          }
          else
          {
            MeminfoGenHelper = MeminfoGenHelper.MakeGenericMethod(new System.Type[] { PInfo.PropertyType });
            // Binds the closed GetHelper<PropertyType> as a static delegate; false makes a
            // signature mismatch return null instead of throwing.
            PropertyDel = Delegate.CreateDelegate(typeof(MethodHelperObj.GetMethod), MeminfoGenHelper, false);
            if (PropertyDel != null)
            {
              m_GetTypeDelegates.Add(PInfo.PropertyType.FullName, PropertyDel);
            }
          }

          if (PropertyDel == null)
          {
            throw new Exception(String.Format("Failed to create delegate for Property {0} of type {1}.", MemberName, OType.Name));
          }
          Getter = (MethodHelperObj.GetMethod)PropertyDel;
          // Getter caches its own accessor delegate per (object type, accessor name), so different
          // properties of one type get separate delegates.
          Ret = (ReturnType)Getter(obj, GetPropInfo);
        }
        else
        {
          throw new Exception(String.Format("Property {0} of type {1} does not have a get accessor.", MemberName, OType.Name));
        }
      }
      else
      {
        throw new Exception(String.Format("Property {0} of type {1} does not have a get accessor.", MemberName, OType.Name));
      }
      return Ret;
    }

    /// <summary>
    /// Bridges an untyped call to strongly typed open-instance delegates over the property
    /// accessors, one closed generic method per property type.
    /// </summary>
    private class MethodHelperObj
    {
      public delegate void SetMethod(ObjectType obj, MethodInfo PropertyMethod, object Value);
      public delegate object GetMethod(ObjectType obj, MethodInfo PropertyMethod);

      static Hashtable m_SetDelegates = new Hashtable();
      static Hashtable m_GetDelegates = new Hashtable();

      private static void SetHelper<MemberType>(ObjectType obj, MethodInfo PropertyMethod, Object Value)
      {
        // The key pairs the object type with the accessor name, such as "set_Speed", so same-named
        // properties on different object types stay apart.
        KeyValuePair<string, string> Key = new KeyValuePair<String, String>(typeof(ObjectType).FullName, PropertyMethod.Name);
        //Convert the value to the same type as the property in the object
        MemberType Val = (MemberType)Convert.ChangeType(Value, typeof(MemberType));

        //If it has already been registered once - call it
        if (m_SetDelegates.Contains(Key))
        {
          ((SetPropertyDelegate<MemberType>)m_SetDelegates[Key])(obj, Val);
        }
        //Otherwise register it and call it
        else
        {
          // A null target makes an open-instance delegate, so the same delegate serves every
          // instance of ObjectType.
          Delegate PropertyDel = Delegate.CreateDelegate(typeof(SetPropertyDelegate<MemberType>), null, PropertyMethod, false);
          ((SetPropertyDelegate<MemberType>)PropertyDel)(obj, Val);
          //Register it
          m_SetDelegates.Add(Key, (SetPropertyDelegate<MemberType>)PropertyDel);
        }
      }

      private static Object GetHelper<MemberType>(ObjectType obj, MethodInfo PropertyMethod)
      {
        KeyValuePair<string, string> Key = new KeyValuePair<String, String>(typeof(ObjectType).FullName, PropertyMethod.Name);
        GetPropertyDelegate<MemberType> PropertyDel;
        if (m_GetDelegates.Contains(Key))
        {
          //it has already been registered, retrieve the method
          PropertyDel = (GetPropertyDelegate<MemberType>)m_GetDelegates[Key];
        }
        else
        {
          Delegate NewDel = Delegate.CreateDelegate(typeof(GetPropertyDelegate<MemberType>), null, PropertyMethod, false);
          PropertyDel = (GetPropertyDelegate<MemberType>)NewDel;
          m_GetDelegates.Add(Key, PropertyDel);
        }
        return PropertyDel.Invoke(obj);
      }
    }

    /// <summary>
    /// Gets the value of the specified property for the Object
    /// </summary>
    /// <typeparam name="PropertyType">Type of the property in the object</typeparam>
    /// <typeparam name="ReturnType">Type the value will be returned as</typeparam>
    /// <param name="MemberName">Name of the member to get</param>
    /// <param name="ToBase">Value is member base: 2=binary, 8=Octal, 10=decimal, 16=hex</param>
    /// <returns></returns>
    public static ReturnType GetPropertyValue<PropertyType, ReturnType>(ObjectType obj, String MemberName, int ToBase)
    {
      Type OType = typeof(ObjectType);
      Delegate PropertyDil = null;
      ReturnType RetValue;
      PropertyType Val;
      PropertyInfo PInfo = OType.GetProperty(MemberName, BindingFlags.Public | BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
      MethodInfo GetPropInfo = null;

      //If the property you are trying to access is a valid property
      if (PInfo != null)
      {
        GetPropInfo = PInfo.GetGetMethod(true);
        //If the property has at least one Get method
        if (GetPropInfo != null)
        {
          //Register a delegate and get it back
          PropertyDil = Delegate.CreateDelegate(typeof(GetPropertyDelegate<PropertyType>), GetPropInfo, false);
          if (PropertyDil == null)
          {
            throw new Exception(String.Format("Failed to create delegate for Property {0} of type {1}.", MemberName, OType.Name));
          }
          Val = ((GetPropertyDelegate<PropertyType>)PropertyDil)(obj);
          // ConvertValue currently ignores ToBase and always yields default(ReturnType), so this
          // overload returns 0 or null whatever the property holds.
          RetValue = ConvertValue<PropertyType, ReturnType>(Val, ToBase);
        }
        else
        {
          throw new Exception(String.Format("Property {0} of type {1} does not have a get accessor.", MemberName, OType.Name));
        }
      }
      else
      {
        throw new Exception(String.Format("Property {0} of type {1} does not have a get accessor.", MemberName, OType.Name));
      }
      return RetValue;
    }

    /// <summary>
    /// Sets the value in the objects indicated by the name
    /// </summary>
    /// <param name="MemberName"></param>
    /// <param name="Value"></param>
    public static void SetPropertyValue(ObjectType obj, String MemberName, Object Value)
    {
      Type OType = typeof(ObjectType);
      Delegate PropertyDel = null;
      PropertyInfo PInfo = OType.GetProperty(MemberName, BindingFlags.Public | BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
      MethodInfo SetPropInfo = null;
      MethodInfo MeminfoGenHelper = typeof(MethodHelperObj).GetMethod("SetHelper", BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Public);
      Object[] Args = new Object[] { Value };

      //If the property you are trying to access is a valid property
      if (PInfo != null)
      {

        MethodHelperObj.SetMethod Setter;

        // The type-level delegate is found or built before the setter check, so a property with no
        // setter still leaves its type cached here.
        if (m_SetTypeDelegates.Contains(PInfo.PropertyType.FullName))
        {
          PropertyDel = (Delegate)m_SetTypeDelegates[PInfo.PropertyType.FullName];
        }
        else
        {
          MeminfoGenHelper = MeminfoGenHelper.MakeGenericMethod(new System.Type[] { PInfo.PropertyType });
          PropertyDel = Delegate.CreateDelegate(typeof(MethodHelperObj.SetMethod), MeminfoGenHelper, false);
          if (PropertyDel != null)
          {
            m_SetTypeDelegates.Add(PInfo.PropertyType.FullName, PropertyDel);
          }
        }


        if (PropertyDel == null)
        {
          throw new Exception(String.Format("Failed to create delegate for Property {0} of type {1}.", MemberName, OType.Name));
        }
        //If the property has at least one Set method
        SetPropInfo = PInfo.GetSetMethod(true);

        if (SetPropInfo != null)
        {
          Setter = (MethodHelperObj.SetMethod)PropertyDel;
          Setter(obj, SetPropInfo, Value);
        }
        else
        {
          throw new Exception(String.Format("Property {0} of type {1} does not have a get accessor.", MemberName, OType.Name));
        }
      }
      else
      {
        throw new Exception(String.Format("Property {0} of type {1} does not have a Set accessor.", MemberName, OType.Name));
      }
    }

    public static ConvertToType ConvertValue<ConvertFromType, ConvertToType>(ConvertFromType Value, int ToBase)
    {
      ConvertToType ToValue = default(ConvertToType);
      return ToValue;

    }
  }
}
