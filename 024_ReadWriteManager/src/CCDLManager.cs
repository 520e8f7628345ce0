/*
 * Answers CDL read and write requests as a state in the EPS state system, working only on the
 * first PID each message carries. Start caches an address from the device ID, and ProcessMessage
 * puts it into messages that have no destination. Reads fill the PID from stored values or
 * settings. Writes store the PID and may start a password state or change the locked parameter
 * list. Both refresh the grid, copy the tattle-tale flag when the PID has that attribute, and send
 * the reply through the plugin host. Qualified reads and override initialization go to attributed
 * quick-program methods, and the latter starts the override state.
 */
namespace ReadWriteManager
{
    using System.Collections.Generic;
    using Common;
    using Common.States;
    using Common.Static.Managers;
    using ECMPlugin.Views;
    using ECMPlugin.Views.CDLCommandCodes;
    using ECMPlugin.Views.Enums;
    using ECMPlugin.Views.Interfaces;

    /// <summary>
    /// This class monitors the CDL communication,
    /// and handles CDL Version 1 messages.
    /// </summary>
    internal class CCDLManager : ReadWriteBase
    {
        /// <summary>
        /// The ECU address.
        /// </summary>
        private static byte m_Address;

        /// <summary>
        /// Initializes an instance of the CCDLManager class.
        /// </summary>
        /// <param name="StateManager">A reference to the state manager
        /// that is used by the EPS state system.</param>
        public CCDLManager(IStateManager StateManager)
            : base(StateManager, -1)
        {
        }

        /// <summary>
        /// Starts the object.
        /// </summary>
        /// <returns>true if successful, otherwise false.</returns>
        public override bool Start()
        {
            // m_Address is static, so this value is shared by every instance. It is the byte in
            // bits 40 to 47 of DeviceID, so DeviceID 0x00001A2B3C4D5E6F gives 0x1A. ProcessMessage
            // relies on it being set before messages arrive.
            m_Address = (byte)(CManager<ISettingsV1>.ManagedObject.DeviceID >> 40);
            return base.Start();
        }

        /// <summary>
        /// Determines whether a message can be processed or not.
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <returns>true is the message can be processed, otherwise false.</returns>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // The base class decides first. When it refuses, this fallback still accepts any read
            // or write request whose PID list holds at least one entry.
            bool ReturnValue = base.CanProcessMessage(MessageToProcess);

            if (!ReturnValue)
            {
                if (MessageToProcess.IsReadRequest || MessageToProcess.IsWriteRequest)
                {
                    List<IPIDBaseV1> PIDDataList = MessageToProcess.GetPIDDataList();

                    if (PIDDataList.Count > 0)
                    {
                        ReturnValue = true;
                    }
                }
            }
            return ReturnValue;
        }

        /// <summary>
        /// Processes the read and write requests.
        /// </summary>
        /// <param name="MessageToProcess">The message to process</param>
        /// <returns>The next state to process.</returns>
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // The method always returns this state, so handling a message never ends or replaces
            // it; new states are started through Manager instead.
            CState ReturnValue = this;

            // A destination address of 0 is replaced by the cached ECU address before the request
            // is handled.
            if (MessageToProcess.DestinationAddress == 0)
            {
                MessageToProcess.DestinationAddress = m_Address;
            }

            if (MessageToProcess.IsReadRequest)
            {
                // Only the first PID in the list is answered, and any others are ignored. A read
                // with an empty list gets no response.
                List<IPIDBaseV1> PIDDataList = MessageToProcess.GetPIDDataList();

                if (PIDDataList.Count > 0)
                {
                    IPIDBaseV1 PID = PIDDataList[0];

                    // The data is cleared first so each branch builds the reply from nothing, and
                    // an UnqualifiedValue read is answered with this empty data.
                    PID.ClearData();

                    if (PID.PID == (uint)PIDs.UnqualifiedValue || PID.PID == (uint)PIDs.J1587_Unique_Test_ID)
                    {
                        if (PID.PID == (uint)PIDs.UnqualifiedValue)
                        {
                        }
                        else
                        {
                            // The unique test ID reply is a 0 byte followed by the six low bytes
                            // of DeviceID, most significant first. DeviceID 0x00001A2B3C4D5E6F
                            // gives 00 1A 2B 3C 4D 5E 6F, and the cached address is refreshed from
                            // the same value.
                            var DeviceID = CManager<ISettingsV1>.ManagedObject.DeviceID;

                            m_Address = (byte)(DeviceID >> 40);
                            PID.Add(0);
                            PID.Add((byte)(DeviceID >> 40));
                            PID.Add((byte)(DeviceID >> 32));
                            PID.Add((byte)(DeviceID >> 24));
                            PID.Add((byte)(DeviceID >> 16));
                            PID.Add((byte)(DeviceID >> 8));
                            PID.Add((byte)DeviceID);
                        }
                    }
                    else if (PID.PID == (uint)PIDs.SecurityCodeRequestLevel)
                    {
                        // The current security level from settings is returned as a single byte.
                        PID.Add((byte)CManager<ISettingsV1>.ManagedObject.SecurityLevel);
                    }
                    else if (PID.PID == (uint)FactoryPIDs.LockedParameterList)
                    {
                        PID.Copy(GetPID(DATALINK.CDL, PID.PID));

                        //Two leading bytes because the write requires them
                        PID.Insert(0, 1);
                        // A stored list 10 20 is therefore answered as 01 01 10 20.
                        PID.Insert(0, 1);
                    }
                    else
                    {
                        // Every other PID is answered with the value stored for it on the CDL data
                        // link.
                        PID.Copy(GetPID(DATALINK.CDL, PID.PID));
                    }

                    ReadWritePluginManager.UpdateGrid(DATALINK.CDL, PID.PID, 0, PID.GetAllData());
                    // The tattle-tale flag is copied to the message only when the database has
                    // attributes for the PID and they mark it as tattle-tale.
                    if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDAttributes(DATALINK.CDL, PID.PID, out IPIDAttributeV1 PIDAttributes))
                    {
                        if (PIDAttributes.TattleTale)
                        {
                            this.SetTattleTale(PID, MessageToProcess);
                        }
                    }
                    CManager<IPluginHostV1>.ManagedObject.Response(MessageToProcess);
                }
            }
            else if (MessageToProcess.IsWriteRequest)
            {
                List<IPIDBaseV1> PIDDataList = MessageToProcess.GetPIDDataList();

                if (PIDDataList.Count > 0)
                {
                    IPIDBaseV1 PID = PIDDataList[0];

                    // These three PIDs only trigger extra work before the common write below; they
                    // are still written and echoed like any other PID.
                    if (PID.PID == (uint)PIDs.SecurityCodeRequestUnlock)
                    {
                        // The password state is started at MediumHigh priority with the request
                        // bytes and the PIDs it answers and checks. This method then carries on
                        // and writes the request PID as usual.
                        Manager.StartNewState(new CPasswordManager(Manager, PID.GetAllData(), (uint)PIDs.SecurityCodeResponseUnlockKey, (uint)FactoryPIDs.InterlockA, (uint)FactoryPIDs.InterlockB), StatePriority.MediumHigh);
                    }
                    else if (PID.PID == (uint)FactoryPIDs.LockParameters)
                    {
                        // Lock and unlock requests pass their data to the LockedParameterList
                        // handling, adding or removing entries.
                        this.HandleLockedParameterList(DATALINK.CDL, PID.GetAllData(), (uint)FactoryPIDs.LockedParameterList, ParamOperation.Add);
                    }
                    else if (PID.PID == (uint)FactoryPIDs.UnlockParameters)
                    {
                        this.HandleLockedParameterList(DATALINK.CDL, PID.GetAllData(), (uint)FactoryPIDs.LockedParameterList, ParamOperation.Remove);
                    }

                    // After the write, the PID is reloaded from storage, so the grid and the
                    // response show the stored value rather than the bytes received.
                    this.WritePID(DATALINK.CDL, PID.PID, PID, true);
                    PID.Copy(GetPID(DATALINK.CDL, PID.PID));

                    ReadWritePluginManager.UpdateGrid(DATALINK.CDL, PID.PID, 0, PID.GetAllData());
                    if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDAttributes(DATALINK.CDL, PID.PID, out IPIDAttributeV1 PIDAttributes))
                    {
                        if (PIDAttributes.TattleTale)
                        {
                            this.SetTattleTale(PID, MessageToProcess);
                            // A tattle-tale write also calls UpdateTotalTattleTale for the
                            // J1587_MID128_89 PID, which a read does not do.
                            this.UpdateTotalTattleTale(DATALINK.CDL, (uint)PIDs.J1587_MID128_89);
                        }
                    }
                }

                // Unlike a read, a write request is answered even when its PID list is empty.
                CManager<IPluginHostV1>.ManagedObject.Response(MessageToProcess);
            }
            return ReturnValue;
        }

        /// <summary>
        /// Leading zero bytes are stripped before the base class handles the list, so 00 00 05 07
        /// is passed on as 05 07, and a list of only zeros becomes empty.
        /// </summary>
        protected override void HandleLockedParameterList(DATALINK DataLink, List<byte> PIDToProcess, ulong PIDLockedParams, ParamOperation Operation)
        {
            while (PIDToProcess.Count > 0 && PIDToProcess[0] == 0)
            {
                PIDToProcess.RemoveAt(0);
            }

            base.HandleLockedParameterList(DataLink, PIDToProcess, PIDLockedParams, Operation);;
        }

        /// <summary>
        /// Processes a qualified read.
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <param name="PIDData">The quick program PID data.</param>
        /// <returns>The next state to process.</returns>
        [CDLPIDDataQuickProgram(null, new CommandCodes[] { CommandCodes.QUALIFIED_READ }, "COPY(EndOfMessage)", new object[] { })]
        protected CState ProcessQualifiedRead(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            ulong PID;
            ulong QualifiedDataTypeValue;
            IQualifiedDataV1 QualifiedData;

            // The quick program copies everything up to the end of the message into EndOfMessage.
            // Clearing it leaves only the qualified data in the reply.
            IByteDataV1 EndOfMessage = PIDData["EndOfMessage"];

            EndOfMessage.Clear();

            // The 64-bit message PID holds the PID in its low 32 bits and the qualified data type
            // in its high 32 bits. Only types whose upper 16 bits are 0xF842 are handled, and a
            // PID whose low 16 bits are zero is shifted down, so 0xF842000300120000 gives PID 0x12
            // and type 3.
            PID = 0xFFFFFFFF & MessageToProcess.PID;
            QualifiedDataTypeValue = MessageToProcess.PID >> 32;
            if ((QualifiedDataTypeValue & 0xFFFF0000) == 0xF8420000)
            {
                if ((PID & 0xFFFF) == 0)
                {
                    PID >>= 16;
                }
                var PIDData1 = GetPID(DATALINK.CDL, PID);
                ReadWritePluginManager.UpdateGrid(DATALINK.CDL, PID, 0, PIDData1.GetAllData());
                // A response is sent only when qualified data is found; otherwise the request gets
                // no reply here.
                if (GetQualifiedData(DATALINK.CDL, PID, (QualifiedDataType)(QualifiedDataTypeValue & 0xFFFF), PIDData1.PIDData, out QualifiedData))
                {
                    EndOfMessage.AddRange(QualifiedData.Data.GetAllData());
                    CManager<IPluginHostV1>.ManagedObject.Response(MessageToProcess);
                }
            }
            return this;
        }

        /// <summary>
        /// Processes a PID 61457.
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <param name="PIDData">The quick program PID data.</param>
        /// <returns>The next state to process.</returns>
        [PIDDataQuickProgram(new ulong[] { (uint)FactoryPIDs.OverrideInitialization }, "COPY(Interlock, 1)", new object[] { })]
        protected CState ProcessOverrideInitialization(IDataLinkMessageV1 MessageToProcess, IByteDataV1 PIDData)
        {
            IByteDataV1 Interlock = PIDData["Interlock"];

            // Only an interlock byte of 0xAA starts the override state, at MediumHigh priority.
            // The request is answered whatever the byte holds.
            if (Interlock.GetByte(0) == 0xAA)
            {
                Manager.StartNewState(new CCDLOverrideManager(Manager), StatePriority.MediumHigh);
            }

            CManager<IPluginHostV1>.ManagedObject.Response(MessageToProcess);
            return this;
        }
		
		private void SetTattleTale(IPIDBaseV1 PID, IDataLinkMessageV1 MessageToProcess)
		{
            // A null PID throws ArgumentNullException, and messages that are not ICDLMessageV1 are
            // left unchanged.
            if (PID == null)
            {
                throw new System.ArgumentNullException("SetTattleTale::PID");
            }

			var msg = MessageToProcess as ICDLMessageV1;
			if (msg != null)
			{
				msg.TattleTale = PID.TattleTale;
			}
		}
    }
}
