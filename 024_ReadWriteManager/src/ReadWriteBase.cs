/*
 * Gives the plugin's states shared helpers over the host database and settings, reached through
 * the static Manager slots that ReadWritePluginManager.Initialize fills. It writes PID values,
 * optionally bumping their tattletale. It finds or creates qualified data entries and adds or
 * removes byte sequences in a locked-parameter PID. It builds PID values with a default length and
 * padding when nothing is defined. It also maps a requested security level onto the configured
 * security mode.
 */
using Common.States;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using Common.Static.Managers;
using System.Collections.Generic;
using UnversionedData.Functions;
using System;

namespace ReadWriteManager
{
    /// <summary>
    /// This class provides base functionality for reading and writing data on the databus
    /// <remarks>
    /// This class provides a wealth of functionality and all read and write operations should
    /// leverage this class or extensions of it to perform reads and writes on the databus.
    /// </remarks>
    /// </summary>
    abstract class ReadWriteBase : CState
    {

        #region ParamOperation enum

        /// <summary>
        /// Chooses whether HandleLockedParameterList appends or deletes a byte sequence.
        /// </summary>
        protected enum ParamOperation
        {
            Add,
            Remove
        }

        #endregion

        #region Constructors
        /// <summary>
        /// Both constructors call LoadQuickProgramStates right after the base CState has been
        /// built.
        /// </summary>
        public ReadWriteBase(IStateManager StateManager)
            : base(StateManager)
        {
            LoadQuickProgramStates();
        }
        public ReadWriteBase(IStateManager StateManager, long Timeout)
            : base(StateManager, Timeout)
        {
            LoadQuickProgramStates();            
        }
        #endregion

        public override bool Start()
        {
            return base.Start();
        }

        /// <summary>
        /// Always saves to the database.
        /// </summary>
        public void WritePID(DATALINK DataLink, ulong PID, IPIDBaseV1 PIDValue, bool UpdateTattleTale)
        {
            WritePID(DataLink, PID, PIDValue, true, UpdateTattleTale);
        }
        public void WritePID(DATALINK DataLink, ulong PID, IPIDBaseV1 PIDValue, bool SaveToDatabase, bool UpdateTattleTale)
        {
            // Increments the tattletale on the caller's object itself before handing it to the
            // database.
            if (UpdateTattleTale)
                PIDValue.TattleTale++;
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(DataLink, PID, PIDValue, SaveToDatabase);
        }
        /// <summary>
        /// Overload for raw byte data; it never touches a tattletale.
        /// </summary>
        public void WritePID(DATALINK DataLink, ulong PID, IByteDataV1 PIDValue, bool SaveToDatabase)
        {
             Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(DataLink, PID, PIDValue, SaveToDatabase);
        }

        /// <summary>
        /// Reads the PID's value as a count, adds one and writes it back without saving to the
        /// database, which also bumps its tattletale. For example, 41 becomes 42. If the PID has no
        /// attributes, nothing is written.
        /// </summary>
        public void UpdateTotalTattleTale(DATALINK DataLink, ulong PID)
        {
            IPIDBaseV1 PIDBase = GetPID(DataLink, PID);
            IPIDAttributeV1 attributes;
            double tattleTale = 0;

            if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDAttributes(DataLink, PID, out attributes))
            {
                PIDBase.ExtractData(attributes, UNITS.COUNTS, out tattleTale);
                tattleTale++;
                PIDBase.UpdateData(tattleTale, attributes, UNITS.COUNTS);
                WritePID(DataLink, PID, PIDBase, false, true);
            }
        }
        
        /// <summary>
        /// Returns false only when DataType is not a defined enum value or the PID has no stored
        /// value. Otherwise it returns an existing entry of that type, or creates one from
        /// DefaultData, appends it to the PID and stores the PID without saving to the database.
        /// </summary>
        protected virtual bool GetQualifiedData(DATALINK DataLink, ulong PID,
            QualifiedDataType DataType, IByteDataV1 DefaultData, 
            out IQualifiedDataV1 Data)
        {
            bool DataFound = false;
            Data = null;
            List<IQualifiedDataV1> QualifiedPIDData;
            IPIDBaseV1 PIDBase;
            if (Enum.IsDefined(typeof(QualifiedDataType), DataType) &&
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(DataLink, PID, out PIDBase))
            {
                //Check if we have the qualified data
                foreach (IQualifiedDataV1 qd in PIDBase.QualifiedData)
                {
                    // The loop does not break, so if several entries share the type, the last one
                    // is returned.
                    if (qd.DataType == DataType)
                    {
                        Data = qd;
                        DataFound = true;
                    }
                }
                if (!DataFound)//We didn't have the data we were looking for
                {
                    QualifiedPIDData = PIDBase.QualifiedData;
                    // DefaultData is dereferenced here, so it must be non-null whenever the entry
                    // is missing.
                    Data = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IQualifiedDataV1, List<byte>, QualifiedDataType>(DefaultData.GetAllData(), DataType);
                    DataFound = true;
                    QualifiedPIDData.Add(Data);
                    PIDBase.QualifiedData = QualifiedPIDData;
                    Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(DataLink, PID, PIDBase, false);
                }
            }            
            return DataFound;
        }

        /// <summary>
        /// Treats the locked-parameter PID as a flat byte list and searches it for PIDToProcess as
        /// a contiguous run. Add appends the run only if it is absent. Remove deletes the first
        /// occurrence. The PID is stored, without a database save, only when it changed.
        /// </summary>
        protected virtual void HandleLockedParameterList(DATALINK DataLink, List<byte> PIDToProcess, 
            ulong PIDLockedParams, ParamOperation Operation)
        {
            int j = 0, k = 0;
            bool PIDFound = false, PIDListUpdated = false;
            IPIDBaseV1 LockedPIDsPID;
            if(Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(DataLink, PIDLockedParams, out LockedPIDsPID))
            {
                // Trace with list [1,2,1,2,3] and run [2,3]: a partial match at index 1 fails on
                // the 1 and restarts at index 2. A full match then starts at index 3, so k ends at
                // 3. With an empty run nothing ever matches, so Add appends nothing but still
                // marks the list as updated.
                while(k < LockedPIDsPID.DataLength && !PIDFound)
                {
                    j = 0;
                    while (k < LockedPIDsPID.DataLength && j < PIDToProcess.Count && PIDToProcess[j] == LockedPIDsPID[k])
                    {
                        k++;
                        j++;
                        if (j == PIDToProcess.Count)//We found it!
                        {
                            // Moves k back to the first byte of the match, because RemoveRange
                            // needs that start index.
                            k -= PIDToProcess.Count;
                            PIDFound = true;
                        }
                    }
                    if (!PIDFound)
                        k = k - j + 1;
                }
                if (Operation == ParamOperation.Add && !PIDFound)
                {
                    LockedPIDsPID.AddRange(PIDToProcess);
                    PIDListUpdated = true;
                }
                else if (Operation == ParamOperation.Remove)
                {
                    if (PIDFound)
                    {
                        LockedPIDsPID.RemoveRange(k, PIDToProcess.Count);
                        PIDListUpdated = true;
                    }
                }
                if (PIDListUpdated)
                    Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(DataLink, PIDLockedParams, LockedPIDsPID, false);
            }
        }

        /// <summary>
        /// Convenience overload that discards both out flags.
        /// </summary>
        public static IPIDBaseV1 GetPID(DATALINK DataLink, ulong PID)
        {
            bool AttributeFound, DefaultPIDValue;
            return GetPID(DataLink, PID, out AttributeFound, out DefaultPIDValue);
        }
        /// <summary>
        /// Loads the stored value, or creates a fresh PID object when none exists. Its length comes
        /// from the attribute's MaxDataLength. Failing that, for a default-valued CDL or J1939 PID,
        /// the length comes from the PID's numeric range. The value is trimmed to that length, and
        /// default-valued PIDs are padded up to it and rewritten. Any other case leaves the length
        /// at 0.
        /// </summary>
        public static IPIDBaseV1 GetPID(DATALINK DataLink, ulong PID, out bool AttributeFound, out bool DefaultPIDValue)
        {
            IPIDBaseV1 p;
            byte DefaultVal = 0x00, m = 65;
            int DataLength = 0;
            bool LSBFirst = false;
            List<byte> CurrentPIDValue = new List<byte>();
            ulong TruePID;
            AttributeFound = false;
            DefaultPIDValue = true;

            if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(DataLink, PID, out p))
            {
                CurrentPIDValue = p.GetAt(0, (uint)p.DataLength);
            }
            else//If we cannot retrieve the pid value then we have to create one
            {
                p = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IPIDBaseV1, ulong>(PID);
            }
            DefaultPIDValue = p.DefaultData;
            IPIDAttributeV1 attrib;
            if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDAttributes(DataLink, PID, out attrib))
            {
                AttributeFound = true;
                DataLength = attrib.MaxDataLength;
                LSBFirst = attrib.LSBFirst;
            }
            else if(DefaultPIDValue)//We don't have an attribute defined for this paramter.
            {
                if (DataLink == DATALINK.CDL || DataLink == DATALINK.J1939)
                {
                    TruePID = PID;
                    // For J1939, only the low 24 bits choose the length. For example, 0x12000064
                    // becomes 0x64, which falls in the 0x40–0x7F band and gets 2 bytes. Values of
                    // 0xD40000 or more get no length, so they end up as one zero byte.
                    if (DataLink == DATALINK.J1939)
                        TruePID = PID & 0xFFFFFF;
                    if (TruePID < 0x40)
                        DataLength = 1;
                    else if (TruePID < 0x80)
                        DataLength = 2;
                    else if (TruePID < 0xC8)
                        DataLength = 10;
                    else if (TruePID < 0xF0)
                        DataLength = 4;
                    else if (TruePID < 0xF400)
                        DataLength = 1;
                    else if (TruePID < 0xF800)
                        DataLength = 2;
                    else if (TruePID < 0xFC00)
                        DataLength = 10;
                    else if (TruePID < 0x10000)
                        DataLength = 4;
                    else if (TruePID < 0xD40000)
                        DataLength = 2;//For a J1939 PID this would be an SPN
                }
            }
            if (CurrentPIDValue.Count > DataLength)
                CurrentPIDValue.RemoveRange(DataLength, (CurrentPIDValue.Count - DataLength));
            if(DefaultPIDValue)
            {
                //Increase the data length of the PID Value so that it fits inside the designated data field
                for (int i = CurrentPIDValue.Count; i < DataLength; i++)
                {
                    // Lengths up to 4 are padded with 0. For longer fields, the byte at index i
                    // becomes 65 + i % 26; for example, index 3 gives 68 and index 26 gives 65.
                    if(DataLength > 4)
                        DefaultVal = (byte)(((i % 26) + m));
                    CurrentPIDValue.Add(DefaultVal);
                }
            }
            
            if (DataLink == DATALINK.ATA)
            {
                // For a default ATA PID whose high byte is 0xFD and whose value is two bytes long,
                // the second byte is forced to 2.
                if (DefaultPIDValue && ((PID & 0xFF00) == 0xFD00) && (CurrentPIDValue.Count == 2))
                    CurrentPIDValue[1] = 2;
            }

            // Guarantees at least one byte, for example when the length resolved to 0.
            if (CurrentPIDValue.Count == 0)
                CurrentPIDValue.Add(DefaultVal);
            // Stored non-default values are returned unchanged; only default values get the
            // trimmed or padded bytes written in.
            if(DefaultPIDValue)
                p.UpdateData(CurrentPIDValue, LSBFirst);
            return p;
        }

        /// <summary>
        /// Level2_Only caps the request at Level2, Level3_Only caps it at Level3, and Level2_and_3
        /// applies it unchanged. Any other mode leaves the level untouched and returns false. The
        /// caps depend on the enum's numeric ordering.
        /// </summary>
        protected virtual bool SetSecurityLevel(SECURITYLEVEL SecurityLevel)
        {
            bool SecuritySet = false;
            switch(Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityMode)
            {
                case SECURITYMODE.Level2_Only:
                    if (SecurityLevel > SECURITYLEVEL.Level2)
                        SecurityLevel = SECURITYLEVEL.Level2;
                    Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel = SecurityLevel;
                    SecuritySet = true;
                    break;
                case SECURITYMODE.Level3_Only:
                    if (SecurityLevel > SECURITYLEVEL.Level3)
                        SecurityLevel = SECURITYLEVEL.Level3;
                    Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel = SecurityLevel;
                    SecuritySet = true;
                    break;
                case SECURITYMODE.Level2_and_3:
                    Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.SecurityLevel = SecurityLevel;
                    SecuritySet = true;
                    break;
            }

            return SecuritySet;
        }
    }
}
