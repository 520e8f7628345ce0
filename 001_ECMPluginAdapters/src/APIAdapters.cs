/*
 * Wraps plugin-facing interface objects (parameter info, feature attributes, files, PGN info, byte
 * data, definitions, settings and their change-event arguments) in adapter classes that forward
 * every member to an inner instance of the same interface. Most adapters route their constructor
 * argument through a static ConvertAdapterViewToSourceView, which unwraps an adapter of the same
 * class, so wrapping an adapter never adds a second forwarding layer. The byte-data adapter also
 * wraps the byte-data objects it hands back and unwraps the ones it receives. The settings adapter
 * is marshaled by reference and relays three change events from the inner settings object,
 * substituting itself as sender and wrapping the event arguments.
 */
using System;
using System.Collections.Generic;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// Holds no state of its own: every property read or write goes straight to the inner object,
    /// so changes made through the adapter are visible to anyone else holding that object.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterParameterInfoV1InterfaceToV1Interface : IParameterInfoV1
    {
        /// <summary>
        /// Inner target for all forwarding; it is never another
        /// CAdapterParameterInfoV1InterfaceToV1Interface, because the constructor unwraps one
        /// first.
        /// </summary>
        private ECMPlugin.Views.Interfaces.IParameterInfoV1 m_ParameterInfo;

        /// <summary>
        /// A null argument is stored as null, and any later property access then throws
        /// NullReferenceException.
        /// </summary>
        public CAdapterParameterInfoV1InterfaceToV1Interface(IParameterInfoV1 ParameterInfo)
        {
            this.m_ParameterInfo = ConvertAdapterViewToSourceView(ParameterInfo);
        }

        public uint PIDTag { get { return m_ParameterInfo.PIDTag; } set { m_ParameterInfo.PIDTag = value; } }
        public uint PGNTag { get { return m_ParameterInfo.PGNTag; } set { m_ParameterInfo.PGNTag = value; } }
        public short DataStartBit { get { return m_ParameterInfo.DataStartBit; } set { m_ParameterInfo.DataStartBit = value; } }
        public short DataBitLength { get { return m_ParameterInfo.DataBitLength; } set { m_ParameterInfo.DataBitLength = value; } }
        public short SegmentNumber { get { return m_ParameterInfo.SegmentNumber; } set { m_ParameterInfo.SegmentNumber = value; } }
        public int ParameterNumber { get { return m_ParameterInfo.ParameterNumber; } set { m_ParameterInfo.ParameterNumber = value; } }

        /// <summary>
        /// Returns the inner object when the argument is this adapter type, and otherwise returns
        /// the argument itself. For example, wrapping adapter A (inner X) gives a new adapter whose
        /// inner object is X, not A. Null passes through unchanged because the `as` cast yields
        /// null.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IParameterInfoV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IParameterInfoV1 ParameterInfo)
        {
            CAdapterParameterInfoV1InterfaceToV1Interface InterfaceAdapter = ParameterInfo as CAdapterParameterInfoV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IParameterInfoV1 Retval = ParameterInfo;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_ParameterInfo;

            return Retval;
        }
    }

    /// <summary>
    /// Same forwarding pattern as the parameter-info adapter, applied to feature attributes; all
    /// four properties read and write the inner object.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterFeatureAttrsV1InterfaceToV1Interface : IFeatureAttrsV1
    {
        private ECMPlugin.Views.Interfaces.IFeatureAttrsV1 m_FeatureAttrs;

        public CAdapterFeatureAttrsV1InterfaceToV1Interface(IFeatureAttrsV1 FeatureAttrs)
        {
            this.m_FeatureAttrs = ConvertAdapterViewToSourceView(FeatureAttrs);
        }

        public string FeatureTag { get { return m_FeatureAttrs.FeatureTag; } set { m_FeatureAttrs.FeatureTag = value; } }
        public ushort FeatureID { get { return m_FeatureAttrs.FeatureID; } set { m_FeatureAttrs.FeatureID = value; } }
        public short CalDiagID { get { return m_FeatureAttrs.CalDiagID; } set { m_FeatureAttrs.CalDiagID = value; } }
        public short NumCalSteps { get { return m_FeatureAttrs.NumCalSteps; } set { m_FeatureAttrs.NumCalSteps = value; } }

        /// <summary>
        /// Unwraps one level: an adapter of this class yields its inner object, and any other
        /// value, including null, is returned as is.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IFeatureAttrsV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IFeatureAttrsV1 FeatureAttrs)
        {
            CAdapterFeatureAttrsV1InterfaceToV1Interface InterfaceAdapter = FeatureAttrs as CAdapterFeatureAttrsV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IFeatureAttrsV1 Retval = FeatureAttrs;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_FeatureAttrs;

            return Retval;
        }
    }

    /// <summary>
    /// Forwards the block ID, index and file byte list to the inner object; the File getter returns
    /// the inner object's list reference unchanged.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterBDTFileV1InterfaceToV1Interface : IBDTFileV1
    {
        private ECMPlugin.Views.Interfaces.IBDTFileV1 m_BDTFile;

        public CAdapterBDTFileV1InterfaceToV1Interface(IBDTFileV1 BDTFile)
        {
            this.m_BDTFile = ConvertAdapterViewToSourceView(BDTFile);
        }

        public int BlockID { get { return m_BDTFile.BlockID; } set { m_BDTFile.BlockID = value; } }
        public int Index { get { return m_BDTFile.Index; } set { m_BDTFile.Index = value; } }
        public List<byte> File { get { return m_BDTFile.File; } set { m_BDTFile.File = value; } }

        /// <summary>
        /// Both Copy overloads pass their argument straight to the inner object, so neither the
        /// result nor the target is wrapped or unwrapped here.
        /// </summary>
        public void Copy(out IBDTFileV1 V1Obj)
        {
            this.m_BDTFile.Copy(out V1Obj);
        }
        public void Copy(IBDTFileV1 V1Obj)
        {
            this.m_BDTFile.Copy(V1Obj);
        }

        /// <summary>
        /// Keeps adapters of this type from nesting when one is passed to the constructor.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IBDTFileV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IBDTFileV1 BDTFile)
        {
            CAdapterBDTFileV1InterfaceToV1Interface InterfaceAdapter = BDTFile as CAdapterBDTFileV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IBDTFileV1 Retval = BDTFile;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_BDTFile;

            return Retval;
        }
    }

    /// <summary>
    /// Forwarding adapter for the two PGN values; reads and writes are never cached.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterPGNInfoV1InterfaceToV1Interface : IPGNInfoV1
    {
        private ECMPlugin.Views.Interfaces.IPGNInfoV1 m_PGNInfo;

        public CAdapterPGNInfoV1InterfaceToV1Interface(IPGNInfoV1 PGNInfo)
        {
            this.m_PGNInfo = ConvertAdapterViewToSourceView(PGNInfo);
        }

        public uint PGNTag { get { return m_PGNInfo.PGNTag; } set { m_PGNInfo.PGNTag = value; } }
        public short DataSize { get { return m_PGNInfo.DataSize; } set { m_PGNInfo.DataSize = value; } }

        /// <summary>
        /// Returns the wrapped object when given an adapter of this class; otherwise returns its
        /// input.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IPGNInfoV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IPGNInfoV1 PGNInfo)
        {
            CAdapterPGNInfoV1InterfaceToV1Interface InterfaceAdapter = PGNInfo as CAdapterPGNInfoV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IPGNInfoV1 Retval = PGNInfo;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_PGNInfo;

            return Retval;
        }
    }

    /// <summary>
    /// Unlike the simpler adapters, this one keeps the adapter boundary in both directions:
    /// byte-data objects returned from the inner object are wrapped in new adapters, and a
    /// byte-data argument to Copy is wrapped before it reaches the inner object.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterByteDataV1InterfaceToV1Interface : IByteDataV1
    {
        /// <summary>
        /// Inner byte-data object; never an adapter of this class because the constructor unwraps.
        /// </summary>
        private ECMPlugin.Views.Interfaces.IByteDataV1 m_PIDData;

        public CAdapterByteDataV1InterfaceToV1Interface(IByteDataV1 PIDData)
        {
            this.m_PIDData = ConvertAdapterViewToSourceView(PIDData);
        }

        public override string ToString()
        {
            return this.m_PIDData.ToString();
        }

        /// <summary>
        /// Gets a copy from the inner object and strips one adapter layer from it if the inner
        /// object returned an adapter of this class.
        /// </summary>
        public void Copy(out IByteDataV1 V1Obj)
        {
            ECMPlugin.Views.Interfaces.IByteDataV1 InterfaceAdapter;
            this.m_PIDData.Copy(out InterfaceAdapter);
            V1Obj = ConvertAdapterViewToSourceView(InterfaceAdapter);
        }

        /// <summary>
        /// Wraps the target before passing it on, so the inner object always writes through an
        /// adapter; if V1Obj is already such an adapter, the constructor unwraps it first and the
        /// result is a single layer.
        /// </summary>
        public void Copy(IByteDataV1 V1Obj)
        {
            this.m_PIDData.Copy(new CAdapterByteDataV1InterfaceToV1Interface(V1Obj));
        }

        public string GetStringAt(int Index, int Count)
        {
            return this.m_PIDData.GetStringAt(Index, Count);
        }
        /// <summary>
        /// Explicit interface implementation, so it is reachable only through an IByteDataV1
        /// reference. Each call returns a new adapter around whatever the inner object returns for
        /// the name.
        /// </summary>
        IByteDataV1 IByteDataV1.this[string VariableName]
        {
            get { return new CAdapterByteDataV1InterfaceToV1Interface(m_PIDData[VariableName]); }
        }
        public byte GetByte(int Index)
        {
            return this.m_PIDData.GetByte(Index);
        }
        public ushort GetWORD(int Index)
        {
            return this.m_PIDData.GetWORD(Index);
        }
        public uint GetDWORD(int Index)
        {
            return this.m_PIDData.GetDWORD(Index);
        }
        public ulong GetQWORD(int Index)
        {
            return this.m_PIDData.GetQWORD(Index);
        }
        public ushort GetWORD(int Index, bool LSBFirst)
        {
            return this.m_PIDData.GetWORD(Index, LSBFirst);
        }
        public uint GetDWORD(int Index, bool LSBFirst)
        {
            return this.m_PIDData.GetDWORD(Index, LSBFirst);
        }
        public ulong GetQWORD(int Index, bool LSBFirst)
        {
            return this.m_PIDData.GetQWORD(Index, LSBFirst);
        }
        /// <summary>
        /// Also explicit; the byte-data object the inner AddVariable returns is wrapped in a fresh
        /// adapter before it is returned.
        /// </summary>
        IByteDataV1 IByteDataV1.AddVariable(string VariableName, int Index, int Count)
        {
            return new CAdapterByteDataV1InterfaceToV1Interface(this.m_PIDData.AddVariable(VariableName, Index, Count));
        }
        public void RemoveVariable(string VariableName)
        {
            this.m_PIDData.RemoveVariable(VariableName);
        }
        public void ClearVariables()
        {
            this.m_PIDData.ClearVariables();
        }
        public bool ContainsVariable(string VariableName)
        {
            return this.m_PIDData.ContainsVariable(VariableName);
        }
        /// <summary>
        /// Index and Count come straight from the inner call; only the returned byte-data object is
        /// wrapped.
        /// </summary>
        public IByteDataV1 GetVariable(string VariableName, out int Index, out int Count)
        {
            return new CAdapterByteDataV1InterfaceToV1Interface(this.m_PIDData.GetVariable(VariableName, out Index, out Count));
        }
        public List<string> GetVariableNames()
        {
            return this.m_PIDData.GetVariableNames();
        }
        /// <summary>
        /// These collection members cast the inner object to the generic list or collection
        /// interface and call the member through it.
        /// </summary>
        public int IndexOf(byte item)
        {
            return ((IList<byte>)m_PIDData).IndexOf(item);
        }
        public void Clear()
        {
            ((ICollection<byte>)m_PIDData).Clear();
        }
        public bool Contains(byte item)
        {
            return ((ICollection<byte>)m_PIDData).Contains(item);
        }
        public void CopyTo(byte[] array, int arrayIndex)
        {
            ((ICollection<byte>)m_PIDData).CopyTo(array, arrayIndex);
        }
        public int Count
        {
            get { return ((ICollection<byte>)m_PIDData).Count; }
        }
        public bool IsReadOnly
        {
            get { return ((ICollection<byte>)m_PIDData).IsReadOnly; }
        }
        public bool Remove(byte item)
        {
            return ((ICollection<byte>)m_PIDData).Remove(item);
        }
        /// <summary>
        /// Both enumerators come from the inner object's generic enumerator; the non-generic method
        /// can return it because IEnumerator&lt;byte&gt; also implements IEnumerator.
        /// </summary>
        public IEnumerator<byte> GetEnumerator()
        {
            return ((IEnumerable<byte>)m_PIDData).GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<byte>)m_PIDData).GetEnumerator();
        }

        /// <summary>
        /// One-level unwrap shared by the constructor and Copy(out): an adapter of this class
        /// yields its inner object, and anything else, including null, is returned unchanged.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IByteDataV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IByteDataV1 PIDData)
        {
            CAdapterByteDataV1InterfaceToV1Interface InterfaceAdapter = PIDData as CAdapterByteDataV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IByteDataV1 Retval = PIDData;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_PIDData;

            return Retval;
        }

        /// <summary>
        /// The AddRange, RemoveRange, InsertRange, CopyTo, GetRange and ToArray overloads forward
        /// their arguments unchanged; index and count checks are left to the inner object.
        /// </summary>
        public void AddRange(byte[] Data)
        {
            this.m_PIDData.AddRange(Data);
        }

        public void AddRange(List<byte> Data)
        {
            this.m_PIDData.AddRange(Data);
        }

        public void AddRange(string Data)
        {
            this.m_PIDData.AddRange(Data);
        }

        public void RemoveRange(int Index, int Count)
        {
            this.m_PIDData.RemoveRange(Index, Count);
        }

        public List<byte> GetAllData()
        {
            return this.m_PIDData.GetAllData();
        }

        public void Insert(int index, byte item)
        {
            ((IList<byte>)m_PIDData).Insert(index, item);
        }

        public void InsertRange(int index, IEnumerable<byte> collection)
        {
            this.m_PIDData.InsertRange(index, collection);
        }

        public void InsertRange(int index, string Data)
        {
            this.m_PIDData.InsertRange(index, Data);
        }

        public void RemoveAt(int index)
        {
            ((IList<byte>)m_PIDData).RemoveAt(index);
        }

        /// <summary>
        /// Integer indexer over bytes, reached through the inner object's IList&lt;byte&gt; view;
        /// the string-keyed indexer above is a separate, explicit member.
        /// </summary>
        public byte this[int index]
        {
            get
            {
                return ((IList<byte>)m_PIDData)[index];
            }
            set
            {
                ((IList<byte>)m_PIDData)[index] = value;
            }
        }

        public void Add(byte item)
        {
            ((ICollection<byte>)m_PIDData).Add(item);
        }

        public void CopyTo(byte[] array)
        {
            this.m_PIDData.CopyTo(array);
        }

        public void CopyTo(int index, byte[] array, int arrayIndex, int count)
        {
            this.m_PIDData.CopyTo(index, array, arrayIndex, count);
        }

        public List<byte> GetRange(int Index, int Count)
        {
            return this.m_PIDData.GetRange(Index, Count);
        }

        public byte[] ToArray()
        {
            return this.m_PIDData.ToArray();
        }
    }

    /// <summary>
    /// Forwarding adapter for a definition and its ID; the Copy overloads pass arguments through
    /// without wrapping.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterBDTDefinitionV1InterfaceToV1Interface : IBDTDefinitionV1
    {
        private ECMPlugin.Views.Interfaces.IBDTDefinitionV1 m_BDTDefinition;

        public CAdapterBDTDefinitionV1InterfaceToV1Interface(IBDTDefinitionV1 BDTDefinition)
        {
            this.m_BDTDefinition = ConvertAdapterViewToSourceView(BDTDefinition);
        }

        public string BDTID { get { return this.m_BDTDefinition.BDTID; } set { this.m_BDTDefinition.BDTID = value; } }
        public string Definition { get { return this.m_BDTDefinition.Definition; } set { this.m_BDTDefinition.Definition = value; } }

        public void Copy(out IBDTDefinitionV1 V1Obj)
        {
            this.m_BDTDefinition.Copy(out V1Obj);
        }
        public void Copy(IBDTDefinitionV1 V1Obj)
        {
            this.m_BDTDefinition.Copy(V1Obj);
        }

        /// <summary>
        /// Returns the inner object of an adapter of this class, or the argument itself.
        /// </summary>
        internal static ECMPlugin.Views.Interfaces.IBDTDefinitionV1 ConvertAdapterViewToSourceView(ECMPlugin.Views.Interfaces.IBDTDefinitionV1 BDTDefinition)
        {
            CAdapterBDTDefinitionV1InterfaceToV1Interface InterfaceAdapter = BDTDefinition as CAdapterBDTDefinitionV1InterfaceToV1Interface;
            ECMPlugin.Views.Interfaces.IBDTDefinitionV1 Retval = BDTDefinition;

            if (InterfaceAdapter != null)
                Retval = InterfaceAdapter.m_BDTDefinition;

            return Retval;
        }
    }
    /// <summary>
    /// Derives from the event-argument class instead of an interface and overrides its three
    /// members to read from a wrapped instance. The constructor stores its argument as is, so
    /// unlike the other adapters an adapter passed in becomes a second layer.
    /// </summary>
    [System.SerializableAttribute()]
    [Adapter()]
    public class CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface<T> : CSettingsChangeEventArgsV1<T>
    {
        private CSettingsChangeEventArgsV1<T> m_SettingsChangeEventArgs;

        public CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface(CSettingsChangeEventArgsV1<T> SettingsChangeEventArgs)
        {
            this.m_SettingsChangeEventArgs = SettingsChangeEventArgs;
        }

        /// <summary>
        /// A parameterless constructor leaves the wrapped instance null; being private, only code
        /// inside this class can call it.
        /// </summary>
        private CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface()
        {
        }

        /// <summary>
        /// Setting is forwarded read-only, while NameSpace and Name setters write through to the
        /// wrapped arguments object.
        /// </summary>
        public override T Setting { get { return this.m_SettingsChangeEventArgs.Setting; } }
        public override string NameSpace { get { return this.m_SettingsChangeEventArgs.NameSpace; } set { this.m_SettingsChangeEventArgs.NameSpace = value; } }
        public override string Name { get { return this.m_SettingsChangeEventArgs.Name; } set { this.m_SettingsChangeEventArgs.Name = value; } }
    }

    /// <summary>
    /// Derives from MarshalByRefObject and is not marked serializable, so across a remoting
    /// boundary callers receive a proxy to this instance rather than a copy.
    /// </summary>
    [Adapter()]
    public class CAdapterSettingsV1InterfaceToV1Interface : System.MarshalByRefObject, ISettingsV1
	{
        /// <summary>
        /// A null lifetime lease means the remoting infrastructure never expires this object while
        /// its application domain lives.
        /// </summary>
        public override object InitializeLifetimeService()
        {
            return null;
        }

        /// <summary>
        /// Guards each event's add and remove so that the "first subscriber" and "last subscriber"
        /// checks and the matching subscription to the inner object happen together.
        /// </summary>
        object m_EventLocker = new object();

        private ISettingsV1 m_Settings;

        /// <summary>
        /// Stores the settings object as given, with no unwrapping; a null argument makes every
        /// member throw NullReferenceException.
        /// </summary>
        public CAdapterSettingsV1InterfaceToV1Interface(ISettingsV1 Settings)
        {
            this.m_Settings = Settings;
        }

        /// <summary>
        /// Instance is read-only here; every other property reads and writes the inner settings
        /// directly.
        /// </summary>
        public int Instance { get { return m_Settings.Instance; } }
        public ECMPlugin.Views.Enums.DATALINK DataLink { get { return m_Settings.DataLink; } set { m_Settings.DataLink = value; } }
        public ulong DeviceID { get { return m_Settings.DeviceID; } set { m_Settings.DeviceID = value; } }
        public SECURITYLEVEL SecurityLevel { get { return m_Settings.SecurityLevel; } set { m_Settings.SecurityLevel = value; } }
        public SECURITYMODE SecurityMode { get { return m_Settings.SecurityMode; } set { m_Settings.SecurityMode = value; } }
        public bool SupportCDLEventDiagProtocol { get { return m_Settings.SupportCDLEventDiagProtocol; } set { m_Settings.SupportCDLEventDiagProtocol = value; } }
        public int EventSystemVersionLevel { get { return m_Settings.EventSystemVersionLevel; } set { m_Settings.EventSystemVersionLevel = value; } }
        public bool DiagnosticCodesSupported { get { return m_Settings.DiagnosticCodesSupported; } set { m_Settings.DiagnosticCodesSupported = value; } }
        public bool EventCodesSupported { get { return m_Settings.EventCodesSupported; } set { m_Settings.EventCodesSupported = value; } }
        public bool J1939SPNCodesSupported { get { return m_Settings.J1939SPNCodesSupported; } set { m_Settings.J1939SPNCodesSupported = value; } }
        public int UpdateRate { get { return m_Settings.UpdateRate; } set { m_Settings.UpdateRate = value; } }
        public bool HeartbeatMessagesEnabled { get { return m_Settings.HeartbeatMessagesEnabled; } set { m_Settings.HeartbeatMessagesEnabled = value; } }
        public int DiagnosticSequenceNumber { get { return m_Settings.DiagnosticSequenceNumber; } set { m_Settings.DiagnosticSequenceNumber = value; } }
        public int EventSequenceNumber { get { return m_Settings.EventSequenceNumber; } set { m_Settings.EventSequenceNumber = value; } }
        public bool DropTableMessages { get { return m_Settings.DropTableMessages; } set { m_Settings.DropTableMessages = value; } }
        public bool DescriptionsSupported { get { return m_Settings.DescriptionsSupported; } set { m_Settings.DescriptionsSupported = value; } }
        public bool DataGroupsSupported { get { return m_Settings.DataGroupsSupported; } set { m_Settings.DataGroupsSupported = value; } }
        public bool OptionalDataGroupsSupported { get { return m_Settings.OptionalDataGroupsSupported; } set { m_Settings.OptionalDataGroupsSupported = value; } }
        public bool DataEventGroup1Supported { get { return m_Settings.DataEventGroup1Supported; } set { m_Settings.DataEventGroup1Supported = value; } }
        public bool ActiveDataGroupSupported { get { return m_Settings.ActiveDataGroupSupported; } set { m_Settings.ActiveDataGroupSupported = value; } }
        public bool RespondInMultipleMessages { get { return m_Settings.RespondInMultipleMessages; } set { m_Settings.RespondInMultipleMessages = value; } }
        public bool SavePIDWritesInDatabase { get { return m_Settings.SavePIDWritesInDatabase; } set { m_Settings.SavePIDWritesInDatabase = value; } }
        public bool AutoIncrementStepAfterStartCommand { get { return m_Settings.AutoIncrementStepAfterStartCommand; } set { m_Settings.AutoIncrementStepAfterStartCommand = value; } }

        /// <summary>
        /// Subscribes this adapter to the inner object's event only while it has at least one local
        /// handler, and drops that subscription when the last one is removed.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>> DataLinkChanged
        {
            add
            {
                lock (m_EventLocker)
                {
                    // The first local subscriber triggers the single subscription to the inner
                    // event; later subscribers do not add more.
                    if (m_DataLinkChanged == null)
                        m_Settings.DataLinkChanged += m_Settings_DataLinkChanged;
                    // Removing before adding means a handler added twice is listed once. Trace:
                    // add h1 subscribes inner and gives [h1]; add h1 again gives [h1]; add h2
                    // gives [h1, h2]; remove h1 gives [h2]; remove h2 gives null and unsubscribes
                    // inner.
                    m_DataLinkChanged -= value;
                    m_DataLinkChanged += value;
                }
            }
            // Removing a handler that was never added leaves the list unchanged; if the list is
            // then null, the inner unsubscribe is a no-op as well.
            remove
            {
                lock (m_EventLocker)
                {
                    m_DataLinkChanged -= value;
                    // Once no local handlers remain, the adapter detaches from the inner object so
                    // that object holds no reference back to it.
                    if (m_DataLinkChanged == null)
                        m_Settings.DataLinkChanged -= m_Settings_DataLinkChanged;
                }
            }
        }
        /// <summary>
        /// Same subscribe-on-first, unsubscribe-on-last pattern for device ID changes.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<ulong>> DeviceIDChanged
        {
            add
            {
                lock (m_EventLocker)
                {
                    if (m_DeviceIDChanged == null)
                        m_Settings.DeviceIDChanged += m_Settings_DeviceIDChanged;
                    m_DeviceIDChanged -= value;
                    m_DeviceIDChanged += value;
                }
            }
            remove
            {
                lock (m_EventLocker)
                {
                    m_DeviceIDChanged -= value;
                    if (m_DeviceIDChanged == null)
                        m_Settings.DeviceIDChanged -= m_Settings_DeviceIDChanged;
                }
            }
        }
        /// <summary>
        /// Same pattern again, for security level changes.
        /// </summary>
        public event EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL>> SecurityLevelChanged
        {
            add
            {
                lock (m_EventLocker)
                {
                    if (m_SecurityLevelChanged == null)
                        m_Settings.SecurityLevelChanged += m_Settings_SecurityLevelChanged;
                    m_SecurityLevelChanged -= value;
                    m_SecurityLevelChanged += value;
                }
            }
            remove
            {
                lock (m_EventLocker)
                {
                    m_SecurityLevelChanged -= value;
                    if (m_SecurityLevelChanged == null)
                        m_Settings.SecurityLevelChanged -= m_Settings_SecurityLevelChanged;
                }
            }
        }

        /// <summary>
        /// Relays an inner event to local subscribers with this adapter as sender and the arguments
        /// wrapped; the inner sender is dropped.
        /// </summary>
        private void m_Settings_DataLinkChanged(object sender, CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK> e)
        {
            // The null check skips raising when every local handler has been removed but the inner
            // event still fires.
            if (this.m_DataLinkChanged != null)
                this.m_DataLinkChanged(this, new CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface<ECMPlugin.Views.Enums.DATALINK>(e));
        }

        /// <summary>
        /// Relays device ID changes the same way, with a ulong-typed argument adapter.
        /// </summary>
        private void m_Settings_DeviceIDChanged(object sender, CSettingsChangeEventArgsV1<ulong> e)
        {
            if (this.m_DeviceIDChanged != null)
                this.m_DeviceIDChanged(this, new CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface<ulong>(e));
        }

        /// <summary>
        /// Relays security level changes, wrapping the inner event arguments in a new adapter for
        /// each raise.
        /// </summary>
        private void m_Settings_SecurityLevelChanged(object sender, CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL> e)
        {
            if (this.m_SecurityLevelChanged != null)
                this.m_SecurityLevelChanged(this, new CAdapterSettingsChangeEventArgsV1InterfaceToV1Interface<ECMPlugin.Views.Enums.SECURITYLEVEL>(e));
        }

        /// <summary>
        /// Field-like private events holding the local handler lists; inside the class they read as
        /// delegate fields, null when empty, which the public add/remove accessors use as the
        /// first/last signal.
        /// </summary>
        private event EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.DATALINK>> m_DataLinkChanged;
        private event EventHandler<CSettingsChangeEventArgsV1<ulong>> m_DeviceIDChanged;
        private event EventHandler<CSettingsChangeEventArgsV1<ECMPlugin.Views.Enums.SECURITYLEVEL>> m_SecurityLevelChanged;

    }
}
