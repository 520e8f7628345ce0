/*
 * Keeps one software real-time clock in UTC, held in a static field that every instance shares.
 * Start seeds it from the clock value stored in the plugin database, registers for four PID
 * changes and starts a one-second timer. Each tick advances the clock and writes it back to the
 * database. Read requests for clock PIDs are answered by encoding the clock for the datalink, and
 * watched PID changes that decode overwrite it. End stops the timer and unregisters before calling
 * the base End.
 */
using System;
using System.Collections.Generic;
using Common;
using Common.Static.Managers;
using Common.States;
using ECMPlugin.Views;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.Interfaces;
using UnversionedData.Functions;
using UnversionedData.PropriaryCalBlockData.Torlalor;

namespace ReadWriteManager
{
    class CDateTimeManager : ReadWriteBase
    {
        private const byte m_SECONDTIMER = 0;
        /// <summary>
        /// Static so the static GetRealTimeClock can read it. It is always stored as UTC: every
        /// path that writes it converts to UTC first. It holds the host time only until Start seeds
        /// it.
        /// </summary>
        protected static DateTime m_RealTimeClock = DateTime.Now.ToUniversalTime();
        /// <summary>
        /// Host UTC time at the last advance. Each tick adds the time elapsed since this value,
        /// then moves it forward.
        /// </summary>
        protected DateTime m_LastClockUpdate;
        protected DATALINK m_DataLink;

        public CDateTimeManager(Common.States.IStateManager StateManager, DATALINK DataLink) : base(StateManager, -1)
        {
            m_DataLink = DataLink;
        }

        public override bool Start()
        {
            bool lResult = base.Start();
            if (lResult)
            {
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.RegisterForPIDChange(CDL.PID.REAL_TIME_CLOCK, PIDChanged);
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.RegisterForPIDChange(CDL.PID.REAL_TIME_CLOCK_NODEINFO, PIDChanged);
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.RegisterForPIDChange(CDL.PID.CALIBRATION_DATE, PIDChanged);
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.RegisterForPIDChange(CDL.PID.ECMFLASH_CALIBRATIONDATE, PIDChanged);

                IPIDBaseV1 lPIDData;
                Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.GetPIDValue(m_DataLink, PluginDatabaseConstants.Name.CURRENTREALTIMECLOCK, out lPIDData);
                // Falls back to host time when the stored value is default or empty. Otherwise the
                // first QWORD is read as a UTC file time, which is the format the tick writes.
                if (lPIDData.DefaultData || lPIDData.PIDData.Count == 0)
                    m_RealTimeClock = DateTime.Now.ToUniversalTime();
                else                    
                    m_RealTimeClock = DateTime.FromFileTimeUtc((long)lPIDData.PIDData.GetQWORD(0));
                // Resets the baseline here so the first tick adds about one second, not the time
                // since construction.
                m_LastClockUpdate = DateTime.UtcNow;

                SetupTimer(m_SECONDTIMER, 1000);
            }
            return lResult;
        }

        public override void End()
        {
            // The timer is stopped before the handlers are removed and before base End runs.
            KillTimer(m_SECONDTIMER);
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.UnRegisterForPIDChange(CDL.PID.REAL_TIME_CLOCK, PIDChanged);
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.UnRegisterForPIDChange(CDL.PID.REAL_TIME_CLOCK_NODEINFO, PIDChanged);
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.UnRegisterForPIDChange(CDL.PID.CALIBRATION_DATE, PIDChanged);
            Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.UnRegisterForPIDChange(CDL.PID.ECMFLASH_CALIBRATIONDATE, PIDChanged);
            base.End();
        }

        /// <summary>
        /// Returns null for any datalink other than CDL, CDL2 or ATA. DateTimeRead then leaves the
        /// message unanswered.
        /// </summary>
        public static IByteDataV1 GetRealTimeClock(DATALINK Datalink, ulong PID)
        {
            List<byte> lData = null;
            IByteDataV1 lResult = null;

            switch (Datalink)
            {
                case DATALINK.CDL:
                case DATALINK.CDL2:
                    // On CDL, NODEINFO is encoded from local time and every other PID from UTC.
                    // PIDChanged reverses the same split when a value comes back.
                    if (PID == CDL.PID.REAL_TIME_CLOCK_NODEINFO)
                        lData = HelperFunctions.ConvertTimeToCDLRTC(m_RealTimeClock.ToLocalTime());
                    else
                        lData = HelperFunctions.ConvertTimeToCDLRTC(m_RealTimeClock);
                    
                    break;
                case DATALINK.ATA:
                    // ATA always encodes local time. PIDChanged converts ATA values back to UTC.
                    lData = HelperFunctions.ConvertTimeToATARTC(m_RealTimeClock.ToLocalTime());
                    break;
            }
            
            if (lData != null)
                lResult = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IByteDataV1, List<byte>>(lData);

            return lResult;
        }

        protected override void TimeoutElapsed(int TimerID)
        {
            IByteDataV1 lDataStream;
            DateTime lCurrentClockUpdate;
            switch (TimerID)
            {
                case m_SECONDTIMER: //Update the real time clock with the current time and update the Plugin DB.
                    lDataStream = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IByteDataV1>();
                    lCurrentClockUpdate = DateTime.UtcNow;
                    // Moves the clock forward by the measured UTC time since the last tick
                    // instead of setting it to now. This keeps any offset a service tool wrote,
                    // and late timer ticks don't add drift. For example, a clock set to 08:00
                    // stays one hour behind when the host reaches 09:00.
                    m_RealTimeClock = m_RealTimeClock.Add(lCurrentClockUpdate - m_LastClockUpdate);
                    m_LastClockUpdate = lCurrentClockUpdate;
                    // Stored as a 64-bit file time, which Start reads back with GetQWORD(0) on the
                    // next start.
                    lDataStream.AddRange(CConversions.UInt64ToList((ulong)m_RealTimeClock.ToFileTimeUtc(), true));
                    Manager<IPluginDatabaseInterfaceV1, ReadWritePluginManager>.ManagedObject.SetPIDValue(m_DataLink, PluginDatabaseConstants.Name.CURRENTREALTIMECLOCK, lDataStream, false);
                    break;
            }
        }

        [PIDDataQuickProgram(new ulong[] { CDL.PID.REAL_TIME_CLOCK, CDL.PID.REAL_TIME_CLOCK_NODEINFO, CDL.PID.CALIBRATION_DATE }, "")]
        private CState DateTimeRead(CQuickProgramMessageData MessageData)
        {
            // Non-read requests are marked Ignore. A read whose datalink has no encoding leaves
            // Instructions unchanged, so other handlers can still process it.
            if (MessageData.Message.IsReadRequest)
            {
                IByteDataV1 lPIDData = MessageData.PIDData;
                IByteDataV1 lRTCData = GetRealTimeClock(m_DataLink, MessageData.Message.PID);

                if (lRTCData != null)
                {
                    // Replaces the message payload in place with the encoded clock. It then
                    // updates the grid, sends the response and stops further processing of this
                    // message.
                    lPIDData.Clear();
                    lPIDData.AddRange(lRTCData.GetAllData());
                    ReadWritePluginManager.UpdateGrid(m_DataLink, MessageData.Message.PID, 0u, lPIDData.GetAllData());
                    Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageData.Message);
                    MessageData.Instructions = MessageProcessingInstructions.StopProcessingThisMessage;
                }
            }
            else
                MessageData.Instructions = MessageProcessingInstructions.Ignore;

            return this;
        }

        private void PIDChanged(object sender, CPIDChangeEventArgsV1 e)
        {
            DateTime lRealTimeClock;

            switch (m_DataLink)
            {
                case DATALINK.CDL:
                case DATALINK.CDL2:
                    // Any of the four registered PIDs can land here. A value that fails to convert
                    // leaves the clock unchanged. A new value does not touch m_LastClockUpdate, so
                    // the next tick advances from it by only the time since the last tick.
                    if (HelperFunctions.TryConvertCDLRTCToTime(e.PID.PIDData, out lRealTimeClock))
                    {
                        m_RealTimeClock = lRealTimeClock;

                        // NODEINFO carries local time, so it is converted to UTC. Plain
                        // REAL_TIME_CLOCK is stored as decoded.
                        if (e.PID.PID == CDL.PID.REAL_TIME_CLOCK_NODEINFO)
                            m_RealTimeClock = m_RealTimeClock.ToUniversalTime();
                    }
                    break;
                case DATALINK.ATA:
                    if (HelperFunctions.TryConvertATARTCToTime(e.PID.PIDData, out lRealTimeClock))
                        m_RealTimeClock = lRealTimeClock.ToUniversalTime();
                    break;
            }
        }
    }
}
