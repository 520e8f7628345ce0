/*
 * J1939 variant of the CDL event/diagnostic protocol state, which reuses the base class's code
 * delivery, timers and change tracking and replaces only what differs. It rejects messages not
 * addressed to the configured instance and answers version requests itself. Every other PID goes
 * to the base ProcessMessage, which calls back into the overridden StartCodeDelivery and PID
 * properties. Because one code is packed per message, the base delivery loop sends a separate
 * message for each code.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Common.States;
using ECMPlugin.Views.Interfaces;
using Common.Static.Managers;
using ECMPlugin.Views.J1939Codes;
using ECMPlugin.Views.Enums;

namespace DiagnosticCodesManager
{
    public class CJ1939EventDiagProtocol : CCDLEventDiagProtocol
    {
        #region Construction

        public CJ1939EventDiagProtocol(IStateManager Manager)
            : base(Manager) 
        {
            // With one code per message, a baseline of 3 codes goes out as 3 messages with
            // consecutive sequence numbers. An empty baseline list still produces one message with
            // no codes.
            m_NumCodesPerMessage = 1;
            m_SendUpdateAfterClear = true;
        }

        #endregion - Construction -


        #region Methods

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            //We need to check if this message is sent for a particular address if J1939.
            if (MessageToProcess.DestinationAddress != (byte)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.Instance)
            {
                return false;   // This message is not for us.
            }
            return base.CanProcessMessage(MessageToProcess);
        }
        protected override void StartCodeDelivery(IDataLinkMessageV1 MessageToProcess, CodeSendType SendType)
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
            // Only the first request becomes the template that every later baseline, change and
            // heartbeat send copies. Its source address is overwritten once, here.
            if (m_DeliveryMessage == null)
            {
                m_DeliveryMessage = MessageToProcess;
                m_DeliveryMessage.SourceAddress = 0xff;
            }
            

            DiagEventCodeDelivery(true, false, SendType);//only used when you have a Diag/Event request, and starts a baseline message.
        }

        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState nextState = this;

            List<IPIDBaseV1> CurrentPIDDataList = null;
            List<byte> ByteList = null;
            IPIDBaseV1 FirstPIDData = null;

            // Get a list of PID Objects from the message.
            CurrentPIDDataList = MessageToProcess.GetPIDDataList();

            if (CurrentPIDDataList.Count > 0)
            {
                // Version is answered here rather than in the base class because the second byte
                // has a J1939 layout. The fixed bits from the enum are combined with the SPN flag
                // at bit 4, the event flag at bit 1 and the diagnostic flag at bit 0. For example,
                // SPN true, events true and diagnostics false add 0x12 to the fixed bits.
                if (CurrentPIDDataList[0].PID == PIDVersion)
                {
                    if (Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.SupportCDLEventDiagProtocol)
                    {
                        ByteList = new List<byte>(2);
                        ByteList.Add((byte)Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventSystemVersionLevel);
                        ByteList.Add((byte)(((byte)J1939CodesVersionBits.J1939CodesVersionSecondByteFirst2Bits) | ((Convert.ToInt32(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.J1939SPNCodesSupported)) << 4) | (Convert.ToInt32(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.EventCodesSupported) << 1) | (Convert.ToInt32(Manager<ISettingsV1, CDiagnosticCodesPlugin>.ManagedObject.DiagnosticCodesSupported))));

                        CurrentPIDDataList[0].UpdateData(ByteList, false);
                    }
                    else
                    {
                        // When the protocol is unsupported, the base class would return two zero
                        // bytes. Here the PID instead carries a proprietary acknowledgement with
                        // the unsupported code, and the message is still sent back.
                        FirstPIDData = CurrentPIDDataList[0]; 
                        // Update the PID with the exception bits in case of J1939.
                        FirstPIDData.PIDInformation = Manager<IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<IJ1939ProprietaryAckV1, J1939ProprietaryAckCodes>(J1939ProprietaryAckCodes.UnsupportedCatExtID);
                    }
                    // Call the Response function to send the converted message back out into the world.
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                }
                else
                {
                    // All other PIDs, including update rate, clear and requests, take the base
                    // path, which applies its own SupportCDLEventDiagProtocol check.
                    nextState = base.ProcessMessage(MessageToProcess);
                }
            }

            return nextState;
        }

        #endregion - Methods -

        #region Properties
        /// <summary>
        /// These overrides swap the PID numbers that the base class compares against, so the shared
        /// base logic matches J1939 PIDs and replies with the J1939 clear-response PID.
        /// </summary>
        protected override ushort PIDVersion
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.Version;
            }
        }

        protected override ushort PIDUpdateRate
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.UpdateRate;
            }
        }

        protected override ushort PIDDiagRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.DiagRequest;
            }
        }

        protected override ushort PIDEventRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.EventRequest;
            }
        }

        protected override ushort PIDClearRequest
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.ClearRequest;
            }
        }

        protected override ushort PIDClearResponse
        {
            get
            {
                return (ushort)ECMPlugin.Views.J1939Codes.J1939PIDs.ClearResponse;
            }
        }

        #endregion - Properties -
    }
}
