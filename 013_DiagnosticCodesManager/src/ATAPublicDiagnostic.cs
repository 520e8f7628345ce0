/*
 * Publishes the diagnostic code list on a timer instead of answering requests. Start builds a
 * message from a two-byte seed through the plugin's object factory and keeps its first PID record.
 * It arms timer 1 before checking that record, and enters the state only when the record exists.
 * Each timeout refills that record in place from the active and logged codes and sends the same
 * message through the plugin host. CanProcessMessage always returns false, so incoming messages
 * are never claimed here.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Common.States;
using Common.Static.Managers;

using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;

namespace DiagnosticCodesManager
{
    public class ATAPublicDiagnostic : CState
    {
        private const int m_REFRESH_INTERVAL = 1000;
        private const int m_REFRESH_TIMERID = 1;

        /// <summary>
        /// Built once in Start and resent on every timeout; m_PIDData is its first PID record and
        /// is cleared and refilled each time.
        /// </summary>
        private IDataLinkMessageV1 m_DLMessage;
        private IPIDBaseV1 m_PIDData;

        public ATAPublicDiagnostic(Common.States.IStateManager Manager)
            : base(Manager, -1L)
        {
        }

        public override bool Start()
        {
            bool bStart = false;
            List<byte> Data;

            Data = new List<byte>(8);
            Data.Add(0x80);
            Data.Add(0xC2);

            m_DLMessage = Manager<IObjectFactoryV1, CDiagnosticCodesPlugin>.ManagedObject.CreateObject<
                        IATAMessageV1, byte[], int>(Data.ToArray(), Data.Count);

            // If the factory's message has no PID records, m_PIDData stays null and Start returns
            // false without calling base.Start.
            if (m_DLMessage.Count > 0)
            {
                m_PIDData = m_DLMessage.GetPIDDataList()[0];
            }

            base.SetupTimer(m_REFRESH_TIMERID, m_REFRESH_INTERVAL);

            if (m_PIDData != null)
            {
                bStart = base.Start();
            }

            return bStart;

        }
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            return false;
        }

        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            return this;
        }

        protected override void TimeoutElapsed(int TimerID)
        {
            // Get a list of any active codes
            List<IDiagnosticCodesV1> Codes;
            CDLATAStatusCodes DiagnosticStatus;
            byte bFMIData;

            //  In theory, we want active, stored and cleared codes.

            // Get a list of any logged codes
            Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics(new CDLATAStatusCodes[]
                {
                    CDLATAStatusCodes.STATUS_ACTIVECODE,
                    CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE,
                    CDLATAStatusCodes.STATUS_LOGGEDCODE
                });

            m_PIDData.ClearData();

            DiagnosticStatus = CDLATAStatusCodes.STATUS_NOTACTIVECODE;
            bFMIData = 0;

            foreach (IDiagnosticCodesV1 Diag in Codes)
            {
                DiagnosticStatus = (CDLATAStatusCodes)Diag.Status;
                // Bit 6 of the FMI byte is set only for codes that are not currently active, and
                // only the low four FMI bits are kept. Example: FMI 5 when active gives 0xB0 |
                // 0x00 | 0x05 = 0xB5; logged only gives 0xB0 | 0x40 | 0x05 = 0xF5.
                bFMIData = (byte)(Convert.ToInt32(DiagnosticStatus != CDLATAStatusCodes.STATUS_ACTIVECODE && DiagnosticStatus != CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE) << 6);

                m_PIDData.Add((byte)Diag.CID.CID);

                //  sae-641.2.2.3.2.10.3 (pg 19 of the sae-641-2007-07 draft)
                m_PIDData.Add((byte)(0xB0 | bFMIData | (Diag.FMI.FMI & 0x0f)));
                // Count is truncated to one byte, so 300 occurrences are reported as 44.
                m_PIDData.Add((byte)Diag.Count);
            }

            // The length is read before the insert, so it counts only the three bytes per code:
            // two codes give a leading 6. With no codes the record holds a single 0.
            m_PIDData.Insert(0, (byte)m_PIDData.DataLength);

            Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(m_DLMessage);
        }
    }
}
