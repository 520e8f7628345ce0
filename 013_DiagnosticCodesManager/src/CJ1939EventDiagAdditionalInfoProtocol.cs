using System;
using System.Collections.Generic;
using UnversionedData;
using UnversionedData.Functions;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using Common.States;

namespace DiagnosticCodesManager
{
    /// <summary>
    /// Class to handle the event diag additional information protocol for J1939.
    /// </summary>
    public class CJ1939EventDiagAdditionalInfoProtocol : CCDLEventDiagAdditionalInfoProtocol
    {
        #region Interface
        /// <summary>
        /// Constructor.
        /// </summary>
        public CJ1939EventDiagAdditionalInfoProtocol(IStateManager Manager)
            : base(Manager)
        {
            // J1939 packs up to ten groups into each response message.
            m_NumGroupsPerMessage = 10;
        }

        /// <summary>
        /// Can process the message to be processed.
        /// </summary>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            // Only requests addressed to this controller's configured instance are claimed.
            if (MessageToProcess.DestinationAddress != (byte)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.Instance)
            {
                return false;
            }
            return base.CanProcessMessage(MessageToProcess);
        }
        #endregion

        #region Overrides
        /// <summary>
        /// Virtual to get the selected code's additional groups.
        /// </summary>
        /// <param name="PIDData">The PID data which should include the request.</param>
        /// <returns>Data to send in response.</returns>
        protected override List<byte> GetAdditionalInformationSelection(IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;

            if (PIDData.DataLength >= 1)
            {
                // J1939 sends the code type in a single byte, and the reply echoes only that byte.
                m_SelectedCode = (CodeSendType)PIDData[0];
                RetVal = new List<byte>(2);
                RetVal.Add(PIDData[0]);
            }

            return RetVal;
        }

        /// <summary>
        /// Virtual to get additional information groups.
        /// </summary>
        /// <param name="MessageToProcess">The message to process.</param>
        /// <param name="PIDData">The PID data to get the supported groups for.</param>
        /// <returns>Data to send in response.</returns>
        protected override List<byte> GetAdditionalInformationGroups(IDataLinkMessageV1 MessageToProcess, IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;
            Dictionary<byte, byte> SupportedGroups = GetSupportedGroups();

            // The reply is the code type, then the group count, then the group numbers, all in one
            // message regardless of the multi-message setting.
            RetVal = new List<byte>(2 + SupportedGroups.Count);
            RetVal.Add((byte)m_SelectedCode);
            RetVal.Add((byte)SupportedGroups.Count);
            RetVal.AddRange(SupportedGroups.Values);
            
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
        protected override List<byte> GetAdditionalInformationHeader(IPIDBaseV1 PIDData, out int CID, out byte FMI, out byte FMIMask)
        {
            List<byte> RetVal = null;
            CodeSendType CodeType = CodeSendType.Diagnostic;
            
            CID = 0;
            FMI = 0;
            FMIMask = 0;
            if (PIDData.DataLength >= 5)
            {
                // The top two bits of byte 0 give the code type: 0 for Event, 1 for Diagnostic, 2
                // for SPN. The value 3 keeps the Diagnostic default.
                switch (PIDData[0] >> 6)
                {
                    case 0:
                        CodeType = CodeSendType.Event;
                        break;
                    case 1:
                        CodeType = CodeSendType.Diagnostic;
                        break;
                    case 2:
                        CodeType = CodeSendType.SPN;
                        break;
                }
                // The low three bits of byte 0 supply bits 16 to 18 of the CID, and bytes 1 and 2
                // supply the remaining bits.
                CID = ((PIDData[0] & 0x7) << 16) | (PIDData[1] << 8) | PIDData[2];
                RetVal = new List<byte>(4);
                // The four-byte header echoed back covers bytes 0 to 3, including the type bits
                // and the FMI byte.
                RetVal.AddRange(PIDData.GetAt(0, 4));

                if (CodeType == CodeSendType.Event)
                {
                    FMI = (byte)(PIDData[3] >> 5);
                    FMIMask = 0x7;
                }
                else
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
        protected override List<byte> GetAdditionalInformationGroupsRequested(IPIDBaseV1 PIDData)
        {
            List<byte> RetVal = null;
            if (PIDData.DataLength >= 6)
            {
                // Byte 4 only sets the initial list capacity. The groups actually read are every
                // byte from offset 5 on.
                RetVal = new List<byte>(PIDData[4]);
                RetVal.AddRange(PIDData.GetAt(5, (uint)(PIDData.DataLength - 5)));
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
        protected override List<byte> GetAdditionalInformationGroupData(int CID, byte FMI, IDiagnosticCodesV1 SelectedCode, byte Request)
        {
            List<byte> RetVal = new List<byte>();
            Dictionary<byte, byte> SupportedGroups = GetSupportedGroups();
            
            if (SupportedGroups.ContainsKey(Request) == true)
            {
                switch (Request)
                {
                    // Group 3 sends the code's stored first and second RTC timestamps instead of
                    // the base class's clock-based ones, and stays empty if no code matched.
                    case 3:
                        if (SelectedCode != null)
                        {
                            RetVal.AddRange(HelperFunctions.ConvertTimeToCDLRTC(SelectedCode.RTCFirst));
                            RetVal.AddRange(HelperFunctions.ConvertTimeToCDLRTC(SelectedCode.RTCSecond));
                        }
                        break;
                    default:
                        // The base class returns empty data for a null code, except for group 1.
                        // The base description path is reached only when the code is non-null.
                        RetVal.AddRange(base.GetAdditionalInformationGroupData(CID, FMI, SelectedCode, Request));
                        break;
                }
            }
            // Each group's data is prefixed with its length in one byte, so an unsupported group
            // becomes a single 0.
            RetVal.Insert(0, (byte)RetVal.Count);

            return RetVal;
        }

        /// <summary>
        /// Virtual function to get the PID to use for additional groups.
        /// </summary>
        protected override UInt16 PIDAdditionalGroups
        {
            get { return 0xF031; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for additional select.
        /// </summary>
        protected override UInt32 PIDAdditionalSelect
        {
            get { return 0xF030; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for event requests.
        /// </summary>
        protected override UInt16 PIDEventRequest
        {
            // The diag request and response PIDs are inherited from the CDL values unchanged.
            get { return 0xF02E; }
        }
        /// <summary>
        /// Virtual function to get the PID to use for event responses.
        /// </summary>
        protected override UInt16 PIDEventResponse
        {
            get { return 0xF02F; }
        }
        #endregion
    }
}
