/*
 * Runs a two-step clear of logged diagnostic codes, created by CATADiagnostics with the list it
 * last fetched and the clear request. Start reads the selection byte from that request and echoes
 * it back. It enters the state only for the four recognised selection PIDs. ProcessMessage then
 * takes the matching confirmation, lowers the status of the chosen codes, stores each one through
 * the plugin, replies with a single zero byte and ends the state. The code objects in the list are
 * shared with CATADiagnostics, so the status changes are visible there as well.
 */
using System.Collections.Generic;

using Common.States;
using Common.Static.Managers;

using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace DiagnosticCodesManager
{
    public class CATAClearDiagnostics : CState
    {
        private List<IDiagnosticCodesV1> m_LoggedCodes;
        private IDataLinkMessageV1 m_MessageToProcess;
        /// <summary>
        /// Raw first data byte of the selection request. ProcessMessage uses the whole byte as a
        /// 1-based index into m_LoggedCodes, while only its low nibble is echoed in the reply.
        /// </summary>
        private int m_FaultSelection;

        public CATAClearDiagnostics(Common.States.IStateManager Manager, List<IDiagnosticCodesV1> Codes, IDataLinkMessageV1 MessageToProcess)
            : base(Manager)
        {
            m_LoggedCodes = Codes;
            m_MessageToProcess = MessageToProcess;
        }

        public override bool Start()
        {
            bool bStart = false;
            List<byte> Data = null;
            ulong ulPID;
            List<IPIDBaseV1> PIDs;
            IPIDBaseV1 PIDData = null;

            // Grab the fault selection
            PIDs = m_MessageToProcess.GetPIDDataList();
            if (PIDs.Count > 0)
            {
                PIDData = PIDs[0];
                ulPID = PIDData.PID & 0xff;
                if ((ulPID & 0xff00) == 0xfb00)
                {
                    ulPID &= 0xff;
                }

                if (PIDData.DataLength > 0)
                {
                    switch (ulPID)
                    {
                        case 0x35:
                        case 0x92:
                        case 0x97:
                        case 0x9B:
                            m_FaultSelection = PIDData[0];
                            Data = new List<byte>(1);

                            // 0x35 echoes the low nibble alone, and the other three selection PIDs
                            // also set bit 7. Selection 3 echoes 0x03 for 0x35 or 0x83 for the
                            // others.
                            if (ulPID == 0x35)
                            {
                                Data.Add((byte)(m_FaultSelection & 0x0f));
                            }
                            else
                            {
                                Data.Add((byte)(0x80 | (m_FaultSelection & 0x0f)));
                            }


                            // Respond with a fault code selection message
                            PIDData.UpdateData(Data, false);
                            Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(m_MessageToProcess);

                            bStart = true;
                            ResetKillTimer();               // The above activity counts...
                            break;
                    }
                }
            }

            // A request with an unlisted PID or no data leaves bStart false, so no reply is sent
            // and base.Start is not called.
            if (bStart)
            {
                bStart = base.Start();
            }

            return bStart;
        }
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            List<IPIDBaseV1> PIDs;
            ulong ulPID;
            bool bProcessMessage = false;

            if (MessageToProcess.IsReadRequest || MessageToProcess.IsWriteRequest)
            {

                PIDs = MessageToProcess.GetPIDDataList();
                if (PIDs.Count > 0)
                {
                    ulPID = PIDs[0].PID;
                    // A PID with 0xFB in its high byte is reduced to its low byte, so 0xFB93 is
                    // accepted the same as 0x93.
                    if ((ulPID & 0xff00) == 0xfb00)
                    {
                        ulPID &= 0xff;
                    }

                    switch (ulPID)
                    {
                        case 0x93:
                        case 0x98:
                        case 0x9C:
                            bProcessMessage = true;
                            break;

                        default:
                            bProcessMessage = false;
                            break;
                    }
                }
            }

            return bProcessMessage;
        }

        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState State = this;
            ulong ulPID;
            List<IPIDBaseV1> PIDs;
            IPIDBaseV1 PIDData = null;
            int nPrevious = m_FaultSelection - 1;       // Code requests are 1,2,... while array is sorted 0,1,...
            // Without the 0x80 flag the range covers exactly one code, the one at index nPrevious.
            int nMaxOffset = nPrevious + 1;
            List<byte> Data;

            PIDs = MessageToProcess.GetPIDDataList();
            if (PIDs.Count > 0)
            {
                PIDData = PIDs[0];
                ulPID = PIDData.PID & 0xff;
                if ((ulPID & 0xff00) == 0xfb00)
                {
                    ulPID &= 0xff;
                }

                if (PIDData.DataLength > 0)
                {
                    switch (ulPID)
                    {
                        case 0x93:
                        case 0x98:
                        case 0x9C:
                            // A data byte of 0x80 widens the range to every code from the
                            // selection to the end of the list. Example with five codes and
                            // selection 2: nPrevious is 1 and nMaxOffset is 2, so only index 1 is
                            // cleared. With 0x80, nMaxOffset becomes 6 and indices 1 to 4 are
                            // cleared.
                            if (PIDData[0] == 0x80)
                            {
                                nMaxOffset += (m_LoggedCodes.Count - 1);
                            }

                            // A selection of 0 makes nPrevious -1, so the loop never runs. A
                            // selection past the end stops at Count. Either way the success reply
                            // below is still sent.
                            for (int nCounter = nPrevious; nCounter >= 0 && nCounter < nMaxOffset && nCounter < m_LoggedCodes.Count; nCounter++)
                            {
                                // Logged-and-active codes drop back to active. Any other status,
                                // including logged only, becomes not active.
                                if (m_LoggedCodes[nCounter].Status == (int)CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE)
                                {
                                    m_LoggedCodes[nCounter].Status = (int)CDLATAStatusCodes.STATUS_ACTIVECODE;
                                }
                                else
                                {
                                    m_LoggedCodes[nCounter].Status = (int)CDLATAStatusCodes.STATUS_NOTACTIVECODE;
                                }
                                CDiagnosticCodesPlugin.SetATACDLDiagnostic(m_LoggedCodes[nCounter]);
                            }

                            // Respond with success
                            Data = new List<byte>() { 0 };
                            PIDData.UpdateData(Data, false);
                            Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);

                            // The state ends right after this reply, so a second confirmation is
                            // not handled by this instance.
                            State = Manager.EndState(StateID);
                            break;
                    }
                }
            }

            return State;
        }
    }
}
