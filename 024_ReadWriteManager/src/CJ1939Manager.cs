using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Windows.Forms;
using Common.Static.Managers;
using Common.States;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.J1939CommandCodes;
using ECMPlugin.Views.J1939PGNs;
using ECMPlugin.Views.J1939Codes;
using UnversionedData.Functions;

namespace ReadWriteManager
{
    class CJ1939Manager : ReadWriteBase
    {
        public CJ1939Manager(Common.States.IStateManager StateManager)
            : base(StateManager, -1)
        {

        }

        public override bool Start()
        {
            // The memory access protocol state is started first, so it is in place before this
            // manager begins processing.
            Manager.StartNewState(new J1939MemoryAccessProtocol(Manager));

            return base.Start();
        }

        /// <summary>
        /// Sets the data value of the PGN.
        /// </summary>
        /// <param name="PGN">PGN to retrieve the data value from.</param>
        /// <param name="PID">PID to set the data value into.</param>
        public bool SetPGNDataValue(uint PGN, IPIDBaseV1 PID)
        {
            IPGNInfoV1 PGNAttribute;
            bool FoundPGN = false;
            List<byte> NewValues = PID.GetAllData();

            if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPGNInfo(PGN, out PGNAttribute))
            {
                FoundPGN = true;

                foreach (IParameterInfoV1 Parameter in Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParametersFromPGN(PGN))
                {
                    // PGNs larger than this size are not split into parameters. The whole payload
                    // is written to the first parameter, and the loop stops after that one.
                    if (PGNAttribute.DataSize > (1700))
                    {
                        // The flash information PID carries several identifiers in one payload. It
                        // is split into its member PIDs before the combined value is written.
                        if (Parameter.PIDTag == 0xFFFFFFFD)
                        {
                            SetFlashInformationMessage(PID.PIDData);
                        }

                        WritePID(DATALINK.J1939, Parameter.PIDTag, PID.PIDData, true);

                        break;
                    }

                    // Every parameter is cut from the full PGN payload, NewValues, using its own
                    // bit range or segment.
                    SetParameterDataValue(Parameter.PIDTag, Parameter, NewValues);
                }
            }

            return FoundPGN;
        }

        /// <summary>
        /// Sets the data value of the PID.
        /// </summary>
        /// <param name="PID">PID to set the data value into.</param>
        /// <param name="PIDAttribute">Attributes used for processing the PID.</param>
        /// <param name="NewValue">New value of the PID.</param>
        public void SetParameterDataValue(UInt64 PID, IParameterInfoV1 PIDAttribute, List<byte> NewValues)
        {
            List<byte> NewData = new List<byte>();
            int StartBitRemainder = 0;
            int StartByte = 0;
            int EndBitRemainder = 0;
            int EndByte = 0;
            byte SegmentDelimiter = 0x2A;
            int SegmentCount = 0;

            if ((PIDAttribute != null) || (PIDAttribute == null && Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(PID, out PIDAttribute)))
            {
                IByteDataV1 PIDData;

                if (PIDAttribute.SegmentNumber == -1)
                {
                    StartBitRemainder = PIDAttribute.DataStartBit % 8;
                    StartByte = (int)(Math.Floor(((double)PIDAttribute.DataStartBit) / 8));

                    EndBitRemainder = (PIDAttribute.DataStartBit + PIDAttribute.DataBitLength) % 8;
                    // EndByte rounds up, so a field ending mid-byte still covers its last partial
                    // byte. Example: DataStartBit 12, DataBitLength 8 gives StartBitRemainder 4,
                    // StartByte 1, EndBitRemainder 4, EndByte 3.
                    EndByte = (int)(Math.Ceiling(((double)(PIDAttribute.DataStartBit + PIDAttribute.DataBitLength)) / 8));

                    // NewValues is read at the same byte offsets as the whole PGN buffer, starting
                    // at StartByte. The loop stops early when the incoming data is shorter than
                    // the field.
                    for (int i = StartByte; (i < NewValues.Count) && (i < EndByte); i++)
                    {
                        // Except on the first pass, this folds the top StartBitRemainder bits of
                        // the current source byte into the low end of the byte built on the
                        // previous pass. That shifts the field down to bit 0 across byte
                        // boundaries.
                        if (NewData.Count > 0)
                        {
                            NewData[NewData.Count - 1] = (byte)(NewData[NewData.Count - 1] | (NewValues[i] >> (8 - StartBitRemainder)));
                        }

                        NewData.Add((byte)(NewValues[i] << StartBitRemainder));

                        // Only the byte taken at EndByte - 1 is masked. The mask keeps the high
                        // bits that still belong to the field after the shift and clears the rest.
                        if (i == EndByte - 1)
                        {
                            NewData[NewData.Count - 1] = (byte)((NewData[NewData.Count - 1] & (0xFF << (((8 - EndBitRemainder) % 8) + StartBitRemainder))));
                        }
                    }
                }
                else
                {
                    // Segmented values are text fields separated by the delimiter byte. This
                    // copies only the bytes between delimiter number SegmentNumber and the next
                    // one, and stops once that segment has been passed.
                    for (int i = 0; (i < NewValues.Count) && (SegmentCount <= PIDAttribute.SegmentNumber); i++)
                    {
                        if (NewValues[i] == SegmentDelimiter)
                        {
                            SegmentCount++;
                        }
                        else if (SegmentCount == PIDAttribute.SegmentNumber)
                        {
                            NewData.Add(NewValues[i]);
                        }
                    }

                    // The stored segment always ends with a delimiter, even when it was empty or
                    // missing from the input.
                    NewData.Add(SegmentDelimiter);
                }

                PIDData = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IByteDataV1, List<byte>>(NewData);

                // The grid is updated before the write, with the same extracted bytes.
                ReadWritePluginManager.UpdateGrid(DATALINK.J1939, PIDAttribute.PIDTag, PIDAttribute.PGNTag, NewData);

                WritePID(DATALINK.J1939, PIDAttribute.PIDTag, PIDData, true);
            }
        }

        /// <summary>
        /// Gets the data value of the PGN.
        /// </summary>
        /// <param name="PGN">PGN to retrieve the data value from.</param>
        /// <param name="PID">PID to update with the data value.</param>
        public static void GetPGNDataValue(uint PGN, IPIDBaseV1 PID)
        {
            IPGNInfoV1 PGNAttribute;
            List<byte> DataBytes = new List<byte>();

            if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPGNInfo(PGN, out PGNAttribute))
            {
                // Process the 0xDAFF single CAN message, so no need to set empty data, but process the multiple CAN message by 
                // setting empty data.

                if (PGNAttribute.DataSize <= (1700))
                {
                    for (int i = 0; i < PGNAttribute.DataSize; i++)
                    {
                        DataBytes.Add(0);
                    }
                }

                // The parameters share one buffer. Each call ORs or inserts its own part, so the
                // order returned here decides where appended and segmented data lands.
                foreach (IParameterInfoV1 Parameter in Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParametersFromPGN(PGN))
                {
                    GetParameterDataValue(Parameter.PIDTag, Parameter, ref DataBytes);
                }
            }

            // The assembled bytes are appended to the PID's existing data. Callers clear it first
            // when they want only the new value.
            PID.AddRange(DataBytes);
        }

        /// <summary>
        /// Gets the data value of the PID.
        /// </summary>
        /// <param name="PID">PID to retrieve the data value from.</param>
        /// <param name="PIDAttribute">Attributes used for processing the PID.</param>
        /// <param name="Data">Data to append new data to.</param>
        public static void GetParameterDataValue(UInt64 PID, IParameterInfoV1 PIDAttribute, ref List<byte> Data)
        {
            List<byte> NewData;
            byte CarryOverData = 0;
            int StartBitRemainder;
            int StartByte;
            int EndBitRemainder;
            int EndByte;
            int i;
            int ByteCount;
            byte SegmentDelimiter = 0x2A;
            int SegmentCount = 0;
            byte DestinationData = 0;

            if ((PIDAttribute != null) || (PIDAttribute == null && Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(PID, out PIDAttribute)))
            {
                // Get the new data from the flag data
                if (Data == null)
                {
                    Data = new List<byte>();
                }

                NewData = GetJ1939PIDValue(PID).GetAllData();

                // Update the parameter grid
                ReadWritePluginManager.UpdateGrid(DATALINK.J1939, PIDAttribute.PIDTag, PIDAttribute.PGNTag, NewData);

                // Write it into the buffer
                if (PIDAttribute.SegmentNumber == -1)
                {
                    // A negative bit length means the value has no fixed size. Its bytes are
                    // appended as they are, and then the bit placement below also runs.
                    if (PIDAttribute.DataBitLength < 0)
                    {
                        Data.AddRange(NewData);
                    }

                    StartBitRemainder = PIDAttribute.DataStartBit % 8;
                    StartByte = (int)(Math.Floor(((double)PIDAttribute.DataStartBit) / 8));

                    EndBitRemainder = (PIDAttribute.DataStartBit + PIDAttribute.DataBitLength) % 8;
                    EndByte = (int)(Math.Ceiling(((double)(PIDAttribute.DataStartBit + PIDAttribute.DataBitLength)) / 8));

                    // Add enough data to match the length of the desired data (potentially greater than the end bit)
                    while (Data.Count < EndByte)
                    {
                        Data.Add(0);
                    }

                    // Add the new data into the destination, retaining any other bitfields it might have, based on bit ranges
                    for (ByteCount = Math.Min(NewData.Count, (int)(Math.Ceiling(((double)PIDAttribute.DataBitLength) / 8))), i = 0; i < ByteCount; i++)
                    {
                        // This is the reverse of the set path. Each source byte is shifted up by
                        // StartBitRemainder, and the bits pushed out of the previous byte come in
                        // as CarryOverData.
                        DestinationData = (byte)(CarryOverData | (NewData[i] >> StartBitRemainder));

                        if (StartByte == EndByte - 1)
                        {
                            // In the last byte of the field, the bits after its end are
                            // masked off so neighbouring fields are not disturbed.
                            DestinationData = (byte)(DestinationData & ((0xFF << ((8 - EndBitRemainder) % 8))));
                        }

                        // OR rather than assign, so other fields already packed into the same byte
                        // are kept. This relies on the buffer starting at zero.
                        Data[StartByte] = (byte)(Data[StartByte] | DestinationData);

                        CarryOverData = (byte)(NewData[i] << (8 - StartBitRemainder));

                        StartByte++;
                    }

                    // The bits carried out of the last source byte go into the next byte of the field.
                    if (StartByte < EndByte)
                    {
                        DestinationData = CarryOverData;

                        if (StartByte == EndByte - 1)
                        {
                            DestinationData = (byte)(DestinationData & ((0xFF << ((8 - EndBitRemainder) % 8))));
                        }

                        Data[StartByte] = (byte)(Data[StartByte] | DestinationData);
                    }
                }
                else
                {
                    // This finds the position just after delimiter number SegmentNumber. Segment 0
                    // inserts at position 0.
                    for (i = 0; (i < Data.Count) && (SegmentCount < PIDAttribute.SegmentNumber); i++)
                    {
                        if (Data[i] == SegmentDelimiter)
                        {
                            SegmentCount++;
                        }
                    }

                    // When the buffer has fewer segments than needed, empty segments are appended
                    // so the value lands at its own index.
                    while (SegmentCount < PIDAttribute.SegmentNumber)
                    {
                        Data.Add(SegmentDelimiter);
                        SegmentCount++;
                        i++;
                    }

                    while(NewData.Remove(SegmentDelimiter));

                    // A closing delimiter is added only when inserting at the end. Inside the
                    // buffer, the delimiter that follows already ends this segment.
                    if (i >= Data.Count)
                    {
                        NewData.Add(SegmentDelimiter);
                    }

                    Data.InsertRange(i, NewData);
                }
            }
        }

        /// <summary>
        /// Gets the data value of the J1939 PID.
        /// </summary>
        /// <param name="PID">Value used to retrieve the J1939 PID data.</param>
        /// <returns>PID object containing the <see cref="ECMPlugin.Views.Interfaces.IPIDBaseV1"/>value.</returns>
        public static IPIDBaseV1 GetJ1939PIDValue(UInt64 PID)
        {
            bool Found;
            bool Default;

            return GetJ1939PIDValue(PID, out Found, out Default);
        }

        /// <summary>
        /// Gets the data value of the J1939 PID.
        /// </summary>
        /// <param name="PID">Value used to retrieve the J1939 PID data.</param>
        /// <param name="ParameterFound">Value indicating that active data was found for the PID.</param>
        /// <param name="DefaultPIDValue">Value indicating that the default value was used for the PID.</param>
        /// <returns>PID object containing the <see cref="ECMPlugin.Views.Interfaces.IPIDBaseV1"/>value.</returns>
        public static IPIDBaseV1 GetJ1939PIDValue(UInt64 PID, out bool ParameterFound, out bool DefaultPIDValue)
        {
            IPIDBaseV1 PIDData;
            IParameterInfoV1 ParameterInfo;
            byte DefaultValue = 0;
            int DesiredLength = 0;

            DefaultPIDValue = true;
            ParameterFound = false;

            // If no stored value exists, a new PID object is created. Its DefaultData flag then
            // decides whether the built-in identity values below are used.
            if (!Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(DATALINK.J1939, PID, out PIDData))
            {
                PIDData = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IPIDBaseV1, UInt64>(PID);
            }

            DefaultPIDValue = PIDData.DefaultData;

            if (DefaultPIDValue)
            {
                if (PID == 0xFFFFFFF2)
                {
                    // The default for this PID comes from the configured instance number: eight
                    // zero-padded digits followed by a fixed suffix.
                    PIDData.UpdateData(UnversionedData.Functions.HelperFunctions.AsciiStringToByteList(String.Format("{0:d8}XX", Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.Instance)), false);
                }
                else if (PID == 0xFFFFFFF5)
                {
                    PIDData.UpdateData("3938373635343332312D3030", false);
                }
                else if (PID == 0xFFFFFFF3)
                {
                    PIDData.UpdateData("4A554C31393934", false);
                }
                else if (PID == 0xFFFFFFF4)
                {
                    PIDData.UpdateData("547261696E657220536F667477617265", false);
                }
                else if (PID == 0xFFFFFFF6)
                {
                    PIDData.UpdateData("3132333435363738392D3030", false);
                }
            }

            // This PID is a special case, since it combines and separates the data of several other PIDs.
            if (PID == 0xFFFFFFFD)
            {
                GetFlashInformationMessage(PIDData.PIDData);
            }
            else if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(PID, out ParameterInfo))
            {
                ParameterFound = true;

                // If the data length is given, adjust the PID data length to meet the expected data length.
                if ((ParameterInfo.SegmentNumber == -1) && 
                    (ParameterInfo.DataBitLength != -1))
                {
                    // Fixed-length non-segmented values are cut or zero-padded to
                    // ceil(DataBitLength / 8) bytes, with a minimum of one. Example: 3 bits gives
                    // 1 byte and 17 bits gives 3 bytes.
                    DesiredLength = (int)(Math.Ceiling(((double)ParameterInfo.DataBitLength) / 8));

                    if (DesiredLength == 0)
                    {
                        DesiredLength = 1;
                    }

                    if (PIDData.DataLength > DesiredLength)
                    {
                        PIDData.RemoveRange(DesiredLength, (PIDData.DataLength - DesiredLength));
                    }

                    for (int i = PIDData.DataLength; i < DesiredLength; i++)
                    {
                        PIDData.Add(DefaultValue);
                    }
                }
            }

            // A returned value always has at least one byte.
            if (PIDData.DataLength == 0)
            {
                PIDData.Add(DefaultValue);
            }

            return PIDData;
        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool Process = base.CanProcessMessage(MessageToProcess);
            List<IPIDBaseV1> PIDList;

            // Check to see if this is a read or a write request
            if (!Process)
            {
                // Messages the base class declines are still taken when they are reads or writes
                // that carry at least one PID.
                if (MessageToProcess.IsReadRequest || MessageToProcess.IsWriteRequest)
                {
                    PIDList = MessageToProcess.GetPIDDataList();

                    if (PIDList.Count > 0)
                    {
                        Process = true;
                    }
                }
            }

            return Process;
        }
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState State = this;
            IJ1939MessageV1 J1939Message = MessageToProcess as IJ1939MessageV1;

            if (J1939Message != null)
            {
                if (J1939Message.IsReadRequest)
                {
                    ProcessStandardRead(J1939Message);
                }
                else
                {
                    ProcessStandardWrite(J1939Message);
                }
            }

            return State;
        }

        private void ProcessStandardWrite(IJ1939MessageV1 J1939Message)
        {
            List<IPIDBaseV1> PIDList = J1939Message.GetPIDDataList();
            IPIDBaseV1 PID;
            UInt32 Key;

            if (J1939Message.CommandCode == ECMPlugin.Views.J1939CommandCodes.CommandCodes.WRITE_EXTENDED ||
                J1939Message.CommandCode == ECMPlugin.Views.J1939CommandCodes.CommandCodes.RELAY_EXTENDED)
            {
                if (PIDList.Count > 0)
                {
                    PID = PIDList[0];
                    // Standard PIDs are looked up as PGN keys with 0x02000000 added. The read path
                    // uses the same form.
                    Key = (0x02000000 | (uint)PID.PID);

                    // After a successful write, the PID is read back from the PGN, so the response
                    // echoes the stored value rather than the request bytes.
                    if (SetPGNDataValue(Key, PID))
                    {
                        PID.ClearData();

                        GetPGNDataValue(Key, PID);

                        PIDList[0].PIDInformation = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IJ1939ProprietaryAckV1,J1939ProprietaryAckCodes>(J1939ProprietaryAckCodes.SuccessfulWrite);
                    }
                    else
                    {
                        PIDList[0].PIDInformation = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IJ1939ProprietaryAckV1, J1939ProprietaryAckCodes>(J1939ProprietaryAckCodes.UnsupportedCatExtID);
                    }

                    Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(J1939Message);
                }
            }
        }

        private void ProcessStandardRead(IJ1939MessageV1 J1939Message)
        {
            List<IPIDBaseV1> PIDList = J1939Message.GetPIDDataList();
            IPIDBaseV1 PID;
            UInt32 Key;
            byte ECMAddress = (byte)Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.Instance;

            // To fully respond with the test protocol, the destination address that is set in the response message gets set to our ECM ID.
            if (J1939Message.DestinationAddress != ECMAddress)
            {
                J1939Message.DestinationAddress = ECMAddress;
            }

            if (J1939Message.CommandCode == ECMPlugin.Views.J1939CommandCodes.CommandCodes.READ)
            {
                // A PGN request without a PID still needs a container to hold the response data.
                if (PIDList.Count == 0)
                {
                    PIDList.Add(Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IPIDBaseV1, UInt64>(0x00));
                }

                PID = PIDList[0];

                // 0xEE00 is the J1939 address-claimed PGN. It is answered with the name built from
                // the device ID.
                if (J1939Message.PGN == PGN.J1939_PGN_NAME)
                {
                    List<byte> JAddress = HelperFunctions.CreateJ1939Address(Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DeviceID, ECMAddress);

                    // Remove the first byte, since we do not need the priority for the ID.
                    JAddress.RemoveAt(0);

                    PID.AddRange(JAddress);
                }
                else
                {
                    GetPGNDataValue((uint)J1939Message.PGN, PID);
                }
            }
            else if (J1939Message.CommandCode == ECMPlugin.Views.J1939CommandCodes.CommandCodes.READ_EXTENDED)
            {
                if (PIDList.Count > 0)
                {
                    PID = PIDList[0];

                    // This PID is answered directly from the device ID, low 48 bits sent high byte
                    // first, after one reserved zero byte.
                    if (PID.PID == 0xF016)
                    {
                        // Set the priority for the acknowledgment.
                        J1939Message.Priority = 7;

                        UInt64 DeviceId = Manager<ISettingsV1, ReadWritePluginManager>.ManagedObject.DeviceID;
                        // Add Flash Alloted Information
                        PID.Add(0); // Reserved
                        PID.Add((byte)(DeviceId >> 40)); //Static Data Field
                        PID.Add((byte)(DeviceId >> 32)); //Static Data Field
                        PID.Add((byte)(DeviceId >> 24)); //Start of 6 byte ASCII ID array
                        PID.Add((byte)(DeviceId >> 16)); 
                        PID.Add((byte)(DeviceId >> 8)); 
                        PID.Add((byte)(DeviceId)); 
                    }
                    else
                    {
                        Key = (0x02000000 | (uint)PID.PID);

                        GetPGNDataValue(Key, PID);

                        // An empty result means the PGN is unknown or has no data, and it is
                        // reported as not supported.
                        if (PID.DataLength == 0)
                        {
                            PIDList[0].PIDInformation = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IJ1939ProprietaryAckV1, J1939ProprietaryAckCodes>(J1939ProprietaryAckCodes.UnsupportedCatExtID);
                        }
                    }
                }
            }

            Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(J1939Message);
        }

        /// <summary>
        /// Gets the flash information PIDs and sets those PID data into the main PID.
        /// </summary>
        private static void GetFlashInformationMessage(IByteDataV1 PIDData)
        {
            IPIDBaseV1 PID;
            IParameterInfoV1 ParameterInfo;
            UInt32 PGN = 0;
            // The flash information layout repeats one key byte, one length byte and then the data
            // bytes, for every mapped PID with a non-zero ID.
            Dictionary<byte, UInt64> Dictionary = HelperFunctions.GetFlashInformationPIDsToIDs(true);

            PIDData.Clear();

            foreach (KeyValuePair<byte, UInt64> p in Dictionary)
            {
                if (p.Value != 0)
                {
                    PGN = 0;

                    if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(p.Value, out ParameterInfo))
                    {
                        PGN = (uint)ParameterInfo.PGNTag;
                    }

                    PIDData.Add(p.Key);

                    PID = GetJ1939PIDValue(p.Value);

                    if (p.Value == 0xFFFFFFF6)
                    {
                        // This identifier gets an extra leading byte before its length is taken,
                        // so the length byte counts that byte too.
                        PID.Insert(0, 0x02);
                    }

                    // Update the parameter grid
                    ReadWritePluginManager.UpdateGrid(DATALINK.J1939,p.Value, PGN, PID.GetAllData());

                    // The length is written as a single byte, so values longer than 255 bytes wrap
                    // the length.
                    PIDData.Add((byte)PID.DataLength);
                    PIDData.AddRange(PID.GetAllData());
                }
            }
        }

        private void SetFlashInformationMessage(IByteDataV1 PIDData)
        {
            IByteDataV1 CopiedPIDData;
            int Length = 0;
            byte Key = 0;
            Dictionary<byte, UInt64> Dictionary = HelperFunctions.GetFlashInformationPIDsToIDs(false);

            PIDData.Copy(out CopiedPIDData);

            // Each pass consumes a key and a length, so the loop always ends. Entries with an
            // unknown key, or fewer bytes left than their length, are skipped without being
            // written.
            while (CopiedPIDData.Count > 0)
            {
                Length = 0;
                Key = CopiedPIDData[0];
                CopiedPIDData.RemoveAt(0);

                if (CopiedPIDData.Count > 0)
                {
                    Length = CopiedPIDData[0];
                    CopiedPIDData.RemoveAt(0);
                }

                if (CopiedPIDData.Count >= Length && Dictionary.ContainsKey(Key))
                {
                    // This views the next Length bytes under a temporary variable name, so they
                    // can be written as one identifier.
                    IByteDataV1 TempPIDData = CopiedPIDData.AddVariable("CurrentIdentifier", 0, Length);

                    this.WritePID(DATALINK.J1939, Dictionary[Key], TempPIDData, true);

                    CopiedPIDData.RemoveVariable("CurrentIdentifier");
                }
                else
                {
                    // The data bytes of an entry that is not written are skipped.
                    for (int i = 0; (i < Length) && (CopiedPIDData.Count > 0); i++)
                    {
                        CopiedPIDData.RemoveAt(0);
                    }
                }
            }
        }

        #region Qualified Data Read Functions

        /// <summary>
        /// Processes the qualified data request from a client application.
        /// </summary>
        /// <param name="MessageToProcess">Message that contains the request.</param>
        /// <returns>State information.</returns>
        [J1939PIDDataQuickProgram(null, new PGN[] { PGN.PDU1UnKnown }, new CommandCodes[] { CommandCodes.READ_EXTENDED_FULL_LENGTH }, "COPY(ReferenceTag, 1) COPY(ParameterType, 1) COPY(ParameterID, 4) COPY(QualifiedDataType, 1)")]
        protected CState ProcessQualifiedRead(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 ReferenceID = PIDData["ReferenceTag"];
            IByteDataV1 DataType = PIDData["ParameterType"];
            IByteDataV1 ID = PIDData["ParameterID"];
            IByteDataV1 QualifiedDataType = PIDData["QualifiedDataType"];

            UInt64 ParameterID = 0x00;
            int dataType = 0;
            IQualifiedDataV1 QualifiedResult = null;
            byte RefID = ReferenceID.GetByte(0);
            IPIDBaseV1 PIDResult;
            UInt32 PGN = 0;

            // Rework the ID to remove prepended 0's.
            while (ID.Count > 0 && ID[0] == 0)
            {
                ID.RemoveAt(0);
            }

            if (ID.Count > 0)
            {
                ParameterID = ID.GetDWORD(0);

                dataType = DataType.GetByte(0);

                // Only parameter types 2 (a PGN, with 0x04000000 added) and 3 (a PID) are handled.
                // Any other type gets the failure response.
                if ((dataType == 2) || (dataType == 3))
                {
                    // Get the PID from the PGN Number, since they have the same ID numbers.
                    if (dataType == 2)
                    {
                        PGN = 0x04000000 | (uint)ParameterID;
                        ParameterID = J1939MemoryAccessProtocol.GetCDLPID(PGN);

                        PIDResult = ReadWriteBase.GetPID(DATALINK.J1939, ParameterID);
                    }
                    else
                    {
                        PIDResult = GetJ1939PIDValue(ParameterID);

                        IParameterInfoV1 ParameterInfo;

                        if (Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetParameterInfo(ParameterID, out ParameterInfo))
                        {
                            PGN = ParameterInfo.PGNTag;
                        }
                    }

                    // Update the parameter grid
                    ReadWritePluginManager.UpdateGrid(DATALINK.J1939, ParameterID, PGN, PIDResult.GetAllData());

                    if (!GetQualifiedData(DATALINK.J1939, ParameterID, (ECMPlugin.Views.Enums.QualifiedDataType)QualifiedDataType.GetByte(0), PIDResult.PIDData, out QualifiedResult))
                    {
                        QualifiedResult = null;
                    }
                }
            }

            // The response reuses the request fields. They are cleared, and the result data is
            // placed in the ParameterType field.
            DataType.Clear();
            ID.Clear();
            QualifiedDataType.Clear();

            // Bit 7 of the reference tag tells success from failure: it is cleared on success and
            // set on failure. The lower 7 bits echo the request.
            if (QualifiedResult != null)
            {
                DataType.AddRange(QualifiedResult.Data.GetAllData());

                RefID = (byte)(RefID & 0x7F);
            }
            else
            {
                RefID = (byte)(RefID | 0x80);
            }

            ReferenceID[0] = RefID;

            Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageToProcess);

            return this;
        }

        #endregion

    }
}
