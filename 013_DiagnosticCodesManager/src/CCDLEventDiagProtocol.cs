using System;
using System.Collections.Generic;
using System.Linq;
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using System.Threading;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// State for the CDL diagnostics and events protocol: answers version, update-rate and clear
    /// requests, and after a diagnostic or event request keeps sending baseline, change and
    /// heartbeat lists of codes on two timers until the state ends.
    /// </summary>
    public class CCDLEventDiagProtocol : CState
    {
        #region Constants

        /// <summary>
        /// This is the minimum update rate for the event/diagnostics updates when DM_PID_EventRequests or
        /// DM_PID_DiagRequests come in.  According to protocol, any update rates spcified by the device,
        /// which are lower than this number, must be updated to this number.
        /// </summary>
        private const int m_MINUPDATERATE = 250;

        /// <summary>
        /// This is the timer id that represents the 
        /// timer for update rate (i.e. unique events). This is the larger 
        /// of the two timers.
        /// 
        /// ID = 0
        /// </summary>
        private const byte m_MAXUPDATETIMERID = 0;

        /// <summary>
        /// The is the timer id that represents the
        /// timer for the minimum update rate. This is the 
        /// shorter of the two timers.
        /// 
        /// ID = 1
        /// </summary>
        private const byte m_MINUPDATETIMERID = 1;

        #endregion - Constants -

        #region Members

        /// <summary>
        /// The number of codes to send in each response to DM_PID_DiagRequests or DM_PID_EventRequests.
        /// </summary>
        protected int m_NumCodesPerMessage; // 5

        /// <summary>
        /// Indicates whether to send an updated diagnostic/event codes list after clearing of codes.
        /// </summary>
        protected bool m_SendUpdateAfterClear; // true

        

        /// <summary>
        /// The message that is being used for transmission by this plugin.
        /// </summary>
        protected IDataLinkMessageV1 m_DeliveryMessage = null;

        /// <summary>
        /// Set once a diagnostic request arrives and never cleared here, so timer expiries keep
        /// sending diagnostic lists from then on.
        /// </summary>
        protected bool m_DiagnosticsOn = false;

        /// <summary>
        /// Set once an event request arrives; like m_DiagnosticsOn it stays set for the life of the
        /// state.
        /// </summary>
        protected bool m_EventOn = false;
        /// <summary>
        /// The list of diagnostics currently active on the ECU.
        /// </summary>
        private List<IDiagnosticCodesV1> m_CurrentDiagCodesList = new List<IDiagnosticCodesV1>();

        /// <summary>
        /// The list of events currently active on the ECU.
        /// </summary>
        private List<IDiagnosticCodesV1> m_CurrentEventCodesList = new List<IDiagnosticCodesV1>();



        /// <summary>
        /// The list of diagnostic codes that have been updated since the last regular or heartbeat transmission.
        /// </summary>
        private List<IDiagnosticCodesV1> m_ChangedDiagCodes = new List<IDiagnosticCodesV1>();

        /// <summary>
        /// The list of event codes that have been updated since the last regular or heartbeat transmission.
        /// </summary>
        private List<IDiagnosticCodesV1> m_ChangedEventCodes = new List<IDiagnosticCodesV1>();

        /// <summary>
        /// Static and created once by the first instance built, so every instance uses the same
        /// mutex. It serializes grid-change updates with list sends.
        /// </summary>
        private static Mutex m_SendMutex;

        #endregion - Members -

        #region Construction

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="Manager">The manager that controls the flow of states within this stack.</param>
        public CCDLEventDiagProtocol(IStateManager Manager) : base(Manager, -1) 
        {
            m_NumCodesPerMessage = 5;
            m_SendUpdateAfterClear = true;

            // The shared mutex is created only once and then kept by every later instance.
            if (m_SendMutex == null)
            {
                Interlocked.CompareExchange(ref m_SendMutex, new Mutex(), null);
            }
        }
        #endregion - Construction -


        #region Methods
        /// <summary>
        /// Called right after State is added to the list of states. 
        /// This function allows the state to perform any 
        /// setup that needs to occur, timers or signals (outside 
        /// of the  constructor of the state). If any errors occur during 
        /// this call, the state can return false and it will be 
        /// removed from the list of active states.
        /// </summary>
        /// <returns>True if the state has been setup to a level where 
        /// the state can become active, False if the state was unable 
        /// to setup itself and is to be removed from the state list.</returns>
        public override bool Start()
        {
            // Must be unsubscribed in End, or the static event keeps this state alive and still
            // feeding its lists after removal.
            CDiagnosticCodesPlugin.DiagnosticChanged += new EventHandler<CDiagnosticsChanged>(frmDiagnosticCodes_GridChanged);
            return base.Start();
        }

        /// <summary>
        /// Called right before the State is removed from the list of 
        /// processable states. This function allows the state to 
        /// perform any clean up that needs to occur, timers or 
        /// signals (outside of the deconstructor) it has open should 
        /// be closed at this point. At the end of this function the 
        /// state will be removed from the list of states, and killed.
        /// </summary>
        public override void End()
        {
            // A new delegate over the same instance method and target compares equal, so this
            // removes the handler that Start added.
            CDiagnosticCodesPlugin.DiagnosticChanged -= new EventHandler<CDiagnosticsChanged>(frmDiagnosticCodes_GridChanged);
            // Both timers are killed so no expiry calls DiagEventCodeDelivery after the state is
            // gone.
            this.KillTimer(m_MINUPDATETIMERID);
            this.KillTimer(m_MAXUPDATETIMERID);
            base.End();
        }

        /// <summary>
        /// This function is really a helper so that the state can determine 
        /// whether it can process the specified message. If there is some other 
        /// state that is better equipped to deal with this message then it will
        /// process, then this state will not be allowed to process the
        /// message anyway.
        /// </summary>
        /// <param name="MessageToProcess">The message to determine if the state can process.</param>
        /// <returns>True if the state can process the message, false if it cannot.</returns>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            List<IPIDBaseV1> CurrentPIDDataList = null;
            ulong PID = 0;
            bool bCanProcess = false;
            


            // Get a list of PID Objects from the message.
            CurrentPIDDataList = MessageToProcess.GetPIDDataList();

            // An empty PID list means the message is refused; only the first PID is looked at, so
            // later PIDs never decide routing.
            if (CurrentPIDDataList.Count > 0)
            {
                // Get the first PID Object in the list.
                PID = CurrentPIDDataList[0].PID;

                if (PID == PIDVersion || PID == PIDUpdateRate ||
                    PID == PIDEventRequest || PID == PIDDiagRequest || PID == PIDClearRequest)
                {
                    bCanProcess = true;
                }
            }

            return bCanProcess;
        }

        //Takes the message that was sent in, cares about where it was sent from.
        //Checks if its already sending Diag Codes or Event Codes (Or both depending on what was set to True in ProcessMessage

        protected virtual void StartCodeDelivery(IDataLinkMessageV1 MessageToProcess, CodeSendType SendType)
        {
            switch (SendType)
            {
                case CodeSendType.Diagnostic:
                    m_DiagnosticsOn = true;
                    break;
                case CodeSendType.Event:
                    m_EventOn = true;
                    break;
            }
            // Only the first request's message becomes the delivery template; later diagnostic or
            // event requests reuse it, so a second client's addressing is not taken.
            if (m_DeliveryMessage == null)
            {
                m_DeliveryMessage = MessageToProcess;
                // The source address is written on the stored request object itself, which is then
                // copied as the template for every outgoing list.
                m_DeliveryMessage.SourceAddress = 0x08;
            }

            // Baseline=true makes the send wait without limit for the mutex, so the first full
            // list is never skipped.
            DiagEventCodeDelivery(true, false, SendType);//only used when you have a Diag/Event request, and starts a baseline message.
        }

        /// <summary>
        /// This function is really a helper so that the state can handle all processing on the message.
        /// (Not in this object stack)
        /// When this function returns the state is automatically terminated.
        /// </summary>
        /// <param name="MessageToProcess">The message to be processed.</param>
        /// <returns>True if the message was processed, false if the message was not processed.</returns>
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState nextState = this;
            ulong PID;
            List<IPIDBaseV1> CurrentPIDDataList = null;
            List<byte> ByteList = null;
            IPIDBaseV1 FirstPIDData = null;
            



            // Get a list of PID Objects from the message.
            CurrentPIDDataList = MessageToProcess.GetPIDDataList();

            if (CurrentPIDDataList.Count > 0)
            {
                // Get the first PID Object in the list.
                FirstPIDData = CurrentPIDDataList[0];

                // When the protocol is turned off every PID the state accepts is answered with two
                // zero bytes instead of being handled.
                if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.SupportCDLEventDiagProtocol )
                {
                    
                    PID = FirstPIDData.PID;

                    if (PID == PIDVersion)
                    {
                        ByteList = new List<byte>(2);
                        ByteList.Add((byte)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventSystemVersionLevel);
                        ByteList.Add((byte)((Convert.ToInt32(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventCodesSupported) << 1) | (Convert.ToInt32(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DiagnosticCodesSupported))));

                    }
                    else if (PID == PIDUpdateRate)
                    {
                        // The rate is only taken when at least two data bytes exist; a shorter
                        // request gets no response at all, because ByteList stays null.
                        if (FirstPIDData.DataLength > 1)
                        {
                            ByteList = new List<byte>(2);
                            // Little-endian: data [0xF4, 0x01] gives 0x01F4 = 500.
                            ushort Rate = (ushort)((FirstPIDData[1] << 8) | FirstPIDData[0]);
                            if (Rate < m_MINUPDATERATE)
                            {
                                Rate = (ushort)m_MINUPDATERATE;
                            }
                            // The stored rate can only go down, never up. A request for 1000 while
                            // 500 is stored still answers 500.
                            if (Rate < Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.UpdateRate)
                            {
                                Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.UpdateRate = Rate;
                            }
                            // The reply echoes the stored rate, low byte first, which may differ
                            // from the requested one.
                            ByteList.Add((byte)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.UpdateRate);
                            ByteList.Add((byte)(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.UpdateRate >> 8));
                        }
                    }
                    else if (PID == PIDClearRequest)
                    {
                        ProcessClearMessage(MessageToProcess);
                    }
                    else if (PID == PIDEventRequest)
                    {
                        StartCodeDelivery(MessageToProcess, CodeSendType.Event);
                    }
                    else if (PID == PIDDiagRequest)
                    {
                        StartCodeDelivery(MessageToProcess, CodeSendType.Diagnostic); 
                    }
	            }
                else
                {
                    // Give them back zeros.
                    ByteList = new List<byte>(2);
                    ByteList.Add(0);
                    ByteList.Add(0);
                }

                // Clear, event and diagnostic requests leave ByteList null because they send their
                // own responses; this keeps them from being answered twice.
                if (ByteList != null)
                {
                    FirstPIDData.UpdateData(ByteList, false);

                    // Call the Response function to send the converted message back out into the world.
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                }
            }

            return nextState;
        }

        /// <summary>
        /// This function is the helper to the ProcessMessage
        /// function for processing any DM_PID_DiagnosticClearRequest 
        /// and DM_PID_EventClearRequest messages. This function 
        /// handles the parsing of the messages, clearing of internal 
        /// variables, and processing the responses.
        /// </summary>
        /// <param name="MessageToProcess"></param>
        private void ProcessClearMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Handles one clear request: finds the matching code, steps its status down one level,
            // and replies with the clear response PID. Bit 0 of the first byte is set when the
            // store reports no change.
            IPIDBaseV1 PIDData = null;
            IDiagnosticCodesV1 NewCode = null;
            IDiagnosticCodesV1 CodeToSend = null;
            int CID = 0;
            byte FMI = 0;
            List<IDiagnosticCodesV1> CurrentCodeList = null;

            IDiagnosticCodesV1 Code=null;
            
            bool bClearAllEvents = false;
            bool bPlugInClearedCode = false;
            bool bHasChanged = false;
            byte CodeSendType = 0;
            

            PIDData = MessageToProcess.PIDData;

            // Requests with fewer than four data bytes are dropped without any reply.
            if (MessageToProcess.PID == PIDClearRequest && PIDData.DataLength >= 4)
            {

                // Top bit of byte 0 clear selects the event codes, with the FMI in the upper 3
                // bits of byte 3. Set selects diagnostics, with the FMI in the low 5 bits.
                if ((PIDData[0] >> 7) == 0)
                {
                    CurrentCodeList = CDiagnosticCodesPlugin.GetATACDLDiagnostics(ECMPlugin.Views.Enums.CDLATAStatusCodes.EvenNoLongerActive, ECMPlugin.Views.Enums.CDLATAStatusCodes.PreviouslyActiveEvent, ECMPlugin.Views.Enums.CDLATAStatusCodes.ActiveEvent);
                    // Byte 3 = 0xA0 gives event FMI 5.
                    FMI = (byte)((int)PIDData[3] >> 5);
                    CodeSendType = 0x07;
                }
                else
                {
                    CurrentCodeList = CDiagnosticCodesPlugin.GetATACDLDiagnostics(ECMPlugin.Views.Enums.CDLATAStatusCodes.previouslyActive, ECMPlugin.Views.Enums.CDLATAStatusCodes.Pending, ECMPlugin.Views.Enums.CDLATAStatusCodes.STATUS_ACTIVECODE);
                    FMI = (byte)(PIDData[3] & 0x1F);
                    CodeSendType = 0x1f;
                }
                if (CurrentCodeList != null)
                {
                    // CID is big-endian: bytes 0x01, 0x2C give 300.
                    CID = (PIDData[1] << 8) | PIDData[2];
                    
                   

                    foreach (IDiagnosticCodesV1  ATAEvent in CurrentCodeList)
                    {
                        if (ATAEvent != null && ATAEvent.CID != null && ATAEvent.FMI != null)
                        {
                            // The stored FMI is masked by the same width (0x07 or 0x1F) before it
                            // is compared with the requested value.
                            if (ATAEvent.CID.CID == CID && (ATAEvent.FMI.FMI & CodeSendType) == FMI)
                            {
                                Code = ATAEvent;
                                break;
                            }
                        }
                    }

                    

                    // No match leaves bHasChanged false, so the reply still goes out, with the
                    // no-change bit set.
                    if (Code != null)
                    {
                        // Each clear moves a status down one level: active or active-event goes to
                        // NotActive, pending to previouslyActive, previously-active-event to
                        // EvenNoLongerActive. Other statuses are left alone.
                        if (Code.Status == (byte)CDLATAStatusCodes.STATUS_ACTIVECODE || Code.Status == (byte)CDLATAStatusCodes.ActiveEvent)
                        {
                            Code.Status = (byte)CDLATAStatusCodes.STATUS_NOTACTIVECODE;
                            bPlugInClearedCode = true;
                        }
                        else if (Code.Status == (byte)CDLATAStatusCodes.Pending)
                        {
                            Code.Status = (byte)CDLATAStatusCodes.previouslyActive;
                            bPlugInClearedCode = true;
                        }
                        else if(Code.Status == (byte)CDLATAStatusCodes.PreviouslyActiveEvent)
                        {
                            Code.Status = (byte)CDLATAStatusCodes.EvenNoLongerActive;
                            bPlugInClearedCode = true;     
                        }

                        if (bPlugInClearedCode)
                        {
                            // The update is fed straight into the grid-change handler so the
                            // cleared code joins the change lists without waiting for the plugin's
                            // own event.
                            bHasChanged = CDiagnosticCodesPlugin.SetATACDLDiagnostic(Code);
                            if (m_SendUpdateAfterClear)
                            {
                                // Two separate copies, so the old and new sides of the change are
                                // not one object that later updates would alias.
                                Code.Copy(out CodeToSend);
                                Code.Copy(out NewCode);
                                
                                frmDiagnosticCodes_GridChanged(this, new CDiagnosticsChanged(CodeToSend, NewCode, ChangeType.Update));
                            }
                        }
                    }
                }

                MessageToProcess.PID = PIDClearResponse;
                // Bit 0 of the first data byte is OR-ed in and the rest of the byte is kept, so
                // the request's selector bit comes back in the reply.
                PIDData[0] = (byte)(Convert.ToByte(!bHasChanged) | PIDData[0]);
                Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);

            }
        }

        /// <summary>
        /// This function handles the delivery of diagnostic and event messages.
        /// </summary>
        protected void DiagEventCodeDelivery(bool Baseline, bool Heartbeat, CodeSendType TypeToSend)
        {
            // Nothing can be sent before any diagnostic or event request has supplied a template
            // message.
            if (m_DeliveryMessage == null)
            {
                return; 
            }
            //If its a baseline its the first time its called, if its a regular send we want to wait for the mutex.  
            int iMutexWaitTime = 0;  
            if (Baseline == true)  
            {  
                iMutexWaitTime = Int32.MaxValue;  
            }

            // Timer-driven sends use a zero wait; if a grid update or another send holds the
            // mutex, this round is skipped.
            if (m_SendMutex.WaitOne(iMutexWaitTime, false))  
            {  
                try{

                    //Will immediately call this function after its initial pass, so we can get the next message out on the wire.  We don't want to have
                    //to wait for the next event to occur.
                    KillTimer(m_MINUPDATETIMERID); 

                    ushort PID = 0;
                    List<byte> ByteList = null;
                    IPIDBaseV1 PIDData;
                    List<IDiagnosticCodesV1> MessageCodeList = null;
                    int CodeIndex = 0;
                    int SequenceNumber = 0;
                    bool bHasSent = false;
                    // Bit 7 marks heartbeat and bit 5 marks baseline.
                    byte SequenceByte = (byte)(Convert.ToInt32(Heartbeat) << 7 | Convert.ToInt32(Baseline) << 5);//this is the SID.  0x20 if its a baseline, 0x80 if its a heartbeat, 0xA0 if its both.
                    byte CodeByte = 0;
                    IDataLinkMessageV1 DMMessage;

                    // A heartbeat sends an empty list: only the sequence number and flag byte go
                    // out.
                    if (Heartbeat == true)
                    {
                        MessageCodeList = new List<IDiagnosticCodesV1>();
                    }

                    switch(TypeToSend)
                    {
                        case CodeSendType.Diagnostic:
                            PID = PIDDiagRequest;
                            if (Baseline == true)
                            {
                                m_CurrentDiagCodesList = CDiagnosticCodesPlugin.GetATACDLDiagnostics(ECMPlugin.Views.Enums.CDLATAStatusCodes.previouslyActive, ECMPlugin.Views.Enums.CDLATAStatusCodes.Pending, ECMPlugin.Views.Enums.CDLATAStatusCodes.STATUS_ACTIVECODE);
                                MessageCodeList = m_CurrentDiagCodesList;
                            }
                            else if (Heartbeat == false)
                            {
                                MessageCodeList = m_ChangedDiagCodes;
                            }
                            SequenceNumber = (int)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DiagnosticSequenceNumber;
                            break;

                        case CodeSendType.Event:
                            PID = PIDEventRequest;
                            if (Baseline == true)
                            {
                                m_CurrentEventCodesList = CDiagnosticCodesPlugin.GetATACDLDiagnostics(ECMPlugin.Views.Enums.CDLATAStatusCodes.EvenNoLongerActive, ECMPlugin.Views.Enums.CDLATAStatusCodes.PreviouslyActiveEvent, ECMPlugin.Views.Enums.CDLATAStatusCodes.ActiveEvent);
                                MessageCodeList = m_CurrentEventCodesList;
                            }
                            else if (Heartbeat == false)
                            {
                                MessageCodeList = m_ChangedEventCodes;
                            }
                            SequenceNumber = (int)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventSequenceNumber;
                            break;

                    }
                    // Works on a copy so the stored template keeps its PID and data for later
                    // rounds.
                    m_DeliveryMessage.Copy(out DMMessage); //Copy the Message that we processed

                    DMMessage.PID = PID; // we know if its a diag or event request, set that PID
                    PIDData = DMMessage.PIDData;

                    // An empty change list with no baseline or heartbeat makes the loop below skip
                    // entirely, so nothing is sent and sequence numbers stay put; only the short
                    // timer is re-armed so later changes still go out.
                    if (MessageCodeList.Count == 0 && Heartbeat == false && Baseline == false)
                    {
                        CodeIndex++;
                        SetupTimer(m_MINUPDATETIMERID, m_MINUPDATERATE);
                    }

                    // The <= bound lets an empty baseline or heartbeat still send one frame. When
                    // the codes fill the last frame exactly, the bump at the end of the loop stops
                    // an extra empty frame.
                    while (CodeIndex <= MessageCodeList.Count)
                    {
                        //Clear the Byte List.  This is the list of bytes that we will send as data.
                        ByteList = new List<byte>();

                        //Add the sequence number
                        ByteList.Add((byte)(SequenceNumber % 256));

                        if (Baseline == true)
                        {
                            // Baseline flags: bit 6 on the first frame, bit 4 on the last, bit 0
                            // when the list is empty. With 7 codes and 5 per frame, the first
                            // frame gets 0x60 and the second 0x30.
                            ByteList.Add((byte)(SequenceByte | Convert.ToInt32((CodeIndex == 0)) << 6 | Convert.ToInt32((CodeIndex + m_NumCodesPerMessage >= MessageCodeList.Count)) << 4 | Convert.ToInt32((MessageCodeList.Count == 0))));
                        }
                        else
                        {
                            ByteList.Add(SequenceByte);
                        }
                        int iNoOfCodesSent = 0;
                        // Each code adds 4 bytes: CID high, CID low, an FMI byte for diagnostics,
                        // then the status byte.
                        while (iNoOfCodesSent < m_NumCodesPerMessage && CodeIndex < MessageCodeList.Count)
                        {
                            ByteList.Add((byte)(MessageCodeList[CodeIndex].CID.CID >> 8));
                            ByteList.Add((byte)(MessageCodeList[CodeIndex].CID.CID));
                            CodeByte = 0;
                            if (TypeToSend == CodeSendType.Diagnostic)
                            {
                                ByteList.Add((byte)((MessageCodeList[CodeIndex].FMI.FMI) & 0x1F));
                                
                                // A diagnostic status byte starts at all ones and clears the low
                                // bits: active gives 0xFE, previously active 0xFD, pending 0xFC.
                                // Any other status stays 0xFF.
                                CodeByte = 0xFF;
                                switch ((CDLATAStatusCodes)MessageCodeList[CodeIndex].Status)
                                {
                                    case CDLATAStatusCodes.STATUS_ACTIVECODE:
                                        CodeByte &= 0xfe;
                                        break;
                                    case CDLATAStatusCodes.previouslyActive:
                                        CodeByte &= 0xfd;
                                        break;
                                    case CDLATAStatusCodes.Pending:
                                        CodeByte &= 0xfc;
                                        break;
                                    default:
                                        break;
                                }
                            }
                            else if (TypeToSend == CodeSendType.Event)
                            {
                                
                                // Event FMI goes in bits 5-7, bit 4 flags histogram data, and the
                                // low nibble starts at 0xF. FMI 2, histogram and active gives
                                // 0x5E.
                                CodeByte = (byte)(MessageCodeList[CodeIndex].FMI.FMI<<5);
                                if(MessageCodeList[CodeIndex].HistogramData.Count >0)
                                {
                                    CodeByte |= 0x10;
                                }
                                CodeByte |= 0xF;
                                switch ((CDLATAStatusCodes)MessageCodeList[CodeIndex].Status)
                                {
                                    case CDLATAStatusCodes.ActiveEvent:
                                        CodeByte &= 0xfe;
                                        break;
                                    case CDLATAStatusCodes.PreviouslyActiveEvent:
                                        CodeByte &= 0xfc;
                                        break;
                                    case CDLATAStatusCodes.EvenNoLongerActive:
                                        CodeByte &= 0xfd;
                                        break;
                                    default:
                                        break;
                                }
                            }
                            
                            ByteList.Add(CodeByte);
                            CodeIndex++;
                            iNoOfCodesSent++;
                        }

                        if (bHasSent == false)
                        {
                            bHasSent = true;
                        }


                        PIDData.UpdateData(ByteList, false);

                        // Send the message out.
                        Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(DMMessage);

                        // Increment sequence number.
                        SequenceNumber++;

                        // Pushes CodeIndex past Count after the last code, so the outer loop ends.
                        if (CodeIndex == MessageCodeList.Count)
                        {
                            CodeIndex++;
                        }


                        //     15.5 Messages are sent between the following events:

                        //— Immediately after the client requests a list of DMs

                        //— When a new unique trouble code is logged by the host system

                        //— When the time elapsed since a unique trouble code is logged by the host system

                        //reaches a maximum update rate. The update rate will be specified by the client in

                        //the DM 13 request. If the client does not request a specific update rate, a

                        //frequency of 1 Hz shall be assumed

                        //NOTE: The ‘Maximum Update rate’ is started when the first diagnostic message is received
                        //  as a result of a Unique Event/Diag. Before the second event occurs the max update time
                        //  amount of time must pass. The only exception to this is when the ‘Minimum Update rate’
                        //  time has elapsed, in which case Unique Diag/Event updates are sent immediately.
                    }

                

                    // Save off the last sequence number we used for the next time this function is called.
                    if ((int)TypeToSend == (int)CodeSendType.Diagnostic)
                    {
                        // Saved before the change list is cleared, so the next round carries on
                        // the sequence. Only the low 8 bits go on the wire.
                        Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DiagnosticSequenceNumber = SequenceNumber;
                        if (Heartbeat == false)
                        {
                            m_ChangedDiagCodes.Clear();
                        }
                    }
                    else if (TypeToSend == CodeSendType.Event)
                    {
                        Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventSequenceNumber = SequenceNumber;
                        if (Heartbeat == false)
                        {
                            m_ChangedEventCodes.Clear();
                        }
                    }


                    // Set up the timers only if a message was actually sent, otherwise we are wasting our time.
                    if (bHasSent == true)
                    {
                        // If there is a unique event before this period expires and the update time has not
                        // elapsed, send it immediately and re-load these timers.
                        SetupTimer(m_MINUPDATETIMERID,m_MINUPDATERATE);
                        // Both timers restart after every successful send, so the heartbeat timer
                        // fires only after UpdateRate ms with no other traffic.
                        SetupTimer(m_MAXUPDATETIMERID, Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.UpdateRate);
                    }
                }
                finally  
                {  
                    // Ensure that the Mutex is released.  
                    m_SendMutex.ReleaseMutex();  
                }  
            } 
        }

        /// <summary>
        /// This function is called when one of the update timers has expired.
        /// The max. update timer sends heartbeat messages (when enabled),
        /// the min. update timer sends the changed codes.
        /// </summary>
        /// <param name="TimerID">The ID of the timer that just 
        /// expired.</param>
        protected override void TimeoutElapsed(int TimerID)
        {
            // The max timer only sends heartbeats when they are enabled. The min timer flushes
            // pending changes, and each flush restarts both timers.
            switch (TimerID)
            {
                case m_MAXUPDATETIMERID:
                    if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.HeartbeatMessagesEnabled)
                    {
                        if (m_DiagnosticsOn)
                        {
                            DiagEventCodeDelivery(false, true, CodeSendType.Diagnostic);
                        }
                        if (m_EventOn)
                        {
                            DiagEventCodeDelivery(false, true, CodeSendType.Event);
                        }
                    }
                    break;

                case m_MINUPDATETIMERID:
                    if (m_DiagnosticsOn)
                    {
                        DiagEventCodeDelivery(false, false, CodeSendType.Diagnostic);
                    }
                    if (m_EventOn)
                    {
                        DiagEventCodeDelivery(false, false, CodeSendType.Event);
                    }
                    break;
            }
        }

        /// <summary>
        /// This function is a helper function to the
        /// Start function.  This function handles the test cases where
        /// there is a DTC changing on the grid (MIL, client clear from
        /// the Diagnostics and Events library view)
        /// </summary>
        /// <param name="sender">The object sending the notification.</param>
        /// <param name="e"> The arguments to be accompanied with the
        /// notification.</param>
        private void frmDiagnosticCodes_GridChanged(object sender, CDiagnosticsChanged e)
        {
            // Updates keep the old CID and FMI as the lookup key, so a code whose identity changes
            // is found under its old entry.
            IDiagnosticCodesV1 NewCode = e.NewDiagnostic;
            IDiagnosticCodesV1 OldCode = e.OldDiagnostic;
            int CID = 0;
            byte FMI = 0;
            IDiagnosticCodesV1 Code = null;

            switch (e.TypeOfChange)
            {
                case ChangeType.Add:
                    Code = NewCode;
                    CID = Code.CID.CID;
                    FMI = Code.FMI.FMI;
                    break;
                case ChangeType.Delete:
                    Code = OldCode;
                    CID = Code.CID.CID;
                    FMI = Code.FMI.FMI;
                    break;
                case ChangeType.Update:
                    Code = NewCode;
                    if(OldCode == null)
                    {
                        throw new ArgumentNullException("IDiagnosticCodesV1 OldCode");
                    }
                    CID = OldCode.CID.CID;
                    FMI = OldCode.FMI.FMI;
                    break;
            }
            if(Code == null)
            {
                throw new ArgumentNullException("IDiagnosticCodesV1 Code");
            }
            // Waits without limit; a send in progress holds the mutex, so the lists never change
            // mid-send.
            if(m_SendMutex.WaitOne())  
            {  
                try{

                    UpdateChangedList(CID, FMI, Code, e.TypeOfChange);
                    UpdateCurrentList(CID, FMI, Code, e.TypeOfChange);

                }
                finally  
                {  
                    // Ensure that the Mutex is released.  
                    m_SendMutex.ReleaseMutex();  
                }  
            }
        }

        /// <summary>
        /// This function determines whether an IDiagnosticCodesV1 has a 
        /// diagnostic or event status.  This is required to determine 
        /// the actions of these functions.
        /// </summary>
        /// <param name="Code"></param>
        /// <returns></returns>
        private CodeSendType GetCodeType(CDLATAStatusCodes Code)
        {
            // Any status outside the six listed, such as NotActive, counts as Diagnostic.
            CodeSendType CodeType = CodeSendType.Diagnostic;
            switch (Code)
            {
                case CDLATAStatusCodes.STATUS_ACTIVECODE:
                case CDLATAStatusCodes.Pending:
                case CDLATAStatusCodes.previouslyActive:
                    CodeType = CodeSendType.Diagnostic;
                    break;
                case CDLATAStatusCodes.ActiveEvent:
                case CDLATAStatusCodes.PreviouslyActiveEvent:
                case CDLATAStatusCodes.EvenNoLongerActive:
                    CodeType = CodeSendType.Event;
                    break;
            }
            return CodeType;
        }

        /// <summary>
        /// This function determines if an IDiagnosticCodesV1 object with specified CID and FMI exists in the current 
        /// DiagnosticCodes list if CodeTypeToCheck is CodeSendType.Diagnostic, or the current Event Codes list if 
        /// CodeTypeToCheck is CodeSendType.Event.
        /// </summary>
        /// <param name="CID"></param>
        /// <param name="FMI"></param>
        /// <param name="CodeTypeToCheck"></param>
        /// <returns></returns>
        private bool IsCodeInCurrentList(int CID, byte FMI, CodeSendType CodeTypeToCheck)
        {

            List<IDiagnosticCodesV1> CurrentCodesList;
            bool bFoundDTC = false;
            if(CodeTypeToCheck == CodeSendType.Diagnostic)
            {
                CurrentCodesList = m_CurrentDiagCodesList;
            }
            else
            {
                CurrentCodesList = m_CurrentEventCodesList;
            }
            foreach(IDiagnosticCodesV1 Code in CurrentCodesList)
            {
                if(Code != null && Code.CID!=null && Code.FMI != null)
                {
                    if(Code.CID.CID == CID && Code.FMI.FMI == FMI)
                    {
                        bFoundDTC = true;
                        break;
                    }
                }
            }
            return bFoundDTC;
        }

        /// <summary>
        /// This function updates the List of Diagnostic/Event Codes that will be included in the next transmission for DM1/DM2 or DM4.
        /// 
        /// Diagnostic events that occur in the same message cycle as an event result in both the event and the diagnostic being saved to different lists.
        /// Note that the list that the event is inserted into, may not be the list that the Diagnostic is inserted into.  Both a diagnostic and event are inserted in the event that the 
        /// item is changed to one, that is already supposed to be in the list.  For example for 
        /// event codes, if the event clears and gets back to the diagnostic list, it will still be present in the event list to 
        /// insure the clear of the event gets out.
        /// </summary>
        /// <param name="CID"></param>
        /// <param name="FMI"></param>
        /// <param name="Code"></param>
        /// <param name="TypeOfChange"></param>
        private void UpdateChangedList(int CID, byte FMI, IDiagnosticCodesV1 Code, ChangeType TypeOfChange)
        {
            List<IDiagnosticCodesV1> RelevantList;
            List<IDiagnosticCodesV1> OppositeTypeList ;
            IDiagnosticCodesV1 CodeToUpdate=null;
            // Reads Code.Status before the null check below, so a null Code throws
            // NullReferenceException here, not ArgumentNullException.
            CodeSendType RelevantCodeType = GetCodeType((CDLATAStatusCodes)Code.Status);
            CodeSendType OppositeCodeType;
            bool bDelete = (TypeOfChange == ChangeType.Delete);
            if (Code == null)
            {
                throw new ArgumentNullException("IDiagnosticCodesV1 Code");
            }
            if (RelevantCodeType == CodeSendType.Diagnostic)
            {
                RelevantList = m_ChangedDiagCodes;
                OppositeTypeList = m_ChangedEventCodes;
                OppositeCodeType = CodeSendType.Event;
            }
            else
            {
                RelevantList = m_ChangedEventCodes;
                OppositeTypeList = m_ChangedDiagCodes;
                OppositeCodeType = CodeSendType.Diagnostic;
            }
            
            // At most two passes: the list matching the code's type, then the opposite list, but
            // only if the key is in that type's current list. The second pass always acts as a
            // delete.
            for (int i = 0; i < 2; i++)
            {
                foreach (IDiagnosticCodesV1 CodeInList in RelevantList)
                {
                    if (CodeInList != null && CodeInList.CID != null && CodeInList.FMI != null)
                    {
                        if (CodeInList.CID.CID == CID && CodeInList.FMI.FMI == FMI)
                        {
                            CodeToUpdate = CodeInList;
                            break;
                        }
                    }
                }

                if (CodeToUpdate != null)
                {
                    if (!bDelete)
                    {
                        CodeToUpdate.Copy(Code);
                    }
                }
                else
                {
                    // A key that differs from Code's own CID/FMI means the identity changed: a
                    // NotActive entry under the old key is queued so the old code's clearing gets
                    // out too.
                    if (Code.CID.CID != CID || Code.FMI.FMI != FMI)
                    {
                        //This item changed from a Diagnostic to an Event, so we need to move the fault that changed
                        Code.Copy(out CodeToUpdate);

                        CodeToUpdate.CID.CID = CID;
                        CodeToUpdate.FMI.FMI = FMI;
                        CodeToUpdate.Status = (byte)CDLATAStatusCodes.STATUS_NOTACTIVECODE;

                        RelevantList.Add(CodeToUpdate);

                    }
                    //This change means a new item has been added, and not active yet, and needs an inactive entry before we send the active event/diagnostic
                    Code.Copy(out CodeToUpdate);
                   
                    RelevantList.Add(CodeToUpdate);
                }
                
                if (bDelete)
                {
                    CodeToUpdate.Status = (byte)CDLATAStatusCodes.STATUS_NOTACTIVECODE;
                }
                bDelete = true;
                if (!IsCodeInCurrentList(CID, FMI, OppositeCodeType))
                {
                    break;
                }
                RelevantList = OppositeTypeList;
                // Mutates the caller's Code to the old key; UpdateCurrentList then receives that
                // altered Code.
                Code.CID.CID = CID;
                Code.FMI.FMI = FMI;

                CodeToUpdate=null;

                //Do the same thing for the other list.  

            }
        }

        /// <summary>
        /// This function is a helper to the update of the 
        /// current diagnostic and event codes list. This function is 
        /// called in the same situations as UpdateChangedList.  This function determines the current
        /// list of inactive/active diagnostic and event codes.  
        /// For events, all faults are stored in one list even if its 
        /// going to a cleared and returns to normal state.
        /// 
        /// 
        /// </summary>
        private void UpdateCurrentList(int CID, byte FMI, IDiagnosticCodesV1 Code, ChangeType TypeOfChange)
        {
            List<IDiagnosticCodesV1> RelevantList;
            List<IDiagnosticCodesV1> OppositeTypeList;
            IDiagnosticCodesV1 CodeToUpdate = null;

            if(Code==null)
            {
                throw new ArgumentNullException("IDiagnosticCodesV1 Code");
            }
            if (GetCodeType((CDLATAStatusCodes)Code.Status) == CodeSendType.Diagnostic)
            {
                RelevantList = m_CurrentDiagCodesList;
                OppositeTypeList = m_CurrentEventCodesList;
            }
            else
            {
                RelevantList = m_CurrentEventCodesList;
                OppositeTypeList = m_CurrentDiagCodesList;
            }

            //First determine if the code we are about to change currently exists in the list.
            foreach (IDiagnosticCodesV1 CodeInList in RelevantList)
            {
                if (CodeInList != null && CodeInList.CID != null && CodeInList.FMI != null)
                {
                    if (CodeInList.CID.CID == CID && CodeInList.FMI.FMI == FMI)
                    {
                        //The code currently exists in the list.
                        CodeToUpdate = CodeInList;
                        break;
                    }
                }
            }


            if (TypeOfChange == ChangeType.Delete)
            {
                //Now remove the code.
                if (CodeToUpdate != null)
                {
                    RelevantList.Remove(CodeToUpdate);
                }

            }
            else
            {
                if (CodeToUpdate != null)
                {
                    CodeToUpdate.Copy(Code);
                }
                else
                {
                    Code.Copy(out CodeToUpdate);
                    RelevantList.Add(CodeToUpdate);
                }
            }

            // A key that now belongs to one type is dropped from the other type's current list, so
            // it is never listed as both.
            for (int i = 0; i < OppositeTypeList.Count; i++)
            {
                if (OppositeTypeList[i] != null && OppositeTypeList[i].CID!=null && OppositeTypeList[i].FMI!=null)
                {
                    if (OppositeTypeList[i].CID.CID == CID && OppositeTypeList[i].FMI.FMI == FMI)
                    {
                        OppositeTypeList.RemoveAt(i);
                        break;
                    }
                }
            }

        }

        #endregion - Methods -

        #region Properties
        protected virtual ushort PIDVersion
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_Version;
            }
        }

        protected virtual ushort PIDUpdateRate
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_SetUpdateRate;
            }
        }

        protected virtual ushort PIDDiagRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_DiagRequest;
            }
        }

        protected virtual ushort PIDEventRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_EventRequest;
            }
        }

        protected virtual ushort PIDClearRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_ClearRequest;
            }
        }

        protected virtual ushort PIDClearResponse
        {
            get
            {
                return (ushort)ECMPlugin.Views.CDLCodes.DMPIDs.DM_PID_ClearResponse;
            }
        }
        #endregion - Properties -
    }
}
