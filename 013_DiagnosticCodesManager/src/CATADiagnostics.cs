/*
 * Answers the ATA diagnostic PIDs: the active code list, counts of logged or previously active
 * codes, paged reads of those codes, and clear requests, which it hands to a new
 * CATADiagnostics-created CATAClearDiagnostics state. A count request fetches a list into
 * LoggedCodes and resets LoggedEnum. Each later next-code request advances that enumerator, so the
 * count must come first, and paging continues across messages until the list runs out. Replies
 * overwrite the first PID record's data and are sent back on the same message through the plugin
 * host.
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
    public class CATADiagnostics : CState
    {
        /// <summary>
        /// Set by the count requests and read by the next-code and clear requests; it stays null
        /// until a count request arrives.
        /// </summary>
        private List<IDiagnosticCodesV1> LoggedCodes;
        /// <summary>
        /// List&lt;T&gt;.Enumerator is a struct, and keeping it in a field lets MoveNext advance
        /// the stored position from one message to the next. The list must not gain or lose items
        /// while the enumerator is in use, or MoveNext throws.
        /// </summary>
        private List<IDiagnosticCodesV1>.Enumerator LoggedEnum;

        public CATADiagnostics(Common.States.IStateManager Manager)
            : base(Manager, -1L)
        {
        }

        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            List<IPIDBaseV1> PIDs;
            ulong PID;
            bool bProcessMessage = false;

            if (MessageToProcess.IsReadRequest || MessageToProcess.IsWriteRequest)
            {

                PIDs = MessageToProcess.GetPIDDataList();
                if (PIDs.Count > 0)
                {
                    PID = PIDs[0].PID;
                    // A PID with 0xFB in its high byte is reduced to its low byte, so 0xFB36 is
                    // accepted the same as 0x36.
                    if ((PID & 0xff00) == 0xfb00)
                    {
                        PID &= 0xff;
                    }

                    switch (PID)
                    {
                        case 0x2e:
                        case 0x34:
                        case 0x35:
                        case 0x36:
                        case 0x90:
                        case 0x91:
                        case 0x92:
                        case 0x95:
                        case 0x96:
                        case 0x97:
                        case 0x99:
                        case 0x9A:
                        case 0x9B:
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
            List<byte> Data = null;
            ulong ulPID;
            List<IPIDBaseV1> PIDs;
            byte bFMIData = 0;             // rate_of_change_bit_array | FMI
            List<IDiagnosticCodesV1> Codes = null;
            int nMaxReturn = 0;

            PIDs = MessageToProcess.GetPIDDataList();
            if (PIDs.Count > 0)
            {
                // The PID is cut to its low byte here, so a 0xFBxx request is handled like its
                // plain xx form.
                ulPID = PIDs[0].PID & 0xff;

                switch (ulPID)
                {
                    case 0x2e:  // Request the active fault codes
                        nMaxReturn = 0;
                        Codes = CDiagnosticCodesPlugin.GetATACDLDiagnostics(new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.STATUS_ACTIVECODE,
                                CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE
                            });
                        break;

                    case 0x34:  // Request the number of stored logged fault diagnostic trouble codes
                    case 0x91:
                    case 0x96:
                        // Get log of codes to start sending.
                        LoggedCodes = CDiagnosticCodesPlugin.GetATACDLDiagnostics(new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.STATUS_LOGGEDCODE,
                                CDLATAStatusCodes.STATUS_LOGGEDANDACTIVECODE
                            });
                        LoggedEnum = LoggedCodes.GetEnumerator();

                        // The count is truncated to one byte, and an empty list replies 0. Because
                        // Data is already set, the code formatting below is skipped.
                        Data = new List<byte>(1) { (byte)LoggedCodes.Count };
                        break;

                    case 0x35:  // Clear the selected logged fault codes
                    case 0x92:
                    case 0x97:
                    case 0x9B:
                        // The clear state sends its own replies, so this returns without sending.
                        // It receives whatever LoggedCodes the last count request stored.
                        Manager.StartNewState(new CATAClearDiagnostics(
                            Manager,
                            LoggedCodes,
                            MessageToProcess));
                        return State;

                    case 0x9A:  // Request the number of previously active fault codes
                        LoggedCodes = CDiagnosticCodesPlugin.GetATACDLDiagnostics(new CDLATAStatusCodes[]
                            {
                                CDLATAStatusCodes.previouslyActive,
                                CDLATAStatusCodes.STATUS_NOTACTIVECODE
                            });
                        LoggedEnum = LoggedCodes.GetEnumerator();

                        Data = new List<byte>(1) { (byte)LoggedCodes.Count };
                        break;

                    case 0x36:  // Request the next formatted fault codes
                    case 0x90:
                    case 0x95:
                    case 0x99:
                        if (LoggedCodes != null)
                        {
                            // nMaxReturn picks the reply layout and nItemLimit how many codes one
                            // reply carries. 0x36 sends one code with its count. 0x90 sends one
                            // code with count, first and last values and level. 0x95 and 0x99 send
                            // up to two codes with all of that plus the FMI byte.
                            int nItemLimit = 1;

                            if (ulPID == 0x36)      // code and occurrence count only
                            {
                                nMaxReturn = 1;
                            }
                            else if (ulPID == 0x90)
                            {
                                nMaxReturn = 2;
                            }
                            else
                            {
                                nItemLimit = 2;
                                nMaxReturn = 3;
                            }

                            Codes = new List<IDiagnosticCodesV1>(nItemLimit);

                            // Once the enumerator is past the end, Codes stays empty and the reply
                            // is a single 0 byte.
                            for (; nItemLimit > 0 && LoggedEnum.MoveNext(); nItemLimit--)
                            {
                                Codes.Add(LoggedEnum.Current);
                            }
                        }
                        break;

                    default:
                        break;
                }

                if (Codes != null && Codes.Count > 0 && Data == null)
                {
                    Data = new List<byte>(Codes.Count);

                    // Only the active list (nMaxReturn 0) starts with a count byte and sends just
                    // the CID low byte and FMI byte per code.
                    if (nMaxReturn == 0)
                    {
                        // Send the number of codes first.
                        Data.Add((byte)Codes.Count);
                    }
                    foreach (IDiagnosticCodesV1 Diag in Codes)
                    {
                        bFMIData = Diag.FMI.FMI;

                        // Only the active list marks CIDs above 255, by adding 32 to the FMI byte,
                        // because only the CID's low byte is sent. Example: CID 300 with FMI 3
                        // sends 44 then 35.
                        if (nMaxReturn == 0 && Diag.CID.CID > 255)
                        {
                            bFMIData += 32;
                        }

                        Data.Add((byte)(Diag.CID.CID % 256));

                        if (nMaxReturn > 0)
                        {
                            Data.Add((byte)Diag.Count);
                        }

                        if (nMaxReturn > 1)
                        {
                            // First and Last go out as high byte then low byte, so only their low
                            // 16 bits are sent.
                            Data.Add((byte)(Diag.First >> 8));
                            Data.Add((byte)Diag.First);
                            Data.Add((byte)(Diag.Last >> 8));
                            Data.Add((byte)Diag.Last);
                            Data.Add((byte)Diag.SecurityLevel);
                        }

                        if (nMaxReturn == 0 || nMaxReturn > 2)
                        {
                            Data.Add(bFMIData);
                        }
                    }
                }
                else if (Data == null)
                {
                    // When no codes were found and no count was set, the reply is a single zero
                    // byte. This also covers the default PID, an empty active list, and paging
                    // before any count request.
                    Data = new List<byte>(1) { 0 };
                }

                if (Data != null)
                {
                    PIDs[0].UpdateData(Data, false);
                    Manager<IPluginHostV1, CDiagnosticCodesPlugin>.ManagedObject.Response(MessageToProcess);
                }
            }

            return State;
        }
    }
}
