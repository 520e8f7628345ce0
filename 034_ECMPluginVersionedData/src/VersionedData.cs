/*
 * Defines serializable value holders for version-1 description and item records, plus an in-memory
 * settings store, CSettingsDataManagerV1. The store keeps two separate structures. Single settings
 * are held in a three-level dictionary keyed by instance, namespace and name, where each leaf is a
 * Pair of the current setting object and its change-event handler. List settings are held in
 * nested Hashtables and carry no events. GetSetting, SaveSetting, RegisterForEvent and
 * DeRegisterForEvent all reach their leaf through GetNode, which builds any missing level on the
 * way.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;
using ECMPlugin.Views.Interfaces;
using Common.Logging;
using EDBXLib;
using UnversionedData;

namespace ECMPlugin.VersionedData
{
    /// <summary>
    /// Pairs an integer MID with its description text. Both properties read and write the backing
    /// fields directly, with no checks.
    /// </summary>
    [Serializable]
    public class CMIDDescriptionsV1 : IMIDDescriptionsV1
    {
        private int m_MID;
        private string m_MIDDescription;

        public CMIDDescriptionsV1(int MID, string MIDDescription)
        {
            m_MID = MID;
            m_MIDDescription = MIDDescription;
        }


        #region IMIDDescriptionsV1 Members

        public int MID
        {
            get
            {
                return m_MID;
            }
            set
            {
                m_MID = value;
            }
        }

        public string MIDDescription
        {
            get
            {
                return m_MIDDescription;
            }
            set
            {
                m_MIDDescription = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Holds one item's tag, ID, PID tag and custom string as plain mutable values, with no
    /// validation in the constructor or setters.
    /// </summary>
    [Serializable]
    public class CItemAttributeV1 : IItemAttributeV1
    {
        private UInt32 m_ItemTag;
        private UInt16 m_ItemID;
        private UInt32 m_PIDTag;
        private string m_CustomString;

        public CItemAttributeV1(UInt32 ItemTag, UInt16 ItemID, UInt32 PIDTag, string CustomString)
        {
            m_ItemTag = ItemTag;
            m_ItemID = ItemID;
            m_PIDTag = PIDTag;
            m_CustomString = CustomString;
        }
        #region IItemAttributeV1 Members

        public UInt32 ItemTag
        {
            get
            {
                return m_ItemTag;
            }
            set
            {
                m_ItemTag = value;
            }
        }

        public UInt16 ItemID
        {
            get
            {
                return m_ItemID;
            }
            set
            {
                m_ItemID = value;
            }
        }

        public UInt32 PIDTag
        {
            get
            {
                return m_PIDTag;
            }
            set
            {
                m_PIDTag = value;
            }
        }

        public string CustomString
        {
            get
            {
                return m_CustomString;
            }
            set
            {
                m_CustomString = value;
            }
        }

        #endregion
    }
  

    /// <summary>
    /// A mutable two-slot holder. The parameterless constructor leaves both slots at default(T) and
    /// default(U), and GetNode relies on this: a freshly created node has a null setting and a null
    /// handler.
    /// </summary>
    public class Pair<T, U>
    {
        private T m_First;
        private U m_Second;

        public Pair()
        {
        }

        public Pair(T First, U Second)
        {
            m_First = First;
            m_Second = Second;
        }

        public T First
        {
            get
            { 
                return m_First; 
            }
            set
            {
                m_First = value;
            }
        }

        public U Second
        {
            get
            {
                return m_Second; 
            }
            set 
            { 
                m_Second = value;
            }
        }
    }

    /// <summary>
    /// Wraps a single value so the settings store can hold it behind ISettingsObject&lt;T&gt;.
    /// </summary>
    public class CSettingsObject<T> : ISettingsObject<T>
    {
        private T m_SettingsObject;

        public CSettingsObject(T SettingsObject)
        {
            m_SettingsObject = SettingsObject;
        }
        #region ISettingsObject<T> Members

        /// <summary>
        /// Delegates to the wrapped value, so this throws NullReferenceException if the wrapper was
        /// built around a null reference.
        /// </summary>
        public override string ToString()
        {
            return m_SettingsObject.ToString();
        }
        public T GetInternalObject()
        {
            return m_SettingsObject;
        }
        #endregion
    }

    public class CSettingsDataManagerV1
    {
        /// <summary>
        /// Keyed as instance, then namespace, then name. Each leaf is typed object but actually
        /// holds a Pair&lt;ISettingsObject&lt;T&gt;, EventHandler&lt;...&gt;&gt;, and its T is
        /// fixed by the first GetNode call for that key.
        /// </summary>
        private Dictionary<Int32, Dictionary<string, Dictionary<string, object>>> m_Settings;
        /// <summary>
        /// Keyed as instance, then a namespace Hashtable, then a name Hashtable, whose values are
        /// the List&lt;ISettingsObject&lt;T&gt;&gt; passed to SaveSettings.
        /// </summary>
        private Hashtable m_ListSettings;
        
        public CSettingsDataManagerV1()
        {
            m_Settings = new Dictionary<Int32, Dictionary<string, Dictionary<string, object>>>();
            m_ListSettings = new Hashtable();
        }
        /// <summary>
        /// Returns null when nothing has been saved under this key, because GetNode creates an
        /// empty Pair whose First is null. Even a read therefore leaves a node behind for the key.
        /// </summary>
        public ISettingsObject<T> GetSetting<T>(Int32 Instance, string NameSpace, string Name)
        {
            ISettingsObject<T> myResult = null;
            Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> myNode = GetNode<T>(Instance, NameSpace, Name);
            if (myNode != null)
            {
                myResult = myNode.First;
            }
            return myResult;
        }
        /// <summary>
        /// Stores the new setting in the node first and then raises the node's handler
        /// synchronously, so handlers see the new value through GetSetting as well as through the
        /// event args.
        /// </summary>
        public void SaveSetting<T>(Int32 Instance, string NameSpace, string Name, bool SaveToDataBase,ISettingsObject<T> SettingToSave)
        {
            Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> myNode = GetNode<T>(Instance, NameSpace, Name);
            using (Logger myLog = new Logger("CSettingsDataManagerV1::SaveSetting"))
            {
                if (myNode != null)
                {
                    myNode.First = SettingToSave;
                    // Raises the event only when at least one handler is registered. The multicast
                    // delegate calls handlers in registration order, and if one throws, the later
                    // ones are not called.
                    if (myNode.Second != null)
                    {
                        try
                        {
                            myNode.Second(this, new CSettingsChangeEventArgsV1<T>(SettingToSave.GetInternalObject(), NameSpace, Name));
                        }
                        catch (Exception e)
                        {
                            myLog.LogException(e, LogMessageType.CriticalError);
                            // Rethrows after logging, keeping the stack trace. The new value stays
                            // stored even though notification failed.
                            throw;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Creates an empty table for an unknown instance but never creates the namespace or name
        /// levels, so an unknown key returns null. The cast throws InvalidCastException if the list
        /// was saved with a different T.
        /// </summary>
        public List<ISettingsObject<T>> GetSettings<T>(Int32 Instance, string NameSpace, string Name)
        {
            List<ISettingsObject<T>> myResult = null;
            if (!m_ListSettings.Contains(Instance))
            {
                m_ListSettings.Add(Instance, new Hashtable());
            }
            Hashtable myNamespaceHashTable = (Hashtable)m_ListSettings[Instance];
            if(myNamespaceHashTable.Contains(NameSpace))
            {
                Hashtable myNameHashTable = (Hashtable)myNamespaceHashTable[NameSpace];
                if (myNameHashTable.Contains(Name))
                {
                    myResult = (List<ISettingsObject<T>>)myNameHashTable[Name];
                }
            }
            return myResult;
        }
        /// <summary>
        /// Builds any missing instance and namespace tables, then adds the list or replaces the
        /// existing one. The caller's list object itself is stored, so later changes the caller
        /// makes to it are visible to GetSettings.
        /// </summary>
        public void SaveSettings<T>(Int32 Instance, string NameSpace, string Name, bool SaveToDataBase, List<ISettingsObject<T>> SettingToSave)
        {
            if (!m_ListSettings.Contains(Instance))
            {
                m_ListSettings.Add(Instance, new Hashtable());
            }
            Hashtable myNamespaceHashTable = (Hashtable)m_ListSettings[Instance];
            if (!myNamespaceHashTable.Contains(NameSpace))
            {
                myNamespaceHashTable.Add(NameSpace, new Hashtable());
            }
            Hashtable myNameHashTable = (Hashtable)myNamespaceHashTable[NameSpace];
            if (!myNameHashTable.Contains(Name))
            {
                myNameHashTable.Add(Name, SettingToSave);
                return;
            }
            myNameHashTable[Name] = SettingToSave;
        }
        /// <summary>
        /// Removing before adding makes registration idempotent. If handler h is registered twice,
        /// the first call's removal does nothing and h is added; the second call removes h and adds
        /// it again, so the invocation list holds h once and it fires once per SaveSetting.
        /// </summary>
        public void RegisterForEvent<T>(Int32 Instance, string NameSpace, string Name,EventHandler<CSettingsChangeEventArgsV1<T>> NewEventHandler)
        {
            
            Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> myNode = GetNode<T>(Instance, NameSpace, Name);
            if (myNode != null)
            {
                myNode.Second -= NewEventHandler;
                myNode.Second += NewEventHandler;
            }
        }

        /// <summary>
        /// Removes one occurrence of the handler, and does nothing if it was never registered. Like
        /// every GetNode caller, it creates the node if the key is new.
        /// </summary>
        public void DeRegisterForEvent<T>(Int32 Instance, string NameSpace, string Name, EventHandler<CSettingsChangeEventArgsV1<T>> NewEventHandler)
        {
            Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> myNode = GetNode<T>(Instance, NameSpace, Name);
            if (myNode != null)
            {
                myNode.Second -= NewEventHandler;
            }
        }

        /// <summary>
        /// A fixed instance key of -1 that callers can pass as Instance instead of a per-instance
        /// ID.
        /// </summary>
        public static Int32 GlobalInstanceID
        {
            get
            {
                return -1;
            }
        }

        #region HelperMethods
        /// <summary>
        /// Creates each missing level, so it never returns null for a new key, and the null checks
        /// in callers always pass. The cast ties a key to one T. For example,
        /// GetSetting&lt;int&gt;(0, "A", "B") followed by GetSetting&lt;string&gt;(0, "A", "B")
        /// throws InvalidCastException on the second call, because the stored Pair has the int type
        /// arguments.
        /// </summary>
        private Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> GetNode<T>(Int32 Instance, string NameSpace, string Name)
        {
            Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>> myResult = null;
            if (!m_Settings.ContainsKey(Instance))
            {
                m_Settings.Add(Instance, new Dictionary<string, Dictionary<string, object>>());
            }
            Dictionary<string, Dictionary<string, object>> myInstanceCollection = m_Settings[Instance];
            if (!myInstanceCollection.ContainsKey(NameSpace))
            {
                myInstanceCollection.Add(NameSpace, new Dictionary<string, object>());
            }
            Dictionary<string,object> myNameSpaceCollection = myInstanceCollection[NameSpace];
            if (!myNameSpaceCollection.ContainsKey(Name))
            {
                myNameSpaceCollection.Add(Name, new Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>>());
            }
            myResult = (Pair<ISettingsObject<T>, EventHandler<CSettingsChangeEventArgsV1<T>>>)myNameSpaceCollection[Name];

            return myResult; ;
        }

        #endregion
    }


    /// <summary>
    /// Holds an aftermarket ID, an SPN number and its description text as plain mutable values.
    /// </summary>
    [Serializable]
    public class CSPNDescriptionsV1 : ISPNDescriptionsV1
    {
        private short m_AftermarketID;
        private int m_SPN;
        private string m_SPNDescription;

        public  CSPNDescriptionsV1(short AftermarketID, int SPN, string SPNDescription)
        {
            m_AftermarketID = AftermarketID;
            m_SPN = SPN;
            m_SPNDescription = SPNDescription;
        }
        #region ISPNDescriptionsV1 Members

        public short AftermarketID
        {
            get
            {
                return m_AftermarketID;
            }
            set
            {
                m_AftermarketID = value;
            }
        }

        public int SPN
        {
            get
            {
                return m_SPN;
            }
            set
            {
                m_SPN = value;
            }
        }

        public string SPNDescription
        {
            get
            {
                return m_SPNDescription;
            }
            set
            {
                m_SPNDescription = value;
            }
        }

        #endregion
    }

    /// <summary>
    /// Pairs an unsigned PID tag with its description text. The setters allow both to be changed
    /// after construction.
    /// </summary>
    [Serializable]
    public class CPIDDescriptionV1 : IPIDDescriptionV1
    {
        private UInt32 m_PIDTag;
        private string m_Description;

        public CPIDDescriptionV1(UInt32 PIDTag, string Description)
        {
            m_PIDTag = PIDTag;
            m_Description = Description;
        }

        #region IPIDDescriptionV1 Members

        public UInt32 PIDTag
        {
            get
            {
                return m_PIDTag;
            }
            set
            {
                m_PIDTag = value;
            }
        }

        public string Description
        {
            get
            {
                return m_Description;
            }
            set
            {
                m_Description = value;
            }
        }

        #endregion
    }
    

    /// <summary>
    /// Holds one feature-group row, made up of the feature tag and ID, step number, item tag, ECM
    /// type and order tag. All six values are stored as given, with no range checks.
    /// </summary>
    [Serializable]
    public class CFeatureGroupItemsV1 : IFeatureGroupItemsV1
    {
        private string m_FeatureTag;
        private Int16 m_FeatureID;
        private Int16 m_StepNumber;
        private UInt32 m_ItemTag;
        private Int16 m_ECMType;
        private Int16 m_OrderTag;

        public CFeatureGroupItemsV1(string FeatureTag, Int16 FeatureID, Int16 StepNumber, UInt32 ItemTag, Int16 ECMType, Int16 OrderTag)
        {
            m_FeatureTag = FeatureTag;
            m_FeatureID = FeatureID;
            m_StepNumber = StepNumber;
            m_ItemTag = ItemTag;
            m_ECMType = ECMType;
            m_OrderTag = OrderTag;
        }
        #region IFeatureGroupItemsV1 Members

        public string FeatureTag
        {
            get
            {
                return m_FeatureTag;
            }
            set
            {
                m_FeatureTag = value;
            }
        }

        public Int16 FeatureID
        {
            get
            {
                return m_FeatureID;
            }
            set
            {
                m_FeatureID = value;
            }
        }

        public Int16 StepNumber
        {
            get
            {
                return m_StepNumber;
            }
            set
            {
                m_StepNumber = value;
            }
        }

        public UInt32 ItemTag
        {
            get
            {
                return m_ItemTag;
            }
            set
            {
                m_ItemTag = value;
            }
        }

        public Int16 ECMType
        {
            get
            {
                return m_ECMType;
            }
            set
            {
                m_ECMType = value;
            }
        }

        public Int16 OrderTag
        {
            get
            {
                return m_OrderTag;
            }
            set
            {
                m_OrderTag = value;
            }
        }

        #endregion
    }
}
