/*
 * Handles CDL override writes in a separate state that CCDLManager starts. It takes only write
 * requests for OverrideInitialization or for PIDs whose database attributes allow override, and
 * then only if the base class also accepts them. Interlock writes either keep the state alive by
 * resetting its kill timer or end it. Override writes set or clear the Overridden flag of a PID
 * and of a linked PID, store the data and record each overridden tag. End clears the flag on every
 * recorded PID and writes it back before the base class ends the state.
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

    internal class CCDLOverrideManager : ReadWriteBase
    {
        /// <summary>
        /// This dictionary works as a set of overridden PID tags, with each key mapping to itself.
        /// Tags are added when an override turns on and removed when it turns off.
        /// </summary>
        private Dictionary<ulong, ulong> m_OverriddenPIDs = new Dictionary<ulong, ulong>();

        /// <summary>
        /// Initializes an instance of the CCDLOverrideManager class.
        /// </summary>
        /// <param name="StateManager">A reference to the state manager
        /// that is used by the EPS state system.</param>
        public CCDLOverrideManager(IStateManager StateManager)
            : base(StateManager, 4000)
        {
        }

        public override void End()
        {
            // For each recorded tag, the flag is cleared and the PID written back only if the
            // database still holds it as overridden.
            foreach (ulong PIDTag in m_OverriddenPIDs.Keys)
            {
                if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDValue(DATALINK.CDL, PIDTag, out IPIDBaseV1 PID))
                {
                    if (PID.Overridden)
                    {
                        PID.Overridden = false;
                        this.WritePID(DATALINK.CDL, PIDTag, PID, true);
                    }
                }
            }

            base.End();
        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Reads are never accepted. The PID filter runs first, and only a message that passes
            // it is offered to the base class.
            bool ReturnValue = false;

            if (MessageToProcess.IsWriteRequest)
            {
                if (MessageToProcess.PID == (uint)FactoryPIDs.OverrideInitialization)
                {
                    ReturnValue = true;
                }
                else
                {
                    if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDAttributes(DATALINK.CDL, MessageToProcess.PID, out IPIDAttributeV1 PIDAttributes))
                    {
                        if (PIDAttributes.Override)
                        {
                            ReturnValue = true;
                        }
                    }
                }
            }

            if (ReturnValue)
            {
                ReturnValue = base.CanProcessMessage(MessageToProcess);
            }

            return ReturnValue;
        }

        /// <summary>
        /// Processes a PID 61457.
        /// </summary>
        /// <param name="MessageData">The quick program message data.</param>
        /// <returns>The next state to process.</returns>
        [PIDDataQuickProgram(new ulong[] { (uint)FactoryPIDs.OverrideInitialization }, "COPY(Interlock, 1)", new object[] { })]
        protected CState ProcessOverrideInitialization(CQuickProgramMessageData MessageData)
        {
            IDataLinkMessageV1 Message = MessageData.Message;
            IByteDataV1 PIDData = MessageData.PIDData;

            IByteDataV1 Interlock = PIDData["Interlock"];
            CState ReturnValue = this;

            // 0xAA resets the kill timer and keeps the state alive. 0 ends the state and returns
            // whatever EndState gives. Any other value changes nothing, but every interlock write
            // is still answered and marked StopProcessingThisMessage.
            if (Interlock.GetByte(0) == 0xAA)
            {
                this.ResetKillTimer();
            }
            else if (Interlock.GetByte(0) == 0)
            {
                ReturnValue = Manager.EndState(this.StateID);
            }

            CManager<IPluginHostV1>.ManagedObject.Response(Message);
            MessageData.Instructions = MessageProcessingInstructions.StopProcessingThisMessage;
            return ReturnValue;
        }

        [CDLPIDDataQuickProgram(null, new CommandCodes[] { CommandCodes.WRITE }, "COPY(Data)", new object[] { })]
        protected CState ProcessOverridePID(CQuickProgramMessageData MessageData)
        {
            IByteDataV1 Data = MessageData.PIDData["Data"];
            IPIDAttributeV1 PIDAttributes;

            if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDAttributes(DATALINK.CDL, MessageData.Message.PID, out PIDAttributes))
            {
                // Writes to PIDs without the Override attribute get no response and leave the
                // message instructions unchanged.
                if (PIDAttributes.Override)
                {
                    IItemAttributeV1 ItemAttributes;
                    ulong PIDTag;
                    uint ItemTag;

                    // The loop makes two passes. Pass 0 finds a linked PID by parsing the item's
                    // CustomString as an item tag and taking that item's PIDTag, and pass 1 uses
                    // the written PID itself. A failed lookup leaves the tag at 0 and skips the
                    // pass, and a tag with no stored value is skipped by continue.
                    for (int i = 0; i < 2; i++)
                    {
                        PIDTag = 0;
                        switch (i)
                        {
                            case 0:
                                if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetItemAttributeFromPID(DATALINK.CDL, MessageData.Message.PID, out ItemAttributes))
                                {
                                    if (CConversions.TryStringToUInt32(ItemAttributes.CustomString, out ItemTag))
                                    {
                                        if (CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetItemAttributesFromItemTag(DATALINK.CDL, ItemTag, out ItemAttributes))
                                        {
                                            PIDTag = ItemAttributes.PIDTag;
                                        }
                                    }
                                }
                                break;

                            case 1:
                                PIDTag = MessageData.Message.PID;
                                break;
                        }

                        if (PIDTag > 0)
                        {
                            if (!CManager<IPluginDatabaseInterfaceV1>.ManagedObject.GetPIDValue(DATALINK.CDL, PIDTag, out IPIDBaseV1 PID))
                            {
                                continue;
                            }
                            // The high bit of the most significant data byte (the last one when
                            // LSBFirst is set) turns the override on, and a clear bit turns it
                            // off. Each PID is tracked once, so it can be released in End.
                            if ((Data.GetByte(PIDAttributes.LSBFirst ? Data.Count - 1 : 0) & 128) == 128)
                            {
                                if (!PID.Overridden)
                                {
                                    PID.Overridden = true;
                                }
                                if (!m_OverriddenPIDs.ContainsKey(PIDTag))
                                {
                                    m_OverriddenPIDs.Add(PIDTag, PIDTag);
                                }
                            }
                            else
                            {
                                if (PID.Overridden)
                                {
                                    PID.Overridden = false;
                                }
                                if (m_OverriddenPIDs.ContainsKey(PIDTag))
                                {
                                    m_OverriddenPIDs.Remove(PIDTag);
                                }
                            }
                            PID.ClearData();
                            PID.AddRange(Data.GetAllData());
                            // Only the linked PID has the high bit of its most significant byte
                            // cleared; the written PID keeps the bytes as received. With LSBFirst
                            // false and data 85 10, the override turns on, the linked PID stores
                            // 05 10 and the written PID stores 85 10.
                            if (i == 0 && PID.DataLength > 0)
                            {
                                if (PIDAttributes.LSBFirst)
                                {
                                    PID[PID.DataLength - 1] = (byte)(PID[PID.DataLength - 1] & 0x7F);
                                }
                                else
                                {
                                    PID[0] = (byte)(PID[0] & 0x7F);
                                }
                            }
                            this.WritePID(DATALINK.CDL, PIDTag, PID, true);
                        }
                    }
                    // The response is sent once after both passes, even if neither pass found a
                    // PID.
                    CManager<IPluginHostV1>.ManagedObject.Response(MessageData.Message);
                    MessageData.Instructions = MessageProcessingInstructions.StopProcessingThisMessage;
                }
            }
            return this;
        }
    }
}
