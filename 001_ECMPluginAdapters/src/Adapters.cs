/*
 * Wraps the plugin-facing data objects and the plugin host in adapters that forward every property
 * and method call to one inner object. The data objects covered are SPN and FMI descriptions, test
 * step commands, feature group items, qualified data, and data-link messages with their ATA, CDL
 * and J1939 forms. Each data adapter's constructor passes its argument through a static
 * ConvertAdapterViewToSourceView, which strips a wrapper of that same adapter type. Wrapping an
 * adapter therefore stores the adapter's inner object rather than nesting two layers. The data
 * adapters are [Serializable], while the two host adapters derive from MarshalByRefObject and are
 * reached by proxy across AppDomains. Messages and factories that pass through a host adapter are
 * wrapped in fresh adapters on the way.
 */
using System;
using System.Collections.Generic;

namespace ECMPlugin.Adapters
{
    #region SPNDescriptions Adapter

    /// <summary>
    /// Forwards the three SPN properties to m_SPNDescriptions. Every get and set goes straight to
    /// the inner object, so a value written through the adapter is read back from the inner object
    /// and not cached here.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterSPNDescriptionsV1InterfaceToV1Interface: Views.Interfaces.ISPNDescriptionsV1
    {
        /// <summary>
        /// Set only by the constructor after unwrapping, so it never holds an instance of this same
        /// adapter class. A null argument is stored as null, and any later property access then
        /// throws NullReferenceException.
        /// </summary>
        Views.Interfaces.ISPNDescriptionsV1 m_SPNDescriptions;

        public CAdapterSPNDescriptionsV1InterfaceToV1Interface(Views.Interfaces.ISPNDescriptionsV1 SPNDescriptions)
        {
            // Example: new CAdapterSPNDescriptionsV1InterfaceToV1Interface(new
            // CAdapterSPNDescriptionsV1InterfaceToV1Interface(source)) stores source itself, so
            // calls go through one adapter, not two.
            m_SPNDescriptions = ConvertAdapterViewToSourceView(SPNDescriptions);
        }

#region ISPNDescriptionsV1 Members
        public short AftermarketID
        {
            get
            {
                return m_SPNDescriptions.AftermarketID;
            }
            set
            {
                m_SPNDescriptions.AftermarketID = value;
            }
        }

        public int SPN
        {
            get
            {
                return m_SPNDescriptions.SPN;
            }
            set
            {
                m_SPNDescriptions.SPN = value;
            }
        }

        public string SPNDescription
        {
            get
            {
                return m_SPNDescriptions.SPNDescription;
            }
            set
            {
                m_SPNDescriptions.SPNDescription = value;
            }
        }

        #endregion

        /// <summary>
        /// The 'as' cast yields null for anything that is not this exact adapter type or a subclass
        /// of it, and the argument is then returned unchanged. Null input also comes back as null.
        /// Only one layer is removed, which is enough because no instance built by the constructor
        /// holds another instance of this class.
        /// </summary>
        internal static Views.Interfaces.ISPNDescriptionsV1 ConvertAdapterViewToSourceView(Views.Interfaces.ISPNDescriptionsV1 SPNDescriptions)
        {
            CAdapterSPNDescriptionsV1InterfaceToV1Interface SourceView = SPNDescriptions as CAdapterSPNDescriptionsV1InterfaceToV1Interface;
            Views.Interfaces.ISPNDescriptionsV1 AdapterView = SPNDescriptions;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_SPNDescriptions;
            }
            return AdapterView;
        }
    }

    #endregion

    #region TestStepCommand Adapter

    /// <summary>
    /// Same forwarding pattern for test step commands. Commands returns whatever dictionary the
    /// inner object returns, and its IByteDataV1 values are not wrapped in adapters on the way out
    /// or on the way in.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterTestStepCommandV1InterfaceToV1Interface: Views.Interfaces.ITestStepCommandV1
    {
        Views.Interfaces.ITestStepCommandV1 m_TestStepCommand;

        public CAdapterTestStepCommandV1InterfaceToV1Interface(Views.Interfaces.ITestStepCommandV1 TestStepCommand)
        {
            m_TestStepCommand = ConvertAdapterViewToSourceView(TestStepCommand);
        }

        #region ITestStepCommandV1 Members

        public int StepNumber
        {
            get
            {
                return m_TestStepCommand.StepNumber;
            }
            set
            {
                m_TestStepCommand.StepNumber = value;
            }
        }

        public int State
        {
            get
            {
                return m_TestStepCommand.State;
            }
            set
            {
                m_TestStepCommand.State = value;
            }
        }

        public Dictionary<Views.Enums.TESTCOMMAND, Views.Interfaces.IByteDataV1> Commands
        {
            get
            {
                return m_TestStepCommand.Commands;
            }
            set
            {
                m_TestStepCommand.Commands = value;
            }
        }

        #endregion

        /// <summary>
        /// Unwraps one layer of this adapter type, exactly like the SPN version. Any other
        /// implementation of ITestStepCommandV1 passes through untouched.
        /// </summary>
        internal static Views.Interfaces.ITestStepCommandV1 ConvertAdapterViewToSourceView(Views.Interfaces.ITestStepCommandV1 TestStepCommand)
        {
            CAdapterTestStepCommandV1InterfaceToV1Interface SourceView = TestStepCommand as CAdapterTestStepCommandV1InterfaceToV1Interface;
            Views.Interfaces.ITestStepCommandV1 AdapterView = TestStepCommand;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_TestStepCommand;
            }
            return AdapterView;
        }
    }

    #endregion

    #region Host Adapters

    /// <summary>
    /// Exposes a CHostViewV1 as IPluginHostV1. Deriving from MarshalByRefObject means a plugin in
    /// another AppDomain calls this object through a proxy instead of receiving a serialized copy.
    /// </summary>
    [Adapter]
    public class CAdapterHostV1ViewToV1Interface: MarshalByRefObject, Views.Interfaces.IPluginHostV1
    {
        Views.CHostViewV1 m_HostView;

        /// <summary>
        /// A null lease from InitializeLifetimeService gives the remoting object an unlimited
        /// lifetime, so a plugin's proxy does not stop working after sitting idle past the default
        /// lease time.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public CAdapterHostV1ViewToV1Interface(Views.CHostViewV1 Host)
        {
            m_HostView = Host;
        }

        #region IPluginHostV1 Members

        /// <summary>
        /// The message is wrapped in the base data-link adapter before it reaches the host view. If
        /// it already is that adapter, the constructor unwraps it, so the host always receives
        /// exactly one wrapper layer. The wrapper implements only IDataLinkMessageV1, so casting it
        /// to IATAMessageV1, ICDLMessageV1 or IJ1939MessageV1 yields null.
        /// </summary>
        public void Response(Views.Interfaces.IDataLinkMessageV1 MessageToRespond)
        {
            m_HostView.Response(new CAdapterDataLinkMessageV1InterfaceToV1Interface(MessageToRespond));
        }

        /// <summary>
        /// Builds a new factory adapter on every call with nothing cached, so two calls return two
        /// distinct wrapper objects around whatever the host view returns.
        /// </summary>
        public Views.Interfaces.IObjectFactoryV1 GetObjectFactory()
        {
            return new CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface(m_HostView.GetObjectFactory());
        }

        #endregion
    }

    /// <summary>
    /// Same behaviour as the view-based host adapter, but it wraps any IPluginHostV1. It has no
    /// unwrapping step, so wrapping one host adapter in another nests them. Message wrappers still
    /// collapse to a single layer because their constructor unwraps.
    /// </summary>
    [Adapter]
    public class CAdapterHostV1InterfaceToV1Interface: MarshalByRefObject, Views.Interfaces.IPluginHostV1
    {
        Views.Interfaces.IPluginHostV1 m_HostView;

        /// <summary>
        /// Unlimited lease for the same reason as the view-based host adapter, so remote callers
        /// keep a working proxy.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        public CAdapterHostV1InterfaceToV1Interface(Views.Interfaces.IPluginHostV1 Host)
        {
            m_HostView = Host;
        }

        #region IPluginHostV1 Members

        public void Response(Views.Interfaces.IDataLinkMessageV1 MessageToRespond)
        {
            m_HostView.Response(new CAdapterDataLinkMessageV1InterfaceToV1Interface(MessageToRespond));
        }

        public Views.Interfaces.IObjectFactoryV1 GetObjectFactory()
        {
            return new CAdapterObjectFactoryInterfaceV1InterfaceToV1Interface(m_HostView.GetObjectFactory());
        }

        #endregion
    }

    #endregion

    #region FMIDescriptions Adapter

    /// <summary>
    /// Forwards the FMI description properties and the two Copy overloads to m_FMIDescriptions,
    /// unwrapping its own type on the way in just as the other data adapters do.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterFMIDescriptionsV1InterfaceToV1Interface: Views.Interfaces.IFMIDescriptionsV1
    {
        Views.Interfaces.IFMIDescriptionsV1 m_FMIDescriptions;

        public CAdapterFMIDescriptionsV1InterfaceToV1Interface(Views.Interfaces.IFMIDescriptionsV1 FMIDescriptions)
        {
            m_FMIDescriptions = ConvertAdapterViewToSourceView(FMIDescriptions);
        }

#region IFMIDescriptionsV1 Members		
        public short AftermarketID
        {
            get
            {
                return m_FMIDescriptions.AftermarketID;
            }
            set
            {
                m_FMIDescriptions.AftermarketID = value;
            }
        }

        public byte FMI
        {
            get
            {
                return m_FMIDescriptions.FMI;
            }
            set
            {
                m_FMIDescriptions.FMI = value;
            }
        }

        public string FMIDescription
        {
            get
            {
                return m_FMIDescriptions.FMIDescription;
            }
            set
            {
                m_FMIDescriptions.FMIDescription = value;
            }
        }

        #endregion

        internal static Views.Interfaces.IFMIDescriptionsV1 ConvertAdapterViewToSourceView(Views.Interfaces.IFMIDescriptionsV1 FMIDescriptions)
        {
            CAdapterFMIDescriptionsV1InterfaceToV1Interface SourceView = FMIDescriptions as CAdapterFMIDescriptionsV1InterfaceToV1Interface;
            Views.Interfaces.IFMIDescriptionsV1 AdapterView = FMIDescriptions;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_FMIDescriptions;
            }
            return AdapterView;
        }

#region IFMIDescriptionsV1 Members


        /// <summary>
        /// The object produced by the inner Copy is handed to the caller as it is, neither wrapped
        /// nor unwrapped.
        /// </summary>
        public void Copy(out Views.Interfaces.IFMIDescriptionsV1 ToCopy)
        {
            m_FMIDescriptions.Copy(out ToCopy);
        }

        /// <summary>
        /// The argument is unwrapped first, so when the caller passes an FMI adapter the inner
        /// object copies from that adapter's source object rather than from the wrapper.
        /// </summary>
        public void Copy(Views.Interfaces.IFMIDescriptionsV1 ToCopy)
        {
            m_FMIDescriptions.Copy(ConvertAdapterViewToSourceView(ToCopy));
        }

        #endregion
    }

    #endregion

    #region FeatureGroupItems Adapter

    /// <summary>
    /// Marker attribute with no members, applied to every adapter class here. AttributeUsage
    /// restricts it to classes and structs, and its defaults allow it once per type and let
    /// subclasses inherit it.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class|AttributeTargets.Struct)]
    public class Adapter: Attribute { }

    /// <summary>
    /// Forwards the six feature group item properties to m_FeatureGroupItems with no conversion.
    /// Values such as FeatureID, StepNumber and ItemTag keep the inner object's types and ranges.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterFeatureGroupItemsV1InterfaceToV1Interface: Views.Interfaces.IFeatureGroupItemsV1
    {
        Views.Interfaces.IFeatureGroupItemsV1 m_FeatureGroupItems;

        public CAdapterFeatureGroupItemsV1InterfaceToV1Interface(Views.Interfaces.IFeatureGroupItemsV1 FeatureGroupItems)
        {
            m_FeatureGroupItems = ConvertAdapterViewToSourceView(FeatureGroupItems);
        }

#region IFeatureGroupItemsV1 Members
		
        public string FeatureTag
        {
            get
            {
                return m_FeatureGroupItems.FeatureTag;
            }
            set
            {
                m_FeatureGroupItems.FeatureTag = value;
            }
        }

        public short FeatureID
        {
            get
            {
                return m_FeatureGroupItems.FeatureID;
            }
            set
            {
                m_FeatureGroupItems.FeatureID = value;
            }
        }

        public short StepNumber
        {
            get
            {
                return m_FeatureGroupItems.StepNumber;
            }
            set
            {
                m_FeatureGroupItems.StepNumber = value;
            }
        }

        public uint ItemTag
        {
            get
            {
                return m_FeatureGroupItems.ItemTag;
            }
            set
            {
                m_FeatureGroupItems.ItemTag = value;
            }
        }

        public short ECMType
        {
            get
            {
                return m_FeatureGroupItems.ECMType;
            }
            set
            {
                m_FeatureGroupItems.ECMType = value;
            }
        }

        public short OrderTag
        {
            get
            {
                return m_FeatureGroupItems.OrderTag;
            }
            set
            {
                m_FeatureGroupItems.OrderTag = value;
            }
        }

        #endregion

        /// <summary>
        /// Removes one layer of this adapter type; every other IFeatureGroupItemsV1 is returned
        /// unchanged.
        /// </summary>
        internal static Views.Interfaces.IFeatureGroupItemsV1 ConvertAdapterViewToSourceView(Views.Interfaces.IFeatureGroupItemsV1 FeatureGroupItems)
        {
            CAdapterFeatureGroupItemsV1InterfaceToV1Interface SourceView = FeatureGroupItems as CAdapterFeatureGroupItemsV1InterfaceToV1Interface;
            Views.Interfaces.IFeatureGroupItemsV1 AdapterView = FeatureGroupItems;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_FeatureGroupItems;
            }
            return AdapterView;
        }
    }

    #endregion

    #region DataLinkMessage Adapter

    /// <summary>
    /// Base adapter for data-link messages, with the ATA, CDL and J1939 adapters deriving from it.
    /// Most members forward directly. The PID list methods wrap each element, and
    /// CreateResponseMessage wraps its result.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterDataLinkMessageV1InterfaceToV1Interface: Views.Interfaces.IDataLinkMessageV1
    {
        /// <summary>
        /// Protected field, set by this constructor even when a derived adapter is built, because
        /// each derived constructor passes the same message to base(...).
        /// </summary>
        protected Views.Interfaces.IDataLinkMessageV1 m_DataLinkMessage;
        public CAdapterDataLinkMessageV1InterfaceToV1Interface(Views.Interfaces.IDataLinkMessageV1 DataLinkMessage)
        {
            m_DataLinkMessage = ConvertAdapterViewToSourceView(DataLinkMessage);
        }

        #region IDataLinkMessageV1 Members

        #region VersionedDataInterfaceV1<IDataLinkMessageV1> Members

        /// <summary>
        /// Passes the inner object's copy straight to the caller without adding or removing any
        /// wrapper.
        /// </summary>
        public void Copy(out Views.Interfaces.IDataLinkMessageV1 Message)
        {
            m_DataLinkMessage.Copy(out Message);
        }

        /// <summary>
        /// Unwraps the argument so the inner message copies from the underlying object whenever it
        /// is handed a data-link adapter, including the ATA, CDL and J1939 subclasses.
        /// </summary>
        public void Copy(Views.Interfaces.IDataLinkMessageV1 Message)
        {
            m_DataLinkMessage.Copy(ConvertAdapterViewToSourceView(Message));
        }

        #endregion

        #region More Members

        public bool IsReadRequest
        {
            get
            {
                return m_DataLinkMessage.IsReadRequest;
            }
        }

        public bool IsWriteRequest
        {
            get
            {
                return m_DataLinkMessage.IsWriteRequest;
            }
        }

        public bool IsEncryptedRequest
        {
            get
            {
                return m_DataLinkMessage.IsEncryptedRequest;
            }
        }

        public byte SourceAddress
        {
            get
            {
                return m_DataLinkMessage.SourceAddress;
            }
            set
            {
                m_DataLinkMessage.SourceAddress = value;
            }
        }

        public byte DestinationAddress
        {
            get
            {
                return m_DataLinkMessage.DestinationAddress;
            }
            set
            {
                m_DataLinkMessage.DestinationAddress = value;
            }
        }

        public int SourceIndex
        {
            get
            {
                return m_DataLinkMessage.SourceIndex;
            }
        }

        public int DestinationIndex
        {
            get
            {
                return m_DataLinkMessage.DestinationIndex;
            }
        }

        public bool IsProprietary
        {
            get
            {
                return m_DataLinkMessage.IsProprietary;
            }
        }

        public int Count
        {
            get
            {
                return m_DataLinkMessage.Count;
            }
        }

        /// <summary>
        /// Returned as the inner message gives it, unlike GetPIDDataList, which wraps each element.
        /// </summary>
        public Views.Interfaces.IPIDBaseV1 PIDData
        {
            get
            {
                return m_DataLinkMessage.PIDData;
            }
        }

        public ulong PID
        {
            get
            {
                return m_DataLinkMessage.PID;
            }
            set
            {
                m_DataLinkMessage.PID = value;
            }
        }

        /// <summary>
        /// Builds a new list on each call, wrapping every element in a PID adapter. An empty inner
        /// list gives an empty result, and adding to or removing from the returned list does not
        /// change the inner message.
        /// </summary>
        public List<Views.Interfaces.IPIDBaseV1> GetPIDDataList()
        {
            List<Views.Interfaces.IPIDBaseV1> PIDDataAdapterList = new List<Views.Interfaces.IPIDBaseV1>();
            foreach (Views.Interfaces.IPIDBaseV1 PID in m_DataLinkMessage.GetPIDDataList())
            {
                PIDDataAdapterList.Add(new CAdapterPIDV1InterfaceToV1Interface(PID));
            }

            return PIDDataAdapterList;
        }

        /// <summary>
        /// Wraps each incoming element before handing the list over. Example: three PIDs give a
        /// three-element list of three new PID adapters. The capacity is taken from PIDData.Count,
        /// so a null list throws before anything reaches the inner message.
        /// </summary>
        public void SetPIDDataList(List<Views.Interfaces.IPIDBaseV1> PIDData)
        {
            List<Views.Interfaces.IPIDBaseV1> PIDDataSourceList = new List<Views.Interfaces.IPIDBaseV1>(PIDData.Count);
            foreach (Views.Interfaces.IPIDBaseV1 PID in PIDData)
            {
                PIDDataSourceList.Add(new CAdapterPIDV1InterfaceToV1Interface(PID));
            }
            m_DataLinkMessage.SetPIDDataList(PIDDataSourceList);
        }

        /// <summary>
        /// Read and written on the inner message, so marking the adapter as processed marks the
        /// underlying message too.
        /// </summary>
        public bool HasBeenProcessed
        {
            get
            {
                return m_DataLinkMessage.HasBeenProcessed;
            }
            set
            {
                m_DataLinkMessage.HasBeenProcessed = value;
            }

        }

        /// <summary>
        /// The response is wrapped in the base adapter, so callers get the IDataLinkMessageV1
        /// members only, whatever protocol interface the inner response implements.
        /// </summary>
        public Views.Interfaces.IDataLinkMessageV1 CreateResponseMessage()
        {
            return new CAdapterDataLinkMessageV1InterfaceToV1Interface(m_DataLinkMessage.CreateResponseMessage());
        }

        /// <summary>
        /// Returns the byte array the inner message produces, without wrapping or converting it.
        /// </summary>
        public byte[] ToArray()
        {
            return m_DataLinkMessage.ToArray();
        }

        public Views.Enums.DATALINK DataLink
        {
            get
            {
                return m_DataLinkMessage.DataLink;
            }
        }

        public Views.Interfaces.IByteDataV1 RawData
        {
            get
            {
                return m_DataLinkMessage.RawData;
            }
        }

        #endregion

        #endregion

        /// <summary>
        /// Unwraps one layer. Because the 'as' cast also matches the ATA, CDL and J1939 subclasses,
        /// wrapping one of those yields its m_DataLinkMessage.
        /// </summary>
        internal static Views.Interfaces.IDataLinkMessageV1 ConvertAdapterViewToSourceView(Views.Interfaces.IDataLinkMessageV1 DataLinkMessage)
        {
            CAdapterDataLinkMessageV1InterfaceToV1Interface SourceView = DataLinkMessage as CAdapterDataLinkMessageV1InterfaceToV1Interface;
            Views.Interfaces.IDataLinkMessageV1 AdapterView = DataLinkMessage;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_DataLinkMessage;
            }
            return AdapterView;
        }

    }

    /// <summary>
    /// ATA adapter that keeps two references to the same unwrapped message: the base stores it as
    /// IDataLinkMessageV1, and this class stores it as IATAMessageV1 for CommandCode and Key.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterATADataLinkMessageV1InterfaceToV1Interface: CAdapterDataLinkMessageV1InterfaceToV1Interface, Views.Interfaces.IATAMessageV1
    {
        Views.Interfaces.IATAMessageV1 m_ATAMessage;
        public CAdapterATADataLinkMessageV1InterfaceToV1Interface(Views.Interfaces.IATAMessageV1 ATAMessage)
            : base(ATAMessage)
        {
            // Overload resolution picks this class's IATAMessageV1 overload over the base one. An
            // ATA adapter argument therefore yields its m_ATAMessage, the same object the base
            // constructor stored in m_DataLinkMessage.
            m_ATAMessage = ConvertAdapterViewToSourceView(ATAMessage) as Views.Interfaces.IATAMessageV1;
        }

        #region IATADataLinkMessageV1 Members

        public Views.ATACommandCodes.CommandCodes CommandCode
        {
            get
            {
                return m_ATAMessage.CommandCode;
            }
        }

        public byte Key
        {
            get
            {
                return m_ATAMessage.Key;
            }
        }
        #endregion

        /// <summary>
        /// Matches only the ATA adapter type; any other IATAMessageV1 is returned unchanged.
        /// </summary>
        internal static Views.Interfaces.IATAMessageV1 ConvertAdapterViewToSourceView(Views.Interfaces.IATAMessageV1 DataLinkMessage)
        {
            CAdapterATADataLinkMessageV1InterfaceToV1Interface SourceView = DataLinkMessage as CAdapterATADataLinkMessageV1InterfaceToV1Interface;
            Views.Interfaces.IATAMessageV1 AdapterView = DataLinkMessage;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_ATAMessage;
            }
            return AdapterView;
        }

    }

    /// <summary>
    /// CDL adapter built like the ATA one. The base adapter holds the message as
    /// IDataLinkMessageV1, and m_CDLMessage holds the same object for CommandCode and the settable
    /// TattleTale.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterCDLDataLinkMessageV1InterfaceToV1Interface: CAdapterDataLinkMessageV1InterfaceToV1Interface, Views.Interfaces.ICDLMessageV1
    {
        Views.Interfaces.ICDLMessageV1 m_CDLMessage;
        public CAdapterCDLDataLinkMessageV1InterfaceToV1Interface(Views.Interfaces.ICDLMessageV1 CDLMessage)
            : base(CDLMessage)
        {
            m_CDLMessage = ConvertAdapterViewToSourceView(CDLMessage) as Views.Interfaces.ICDLMessageV1;
        }

        #region ICDLDataLinkMessageV1 Members
        public Views.CDLCommandCodes.CommandCodes CommandCode
        {
            get
            {
                return m_CDLMessage.CommandCode;
            }
        }
        public int TattleTale
        {
            get
            {
                return m_CDLMessage.TattleTale;
            }
            set
            {
                m_CDLMessage.TattleTale = value;
            }
        }
        #endregion

        /// <summary>
        /// Matches only the CDL adapter type and returns its m_CDLMessage; anything else passes
        /// through.
        /// </summary>
        internal static Views.Interfaces.ICDLMessageV1 ConvertAdapterViewToSourceView(Views.Interfaces.ICDLMessageV1 DataLinkMessage)
        {
            CAdapterCDLDataLinkMessageV1InterfaceToV1Interface SourceView = DataLinkMessage as CAdapterCDLDataLinkMessageV1InterfaceToV1Interface;
            Views.Interfaces.ICDLMessageV1 AdapterView = DataLinkMessage;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_CDLMessage;
            }
            return AdapterView;
        }

    }

    /// <summary>
    /// J1939 adapter built like the ATA one. CommandCode, PGN and Priority are read and written on
    /// the inner message, while PGNIndex is read-only.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface: CAdapterDataLinkMessageV1InterfaceToV1Interface, Views.Interfaces.IJ1939MessageV1
    {
        Views.Interfaces.IJ1939MessageV1 m_J1939Message;
        public CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface(Views.Interfaces.IJ1939MessageV1 J1939Message)
            : base(J1939Message)
        {
            m_J1939Message = ConvertAdapterViewToSourceView(J1939Message) as Views.Interfaces.IJ1939MessageV1;
        }

        #region IJ1939DataLinkMessageV1 Members

        public Views.J1939CommandCodes.CommandCodes CommandCode
        {
            get
            {
                return m_J1939Message.CommandCode;
            }
            set
            {
                m_J1939Message.CommandCode = value;
            }
        }

        public Views.J1939PGNs.PGN PGN
        {
            get
            {
                return m_J1939Message.PGN;
            }
            set
            {
                m_J1939Message.PGN = value;
            }
        }

        public byte Priority
        {
            get
            {
                return m_J1939Message.Priority;
            }
            set
            {
                m_J1939Message.Priority = value;
            }
        }

        public int PGNIndex
        {
            get
            {
                return m_J1939Message.PGNIndex;
            }
        }

        #endregion

        /// <summary>
        /// Matches only the J1939 adapter type and returns its m_J1939Message; anything else passes
        /// through.
        /// </summary>
        internal static Views.Interfaces.IJ1939MessageV1 ConvertAdapterViewToSourceView(Views.Interfaces.IJ1939MessageV1 DataLinkMessage)
        {
            CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface SourceView = DataLinkMessage as CAdapterJ1939DataLinkMessageV1InterfaceToV1Interface;
            Views.Interfaces.IJ1939MessageV1 AdapterView = DataLinkMessage;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_J1939Message;
            }
            return AdapterView;
        }
    }

    #endregion

    #region QualifiedData Adapter

    /// <summary>
    /// Qualified-data adapter. Its two Copy overloads and its Data property treat wrappers
    /// differently from the other adapters here.
    /// </summary>
    [Serializable]
    [Adapter]
    public class CAdapterQualifiedDataV1InterfaceToV1Interface: Views.Interfaces.IQualifiedDataV1
    {
        Views.Interfaces.IQualifiedDataV1 m_QualifiedData;

        public CAdapterQualifiedDataV1InterfaceToV1Interface(Views.Interfaces.IQualifiedDataV1 QualifiedData)
        {
            m_QualifiedData = ConvertAdapterViewToSourceView(QualifiedData);
        }

#region IQualifiedDataV1 Members
		
        #region VersionedDataInterfaceV1<IQualifiedDataV1>

        /// <summary>
        /// Unlike the other Copy(out) methods, the result is unwrapped: if the inner object
        /// produces a qualified-data adapter, the caller receives that adapter's inner object.
        /// </summary>
        public void Copy(out Views.Interfaces.IQualifiedDataV1 V1Obj)
        {
            Views.Interfaces.IQualifiedDataV1 ToCopy;
            m_QualifiedData.Copy(out ToCopy);
            V1Obj = ConvertAdapterViewToSourceView(ToCopy);
        }

        /// <summary>
        /// The argument is wrapped instead of unwrapped. If V1Obj is already an adapter, the
        /// constructor unwraps it first, so the inner object always copies from exactly one adapter
        /// layer around the source.
        /// </summary>
        public void Copy(Views.Interfaces.IQualifiedDataV1 V1Obj)
        {
            m_QualifiedData.Copy(new CAdapterQualifiedDataV1InterfaceToV1Interface(V1Obj));
        }
		
        #endregion

        #region More Members
				
        /// <summary>
        /// The getter builds a new byte-data adapter on every read, while the setter stores the
        /// given value unwrapped. As a result, reading Data after setting it returns a different
        /// object from the one that was set.
        /// </summary>
        public Views.Interfaces.IByteDataV1 Data
        {
            get
            {
		        return new CAdapterByteDataV1InterfaceToV1Interface(m_QualifiedData.Data);
            }
            set
            {
		        m_QualifiedData.Data = value;
            }
        }

        public Views.Enums.QualifiedDataType DataType
        {
            get
            {
		        return m_QualifiedData.DataType;
            }
            set
            {
		        m_QualifiedData.DataType = value;
            }
        }
		
        #endregion

        #endregion

        /// <summary>
        /// Removes one layer of this adapter type. Copy(out) also relies on it to strip a wrapper
        /// from the inner object's result.
        /// </summary>
        internal static Views.Interfaces.IQualifiedDataV1 ConvertAdapterViewToSourceView(Views.Interfaces.IQualifiedDataV1 QualifiedData)
        {
            CAdapterQualifiedDataV1InterfaceToV1Interface SourceView = QualifiedData as CAdapterQualifiedDataV1InterfaceToV1Interface;
            Views.Interfaces.IQualifiedDataV1 AdapterView = QualifiedData;

            if (SourceView != null)
            {
                AdapterView = SourceView.m_QualifiedData;
            }
            return AdapterView;
        }
    }

    #endregion
}
