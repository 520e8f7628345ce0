using System;
using System.Collections.Generic;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using Common.States;
using UnversionedData.Functions;


namespace DiagnosticCodesManager
{
    /// <summary>
    /// Class to handle the event diag additional information protocol for CDL.
    /// </summary>
    public class CCDLEventDiagAdditionalInfoProtocol : CState
    {

        #region Internal Fields

        /// <summary>
        /// The current selected code.
        /// </summary>
        protected CodeSendType m_SelectedCode;

        /// <summary>
        /// Number of groups per message.
        /// </summary>
        protected int m_NumGroupsPerMessage;

        #endregion

        /// <summary>
        /// Constructor.
        /// </summary>
        public CCDLEventDiagAdditionalInfoProtocol(IStateManager Manager)
            : base(Manager, -1)
        {
            // The selection starts as Diagnostic until a select request changes it, and the CDL
            // protocol sends one group per response message.
            m_SelectedCode = CodeSendType.Diagnostic;
            m_NumGroupsPerMessage = 1;
        }

        /// <summary>
        /// Can process the message to be processed.
        /// </summary>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool CanProcess = false;
            List<IPIDBaseV1> Datas;
            UInt64 PID = 0;

            Datas = MessageToProcess.GetPIDDataList();
            // An empty PID list leaves the message unclaimed.
            if (Datas.Count > 0)
            {
                PID = Datas[0].PID;
                if (PID == PIDAdditionalGroups || PID == PIDAdditionalSelect || PID == PIDEventRequest || PID == PIDDiagRequest)
                {
                    CanProcess = true;
                }
            }

            return CanProcess;
        }

        /// <summary>
        /// Handle the message.
        /// </summary>
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState RetVal = this;
            UInt64 PID;
            List<IPIDBaseV1> Datas;
            List<byte> ResponseData = null;
            IPIDBaseV1 DataRead = null;

            Datas = MessageToProcess.GetPIDDataList();
            if (Datas.Count > 0)
            {
                DataRead = Datas[0];
                // When the protocol is turned off in settings, any matching PID gets a two-byte
                // zero reply instead of being ignored.
                if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.SupportCDLEventDiagProtocol == true)
                {
                    PID = DataRead.PID;

                    if (PID == PIDAdditionalSelect)
                    {
                        ResponseData = GetAdditionalInformationSelection(DataRead);
                    }
                    else if (PID == PIDAdditionalGroups)
                    {
                        ResponseData = GetAdditionalInformationGroups(MessageToProcess, DataRead);
                    }
                    else if (PID == PIDEventRequest || PID == PIDDiagRequest)
                    {
                        // Event and diag requests send their own responses, so ResponseData stays
                        // null and no reply is sent a second time below.
                        HandleAdditionalInformationRequest(MessageToProcess);
                    }
                }
                else
                {
                    ResponseData = new List<byte>(2);
                    ResponseData.Add(0);
                    ResponseData.Add(0);
                }

                // A null result means either the handler already replied or the request was too
                // short, so nothing more is sent.
                if (ResponseData != null)
                {
                    DataRead.UpdateData(ResponseData, false);
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                }
            }

            return RetVal;
        }

        #region Virtuals

        /// <summary>
        /// Virtual function to get the PID to use for additional groups.
        /// </summary>
        protected virtual UInt16 PIDAdditionalGroups
        {
            // The select PID is wider than the others, so the comparisons in CanProcessMessage
            // widen all of them to UInt64.
            get { return 0xFA0C; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for additional select.
        /// </summary>
        protected virtual UInt32 PIDAdditionalSelect
        {
            get { return 0xD00107; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for event requests.
        /// </summary>
        protected virtual UInt16 PIDEventRequest
        {
            get { return 0xFA0F; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for diag requests.
        /// </summary>
        protected virtual UInt16 PIDDiagRequest
        {
            get { return 0xFA11; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for event responses.
        /// </summary>
        protected virtual UInt16 PIDEventResponse
        {
            get { return 0xFA10; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for diag responses.
        /// </summary>
        protected virtual UInt16 PIDDiagResponse
        {
            get { return 0xFA12; }
        }

        /// <summary>
        /// Virtual to get the selected code's additional groups.
        /// </summary>
        /// <param name="PIDData">The PID data which should include the request.</param>
        /// <returns>Data to send in response.</returns>
        protected virtual List<byte> GetAdditionalInformationSelection(IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;

            if (PIDData.DataLength > 1)
            {
                // The code type is sent big-endian in two bytes; for example 0x00,0x01 gives the
                // value 1. The same two bytes are echoed back as the reply.
                m_SelectedCode = (CodeSendType)((PIDData[0] << 8) | PIDData[1]);
                RetVal = new List<byte>(2);
                RetVal.Add(PIDData[0]);
                RetVal.Add(PIDData[1]);
            }

            return RetVal;
        }

        /// <summary>
        /// Virtual to get additional information groups.
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <param name="PIDData">The PID data to get the supported groups for.</param>
        /// <returns>Data to send in response.</returns>
        protected virtual List<byte> GetAdditionalInformationGroups(IDataLinkMessageV1 MessageToProcess, IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;
            Dictionary<byte, byte> SupportedGroups = GetSupportedGroups();

            // Layout: byte 0 holds the group count, byte 1 the group number within this message,
            // byte 2 the selected code type, and then the group values.
            RetVal = new List<byte>(3 + SupportedGroups.Count);
            RetVal.Add(1); //Length
            RetVal.Add(1); //Number of groups in this message.
            RetVal.Add((byte)m_SelectedCode);

            //Should it send multiple messages
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.RespondInMultipleMessages == true)
            {
                // In multi-message mode one response is sent per supported group, reusing the list
                // in place. For 3 groups this gives [3,1,t,g1], [3,2,t,g2], [3,3,t,g3].
                RetVal[0] = (byte)SupportedGroups.Count;
                RetVal.Add(0); //Group
                int i = 1;
                foreach (byte value in SupportedGroups.Values)
                {
                    RetVal[1] = (byte)i++;
                    RetVal[3] = value;
                    PIDData.UpdateData(RetVal, false);
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                }
                // Null stops ProcessMessage from sending one more response.
                RetVal = null; //We take care of this one.
            }
            else //Send one response message
            {
                // In single-message mode the length and group-number bytes stay at 1 no matter how
                // many groups follow.
                RetVal.AddRange(SupportedGroups.Values);
            }

            return RetVal;
        }

        /// <summary>
        /// Virtual to get the header to use.
        /// </summary>
        /// <param name="PIDData">The PID data to get the header for.</param>
        /// <param name="CID">The CID of the PID.</param>
        /// <param name="FMI">The FMI of the PID.</param>
        /// <param name="FMIMask">The mask the FMI has in the request.</param>
        /// <returns>Data to send in response.</returns>
        protected virtual List<byte> GetAdditionalInformationHeader(IPIDBaseV1 PIDData, out int CID, out byte FMI, out byte FMIMask)
        {
            List<byte> RetVal = null;
            
            CID = 0;
            FMI = 0;
            FMIMask = 0;
            // At least five bytes are needed: byte 0, a two-byte CID in bytes 1 and 2, the FMI
            // byte, and at least one requested group.
            if (PIDData.DataLength >= 5)
            {
                // The CID is big-endian; bytes 0x01 and 0x2C give 300. The header echoed back is
                // bytes 1 to 3: CID plus the FMI byte.
                CID = (PIDData[1] << 8) | PIDData[2];
                RetVal = new List<byte>(3);
                RetVal.AddRange(PIDData.GetAt(1,3));

                if (PIDData.PID == PIDEventRequest)
                {
                    // Event requests carry the FMI in the top three bits of byte 3, and diag
                    // requests carry it in the low five bits. The mask is later used to match
                    // stored FMIs.
                    FMI = (byte)(PIDData[3] >> 5);
                    FMIMask = 0x7;
                }
                else if (PIDData.PID == PIDDiagRequest)
                {
                    FMI = (byte)(PIDData[3] & 0x1F);
                    FMIMask = 0x1F;
                }
            }

            return RetVal;
        }

        /// <summary>
        /// Virtual to get the groups requested.
        /// </summary>
        /// <param name="PIDData">The pid that has the request.</param>
        /// <returns>Data to send in response.</returns>
        protected virtual List<byte> GetAdditionalInformationGroupsRequested(IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;
            if (PIDData.DataLength >= 5)
            {
                // Every byte from offset 4 onward is a requested group number.
                RetVal = new List<byte>(PIDData.DataLength - 4);
                RetVal.AddRange(PIDData.GetAt(4, (uint)(PIDData.DataLength - 4)));
            }
            
            return RetVal;
        }

        /// <summary>
        /// Virtual to get the group data for the given code group.
        /// </summary>
        /// <param name="CID">The CID to get the data for.</param>
        /// <param name="FMI">The FMI to get the data for.</param>
        /// <param name="SelectedCode">The code selected to get the data for.</param>
        /// <param name="Request">The AdditionalInformation Request code.</param>
        /// <returns>Data to send in response.</returns>
        protected virtual List<byte> GetAdditionalInformationGroupData(int CID, byte FMI, IDiagnosticCodesV1 SelectedCode, byte Request)
        {
            List<byte> RetVal = new List<byte>();
            Dictionary<byte, byte> SupportedGroups = GetSupportedGroups();
            
            // With no matching code, or an unsupported group, the group data is empty but the
            // group byte itself is still sent.
            if (SelectedCode != null && SupportedGroups.ContainsKey(Request) == true)
            {
                switch (Request)
                {
                    case 0x1:
                        if (SelectedCode != null && SelectedCode.CID != null)
                        {
                            // The description is sent trimmed to at most its first 21 characters.
                            string Description = SelectedCode.CID.CIDDescription;
                            RetVal.AddRange(HelperFunctions.AsciiStringToByteList(Description.Substring(0, Math.Min(21, Description.Length))));
                        }
                        else
                        {
                            RetVal.AddRange(HelperFunctions.AsciiStringToByteList(String.Format("Trainer ({0:d}:{1:d})", CID, FMI)));
                        }
                        break;
                    case 0x2:
                        RetVal.Add((byte)SelectedCode.Count);
                        RetVal.Add((byte)SelectedCode.SecurityLevel);
                        // First and Last are stored in hours and sent in seconds as four bytes; 5
                        // hours gives 18000.
                        RetVal.AddRange(Common.CConversions.UInt32ToList((UInt32)(SelectedCode.First * 3600), false));
                        RetVal.AddRange(Common.CConversions.UInt32ToList((UInt32)(SelectedCode.Last * 3600), false));
                        break;
                    case 0x3:
                        // The timestamps are generated from the current clock rather than stored
                        // values: one day and one hour ago, and now.
                        RetVal.AddRange(HelperFunctions.ConvertTimeToCDLRTC(DateTime.Now.AddDays(-1).AddHours(-1)));
                        RetVal.AddRange(HelperFunctions.ConvertTimeToCDLRTC(DateTime.Now));
                        break;
                    case 0x4:
                        //0xFFFFFFFF = max int in seconds (136 years)
                        RetVal.Add(0xFF);
                        RetVal.Add(0xFF);
                        RetVal.Add(0xFF);
                        RetVal.Add(0xFF);
                        //Times observed
                        RetVal.Add(0);
                        RetVal.Add(0);
                        RetVal.AddRange(Common.CConversions.UInt32ToList((UInt32)(SelectedCode.First * 3600 + 1830), false));
                        RetVal.Add((byte)(DateTime.Now.Second >> 8));
                        RetVal.Add((byte)DateTime.Now.Second);
                        break;
                    case 0x5:
                        RetVal.AddRange(Common.CConversions.UInt32ToList((UInt32)(SelectedCode.ActivationTime * 3600), false));
                        break;
                }
            }

            return RetVal;
        }
        
        #endregion

        #region Internals

        /// <summary>
        /// Looks up the requested code and sends its group data, with at most m_NumGroupsPerMessage
        /// groups in each response message, each response repeating the header.
        /// </summary>
        private void HandleAdditionalInformationRequest(IDataLinkMessageV1 MessageToProcess)
        {
            List<byte> ResponseData = null;
            List<byte> TempHeader = null;
            List<byte> RequestedGroups = null;
            IPIDBaseV1 DataRead = null;

            int CID = 0;
            byte FMI = 0;
            IDiagnosticCodesV1 SelectedCode = null;
            List<IDiagnosticCodesV1> DiagnosticCodes = null;
            int NumGroupsDone = 0;
            byte TempGroup = 0;

            DataRead = MessageToProcess.PIDData;

            if (MessageToProcess.PID == PIDEventRequest || MessageToProcess.PID == PIDDiagRequest)
            {
                if (DataRead.DataLength >= 5)
                {
                    byte FMIMask;
                    TempHeader = GetAdditionalInformationHeader(DataRead, out CID, out FMI, out FMIMask);
                    RequestedGroups = GetAdditionalInformationGroupsRequested(DataRead);

                    if (DataRead.PID == PIDEventRequest)
                    {
                        // The same message object is rewritten with the response PID and sent back
                        // as the reply.
                        MessageToProcess.PID = PIDEventResponse;
                    }
                    else if (DataRead.PID == PIDDiagRequest)
                    {
                        MessageToProcess.PID = PIDDiagResponse;
                    }

                    DiagnosticCodes = CDiagnosticCodesPlugin.GetATACDLDiagnostics(null);
                    foreach (IDiagnosticCodesV1 diag in DiagnosticCodes)
                    {
                        // A stored FMI matches after masking, so for an event request only the low
                        // three bits of the stored FMI are compared.
                        if (diag != null && diag.CID != null && diag.FMI != null && diag.CID.CID == CID && (diag.FMI.FMI & FMIMask) == FMI)
                        {
                            SelectedCode = diag;
                            break;
                        }
                    }
                    
                    // Each pass of the outer loop builds one response message. The inner loop
                    // resumes at NumGroupsDone and stops after each m_NumGroupsPerMessage groups.
                    // For 12 groups and 10 per message, that gives 10 and then 2.
                    while (RequestedGroups != null && NumGroupsDone < RequestedGroups.Count)
                    {
                        ResponseData = new List<byte>();
                        ResponseData.AddRange(TempHeader);
                        for (; NumGroupsDone < RequestedGroups.Count; NumGroupsDone++)
                        {
                            TempGroup = RequestedGroups[NumGroupsDone];
                            ResponseData.Add(TempGroup);
                            ResponseData.AddRange(GetAdditionalInformationGroupData(CID, FMI, SelectedCode, TempGroup));
                            
                            if ((NumGroupsDone + 1) % m_NumGroupsPerMessage == 0)
                            {
                                // Increments here because break skips the for loop's own
                                // increment.
                                ++NumGroupsDone;
                                break;
                            }
                        }

                        DataRead.UpdateData(ResponseData, false);
                        Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                    }
                }
            }
        }

        /// <summary>
        /// Get the supported groups.
        /// </summary>
        /// <returns></returns>
        protected virtual Dictionary<byte, byte> GetSupportedGroups()
        {
            // Each key and its value are both the group number, and the values are sent in the
            // order they were added, from 1 to 5.
            Dictionary<byte, byte> SupportedGroups = new Dictionary<byte, byte>(5);
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DescriptionsSupported == true)
            {
                SupportedGroups.Add(1,1);
            }
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DataGroupsSupported == true)
            {
                SupportedGroups.Add(2, 2);
            }
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.OptionalDataGroupsSupported == true)
            {
                SupportedGroups.Add(3, 3);
            }
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DataEventGroup1Supported == true)
            {
                SupportedGroups.Add(4, 4);
            }
            if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.ActiveDataGroupSupported == true)
            {
                SupportedGroups.Add(5, 5);
            }
            return SupportedGroups;
        }
        #endregion
    }
}
