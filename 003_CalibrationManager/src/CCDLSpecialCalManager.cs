/*
 * Answers PID 0x11 timing calibration reads and writes directly, without a test state. Both
 * handlers match the same PID. The read handler replies to read requests and marks any other
 * message for reprocessing. The write handler replies to write requests and suppresses default
 * processing for anything else.
 */
using System;
using Common.States;
using Common.Static.Managers;
using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace CalibrationManager
{
    public class CCDLSpecialCalManager : CState 
    {
        public CCDLSpecialCalManager(IStateManager Manager)
            : base(Manager, -1)
        {
            LoadQuickProgramStates();
        }

        [PIDDataQuickProgram(new UInt64[] { 0x11 }, "COPY(EndOfData)")]
        protected CState ProcessTimingCalRead(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            IByteDataV1 EndOfData = MessageData.PIDData["EndOfData"] as IByteDataV1;
            // A message that is not a read request is handed on to the next handler (the write).
            MessageData.Instructions = MessageProcessingInstructions.ReprocessMessage;
            
            if (MessageData.Message.IsReadRequest == true)
            {
                // A read is answered with the single byte 0x80 in place of the received data.
                EndOfData.Clear();
                EndOfData.Add(0x80);
                MessageData.Instructions = MessageProcessingInstructions.StopProcessingThisMessage;
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            }

            return ReturnValue;
        }

        [PIDDataQuickProgram(new UInt64[] { 0x11 }, "COPY(Data, 1)")]
        protected CState ProcessTimingCalWrite(CQuickProgramMessageData MessageData)
        {
            CState ReturnValue = this;
            IByteDataV1 Data = MessageData.PIDData["Data"] as IByteDataV1;
            // Messages that are not writes end here with default processing suppressed.
            MessageData.Instructions = MessageProcessingInstructions.PreventDefaultProcessing;

            if (MessageData.Message.IsWriteRequest == true)
            {
                // The first written byte is answered with 0x80 for 0x08 or 0x20, and with 0x00 for
                // 0x10 or 0x40. Any other value is sent back as received.
                if (Data[0] == 0x08 ||
                    Data[0] == 0x20)
                {
                    Data.Clear();
                    Data.Add(0x80);
                }
                else if (Data[0] == 0x10 ||
                    Data[0] == 0x40)
                {
                    Data.Clear();
                    Data.Add(0x00);
                }
                MessageData.Instructions = MessageProcessingInstructions.StopProcessingThisMessage;
                Manager<IPluginHostV1, CalibrationPluginManager>.ManagedObject.Response(MessageData.Message);
            }

            return ReturnValue;
        }
    }
}
