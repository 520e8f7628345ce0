/*
 * Runs the sending side of a multi-packet transfer as a state, keyed on the PGN transport
 * constants. Start announces a fixed table of hex-string packets with a request-to-send.
 * ProcessMessage answers each clear-to-send by sending the requested slice of that table through
 * the plugin host. Each table entry carries a request counter that goes up whenever its data is
 * read, and an entry is sent only once that counter is above one. So some entries go out on their
 * first request and others only when requested again. An abort or end-of-message acknowledgement
 * ends the state through the state manager.
 */
#define DEBUG
using System;

using System.Collections.Generic;
using System.Linq;

using Common.Constants;
using Common.States;
using Common.Static;
using Common.Static.ConversionTools;
using Common.Static.DataProvider;
using Common.Static.Managers;

using ECMPlugin.Views.Interfaces;


namespace ReadWriteManager
{
    class ATAMultiIOPackets
        : CState
    {
        /// <summary>
        /// Control byte values, compared against byte index 2 of an incoming connection-management
        /// PID; REQUEST_TO_SEND is also written into the announcement built in Start.
        /// </summary>
        private const byte REQUEST_TO_SEND = 0x01;
        private const byte CLEAR_TO_SEND = 0x02;
        private const byte END_OF_MESSAGE_ACK = 0x03;
        private const byte ABORT = 0xFF;

        /// <summary>
        /// Packet table in send order; a clear-to-send's 1-based packet number indexes it after
        /// subtracting one.
        /// </summary>
        private List<MultiIOExcercizer> m_Messages;
        /// <summary>
        /// Set from the table's count only after every entry is added, so it holds 90 once
        /// construction ends; being a byte, it can describe at most 255 entries.
        /// </summary>
        private byte m_MaxNumberOfMessages;

        public ATAMultiIOPackets(IStateManager StateManager)
            : base(StateManager)
        {
            // Entries must be added in packet order, because ProcessMessage picks them by
            // position, not by any field of the entry.
            m_Messages = new List<MultiIOExcercizer>(m_MaxNumberOfMessages);
            // The second argument seeds the request counter: entries seeded with 1 are sent on
            // their first clear-to-send, while entries seeded with 0 are skipped the first time
            // and sent when requested again.
            m_Messages.Add(new MultiIOExcercizer("11AC01FE90FC742CFD750802001E00120002", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0200FD3306020020000200FD4B081E00", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC0302001E000300FD7608370037009000", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC049100FD7F0A020002008C008E008D00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC05FD3106020012000200FD2526280004", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC060006002C00340010003B003C003000", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC071400160018001A0028001C0002008C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC08008D008E00FD93263B00040006002C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0900340010003B003C00300014001600", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0A18001A0028001C0002008C008D008E", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0B00FD95263C00040006002C00340010", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC0C003B003C0030001400160018001A00", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC0D28001C0002008C008D008E00FD2926", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0E2C00040006002C00340010003B003C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC0F0030001400160018001A0028001C00", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC1002008C008D008E00FD0D2602000400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1106002C00340010003B003C00300014", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1200160018001A0028001C0002008C00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC138D008E00FD01260200040006002C00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC14340010003B003C0030001400160018", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC15001A0028001C0002008C008D008E00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC16FD97263400040006002C0034001000", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC173B003C0030001400160018001A0028", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC18001C0002008C008D008E00FD992610", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1900040006002C00340010003B003C00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1A30001400160018001A0028001C0002", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1B008C008D008E00FD0F260200040006", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1C002C00340010003B003C0030001400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1D160018001A0028001C0002008C008D", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC1E008E00FD11260200040006002C0034", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC1F0010003B003C003000140016001800", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC201A0028001C0002008C008D008E00FD", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2113260200040006002C00340010003B", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC22003C0030001400160018001A002800", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC231C0002008C008D008E00FD9B260200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC24040006002C00340010003B003C0030", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC25001400160018001A0028001C000200", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC268C008D008E00FDA726020004000600", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC272C00340010003B003C003000140016", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC280018001A0028001C0002008C008D00", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC298E00FD03260200040006002C003400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2A10003B003C0030001400160018001A", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2B0028001C0002008C008D008E00FD23", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2C260200040006002C00340010003B00", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2D3C0030001400160018001A0028001C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2E0002008C008D008E00FD2D26300004", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC2F0006002C00340010003B003C003000", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC301400160018001A0028001C0002008C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC31008D008E00FD05200200040006002C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3200340010003B003C00300014001600", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3318001A0028001C000200FD21200200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC34040006002C00340010003B003C0030", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC35001400160018001A0028001C000200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC36FD71200200040006002C0034001000", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC373B003C0030001400160018001A0028", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC38001C000200FD15200200040006002C", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3900340010003B003C00300014001600", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3A18001A0028001C000200FD09200200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3B040006002C00340010003B003C0030", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3C001400160018001A0028001C000200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC3DFD3716020080008100820083008400", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC3E85008900870088000200FD4F160200", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC3F800081008200830084008500890087", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC400088000200FD391602008000810082", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC41008300840085008900870088000200", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC42FD6D16020080008100820083008400", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC4385008900870088000200FD49160200", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC44800081008200830084008500890087", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC450088000200FD4D1602008000810082", 0));
            m_Messages.Add(new MultiIOExcercizer("11AC46008300840085008900870088000200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC47FD4516010080008100820083008400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4885008900870088000200FD43160100", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC49800081008200830084008500890087", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4A0088000200FDA51689008000810082", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4B008300840085008900870088000200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4CFD9F16020080008100820083008400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4D85008900870088000200FDA1160200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4E800081008200830084008500890087", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC4F0088000200FDA31602008000810082", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC50008300840085008900870088000200", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC51FD9D1C880080008100820083008400", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC52850089008700880002008C008D008E", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC5300FD7D160200800081008200830084", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC540085008900870088000200FD7B1602", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC55008000810082008300840085008900", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC56870088000200FD3B16020080008100", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC57820083008400850089008700880002", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC5800FDA81C8700800081008200830084", 1));
            m_Messages.Add(new MultiIOExcercizer("11AC5900850089008700880002008C008D00", 1));
            // The last entry is shorter than the others and is stored and sent as written, with no
            // padding added here.
            m_Messages.Add(new MultiIOExcercizer("04AC5A8E00", 1));

            // Must run after the last Add so the count announced in Start matches the table.
            m_MaxNumberOfMessages = (byte)m_Messages.Count;
        }

        /// <summary>
        /// Builds an 8-byte announcement, sends it through the plugin host, then returns whatever
        /// the base Start returns.
        /// </summary>
        public override bool Start()
        {
        	
			ECMPlugin.Views.Interfaces.IDataLinkMessageV1 ATARequestToSend;
            // Capacity 8 matches the eight bytes appended below; index 4 is the request-to-send
            // control value, index 5 is the number of table entries, and the other bytes are fixed
            // values used as given.
            List<byte> tempList = new List<byte>(8);
            tempList.Add(0x80);
            tempList.Add(PGN.ATA_TP_CM);
            tempList.Add(0x05);
            tempList.Add(0xAC);
            tempList.Add(REQUEST_TO_SEND);
            tempList.Add(m_MaxNumberOfMessages);
            tempList.Add(0x39);
			tempList.Add(0x05);
			
			// The object factory turns the raw bytes and their length into a message object, which
			// is passed straight to Response.
			ATARequestToSend= Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IATAMessageV1, byte[], Int32>(tempList.ToArray(), tempList.Count);
			Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(ATARequestToSend);
            return base.Start();
        }


        /// <summary>
        /// Accepts every non-proprietary message and rejects proprietary ones; the filtering by PGN
        /// happens later, in ProcessMessage.
        /// </summary>
        public override bool CanProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            bool canProcess = false;
            if (!MessageToProcess.IsProprietary)
            {
                canProcess = true;
            }
            return canProcess;
        }

        /// <summary>
        /// Returns this state to keep waiting, or the manager's end state after an abort or
        /// end-of-message acknowledgement; other PGNs, PIDs shorter than 3 bytes and any other
        /// control byte all leave the state unchanged.
        /// </summary>
        public override CState ProcessMessage(IDataLinkMessageV1 MessageToProcess)
        {
            CState newState = this;
            IPIDBaseV1 atarxcm;
            IPIDBaseV1 emptypid;
            // Only the first PID of the incoming message is examined; a null or empty list is
            // ignored.
            List<IPIDBaseV1> pidlist = MessageToProcess.GetPIDDataList();
            int numberOfPackets = 0;
            int currentPacket = 0;
            string nextMessage = string.Empty;

            if (pidlist != null && pidlist.Count > 0)
            {
                atarxcm = pidlist[0];
                // The low byte of the PID selects connection-management messages; at least 3 bytes
                // are needed so the control byte at index 2 can be read.
                if (((uint)atarxcm.PID & 0xFF) == PGN.ATA_TP_CM && atarxcm.DataLength >= 3)
                {
                    // Any connection-management message, whatever its control byte, restarts the
                    // kill timer.
                    ResetKillTimer();
                    // A clear-to-send needs 5 bytes: index 3 holds how many packets to send and
                    // index 4 holds the 1-based number of the first one.
                    if (atarxcm[2] == CLEAR_TO_SEND && atarxcm.DataLength >= 5)
                    {
                        numberOfPackets = atarxcm[3];
                        // Converts to a 0-based table index; for example, a clear-to-send with 5
                        // at index 3 and 3 at index 4 walks entries 2 through 6.
                        currentPacket = (int)atarxcm[4]-1;
                        // One data-transfer PID is created per clear-to-send and reused for each
                        // packet, with its data overwritten before each send.
                        emptypid = Manager<IObjectFactoryV1, ReadWritePluginManager>.ManagedObject.CreateObject<IPIDBaseV1, ulong>(PGN.ATA_TP_DT);

                        // Stops at the requested count or at the end of the table, whichever comes
                        // first, so a request that runs past the last entry sends fewer packets.
                        for (int i = 0; (i < numberOfPackets) && (currentPacket < m_Messages.Count); i++, currentPacket++)
                        {
                            // Reading Data increments the entry's counter, so this read must come
                            // before the check below; an entry seeded with 0 reaches 1 here and is
                            // skipped, then reaches 2 on its next request and is sent.
                            nextMessage = m_Messages[currentPacket].Data;
                            if (m_Messages[currentPacket].NumRequested > 1)
                            {
                                emptypid.UpdateData(nextMessage, false);
                                // The incoming message is reused as the carrier: its first PID is
                                // replaced with the data-transfer PID, and the list is written
                                // back before each Response.
                                pidlist[0] = emptypid;
                                MessageToProcess.SetPIDDataList(pidlist);
                                Manager<IPluginHostV1, ReadWritePluginManager>.ManagedObject.Response(MessageToProcess);
                            }
                        }
                    }
                    else if(atarxcm[2] == ABORT)
                    {
                        // An abort from the peer ends this state.
                        newState = Manager.EndState(StateID);
                    }
                    else if (atarxcm[2] == END_OF_MESSAGE_ACK)
                    {
                        // The end-of-message acknowledgement ends the state the same way an abort
                        // does.
                        newState = Manager.EndState(StateID);
                    }
                }
            }
            return newState;
        }
        /// <summary>
        /// Pairs one packet's hex string with a count of how many times that string has been read.
        /// </summary>
        private class MultiIOExcercizer
        {
            private string m_Data;
            private int m_NumRequested;
            public MultiIOExcercizer(string Data, int NumRequested)
            {
				m_Data = Data;
                m_NumRequested = NumRequested;
            }
            public string Data
            {
                get 
                {
                    // Side effect on read: every access to Data counts as a request, including
                    // reads that do not lead to a send.
                    ++m_NumRequested;
                    return m_Data; 
                }
            }
			/// <summary>
			/// Reads the counter without changing it.
			/// </summary>
			public int NumRequested
			{
				get
				{
					return m_NumRequested;
				}
			}
        }
    }
}
