/*
 * Models a J1939 data link message. ProcessReceivedMessage decodes the raw bytes, starting at
 * PGNIndex, into a PGN, a priority, a command code and one PID whose data views the bytes after
 * it. CreateResponseMessage builds a reply from those fields. The read, write and proprietary
 * checks depend on CommandCode alone. Copy(IDataLinkMessageV1) pulls J1939 fields from another
 * message into this one, and every constructor fixes the source address at 4 and the destination
 * at 5.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.J1939CommandCodes;
using ECMPlugin.Views.J1939PGNs;


namespace ECMPlugin.VersionedData.Messages
{
    [Serializable()]
    public class CJ1939MessageV1 : CDataLinkMessageV1, IJ1939MessageV1
    {
        #region Members

        /// <summary>
        /// Offset in the raw data where parsing starts; in this class only Copy assigns it, so
        /// otherwise it stays 0.
        /// </summary>
        private int m_PGNIndex;
        private PGN m_PGN;
        private byte m_Priority;
        private CommandCodes m_Command;

        #endregion

        #region Constructor

        public CJ1939MessageV1(byte[] Message, int Count) : base(Message, Count)
        {
            // The base constructor has already run at this point, so the addresses end up as 4 and
            // 5 whatever the base set.
            m_SourceAddress = 4;
            m_DestinationAddress = 5;
        }

        public CJ1939MessageV1(CJ1939MessageV1 ToCopy) : base(ToCopy)
        {
            m_SourceAddress = 4;
            m_DestinationAddress = 5;
        }

        /// <summary>
        /// Used to create a blank J1939 Message.
        /// This constructor is protected to prevent a user from creating a uninitiated message.
        /// </summary>
        protected CJ1939MessageV1()
        {
            m_SourceAddress = 4;
            m_DestinationAddress = 5;
        }

        #endregion

        #region Public Interface

        public override void Copy(out IDataLinkMessageV1 ToCopy)
        {
            ToCopy = new CJ1939MessageV1(this);
        }

        /// <summary>
        /// Copies into this message, base fields first; the PGN, priority, command and PGN index
        /// are taken only when the argument is a J1939 message, and are left unchanged otherwise.
        /// </summary>
        public override void Copy(IDataLinkMessageV1 ToCopy)
        {
            base.Copy(ToCopy);
            IJ1939MessageV1 p = ToCopy as IJ1939MessageV1;

            if (p != null)
            {
                m_PGN = p.PGN;
                m_Priority = p.Priority;
                m_Command = p.CommandCode;
                m_PGNIndex = p.PGNIndex;
            }
        }

        //Overriden Functions
        public override DATALINK DataLink
        {
            get { return DATALINK.J1939; }
        }

        public override bool IsReadRequest
        {
            get
            {
                bool IsReadRequest = false;

                if ((CommandCode == CommandCodes.READ || CommandCode == CommandCodes.READ_EXTENDED))
                {// NOTICE: You must also check if any PIDs are in the request.

                    IsReadRequest = true;
                }

                return IsReadRequest;
            }
        }

        /// <summary>
        /// READ_EXTENDED_FULL_LENGTH and UNDEFINED fall to the default case and give false.
        /// </summary>
        public override bool IsProprietary
        {
            get
            {
                bool IsProprietary = false;

                switch (CommandCode)
                {
                    case CommandCodes.READ:
                    case CommandCodes.READ_EXTENDED:
                    case CommandCodes.WRITE_EXTENDED:
                    case CommandCodes.RELAY_EXTENDED:
                        {
                            IsProprietary = true;
                        }
                        break;
                    default:
                        break;
                }

                return IsProprietary;
            }
        }

        /// <summary>
        /// Relay requests count as writes alongside WRITE_EXTENDED.
        /// </summary>
        public override bool IsWriteRequest
        {
            get 
            {
                bool IsWriteRequest = false;

                switch (CommandCode)
                {
                    case CommandCodes.WRITE_EXTENDED:
                    case CommandCodes.RELAY_EXTENDED:
                        {
                            IsWriteRequest = true;
                        }
                        break;
                    default:
                        break;
                }

                return IsWriteRequest;
            }
        }

        public override bool IsEncryptedRequest
        {
            get { return false; }
        }

        public CommandCodes CommandCode
        {
            set { m_Command = value; }
            get { return m_Command; }
        }

        public PGN PGN
        {
            set { m_PGN = value; }
            get { return m_PGN; }
        }

        public byte Priority
        {
            set { m_Priority = value; }
            get { return m_Priority; }
        }

        public int PGNIndex
        {
            get { return this.m_PGNIndex; }
        }

        /// <summary>
        /// Creates a response to a request message.
        /// </summary>
        /// <returns>IDataLinkMessageV1 - Response to a request message</returns>
        public override IDataLinkMessageV1 CreateResponseMessage()
        {
            // Built through the protected constructor and filled byte by byte; when this message
            // has no raw data, the response comes back empty, with no header or padding.
            CJ1939MessageV1 Response = new CJ1939MessageV1();
            List<byte> ListBytes = null;

            if (m_RawData.Count == 0)
            {
                return Response; //very bad
            }

            //Construct the Headers
            if (m_Command == CommandCodes.READ)
            {
                // READ writes the PGN low byte first and every other command high byte first, so
                // 0x012345 gives 45 23 01 for READ and 01 23 45 otherwise.
                Response.m_RawData.Add((byte)m_PGN);
                Response.m_RawData.Add((byte)((uint)m_PGN >>8));
                Response.m_RawData.Add((byte)((uint)m_PGN >>16));                
            }
            else
            {
                Response.m_RawData.Add((byte)((uint)m_PGN >>16));
                Response.m_RawData.Add((byte)((uint)m_PGN >>8));
                Response.m_RawData.Add((byte)m_PGN);
            }
                       
            // The priority, then this message's destination and source addresses, complete a
            // six-byte header.
            Response.m_RawData.Add(this.m_Priority);
            Response.m_RawData.Add(this.DestinationAddress);
            Response.m_RawData.Add(this.SourceAddress);

            switch (this.m_Command)
            {
                case CommandCodes.READ:
                case CommandCodes.READ_EXTENDED:
                case CommandCodes.WRITE_EXTENDED:
                case CommandCodes.RELAY_EXTENDED:
                case CommandCodes.READ_EXTENDED_FULL_LENGTH:
                    {
                        // Each PID adds, in order, its status bytes, then the echoed PID list
                        // unless the command is READ or READ_EXTENDED_FULL_LENGTH, then either a
                        // failure code or the data; a successful READ or READ_EXTENDED adds no
                        // status byte.
                        for (int Count = 0; Count < m_PIDData.Count; Count++)
                        {
                            ListBytes = m_PIDData[Count].GetPIDList(false);
                            //Go through all of the data
                            //process the response
                            if ((m_PIDData[Count].PIDInformation != null && !this.m_PIDData[Count].PIDInformation.IsSuccess()) || m_Command == CommandCodes.RELAY_EXTENDED)
                            {
                                //Simulate an error
                                Response.m_RawData.Add(240);
                                Response.m_RawData.Add(4);
                            }
                            else if (m_Command == CommandCodes.WRITE_EXTENDED)
                            {
                                // A successful WRITE_EXTENDED gets the single byte 131 in place of
                                // the two error bytes.
                                Response.m_RawData.Add(131);

                            }
                            else if (m_Command == CommandCodes.READ_EXTENDED_FULL_LENGTH)
                            {
                                Response.m_RawData.Add(151);
                            }

                            if (m_Command != CommandCodes.READ && m_Command != CommandCodes.READ_EXTENDED_FULL_LENGTH)
                            {// Who doesn't want to know what read was requested?
                                Response.m_RawData.AddRange(ListBytes);  
                            }


                            // This repeats the test above, so a failed PID or any relay gets no
                            // data. A code follows only when PIDInformation exists and is
                            // J1939ProprietaryAck, so a relay with null PIDInformation stops after
                            // the error bytes and the list.
                            if ((m_PIDData[Count].PIDInformation != null && !this.m_PIDData[Count].PIDInformation.IsSuccess()) || m_Command == CommandCodes.RELAY_EXTENDED)
                            {
                                if (this.m_PIDData[Count].PIDInformation != null && m_PIDData[Count].PIDInformation.PIDType == PIDInformationTypes.J1939ProprietaryAck)
                                {//Only extended PIDs can return a failure
                                    Response.m_RawData.AddRange(m_PIDData[Count].PIDInformation.GetCode());
                                }
                            }
                            else
                            {
                                //Add the Data
                                for (int Cnt = 0; Cnt < m_PIDData[Count].DataLength; Cnt++)
                                {
                                    Response.m_RawData.Add(m_PIDData[Count][Cnt]);
                                }
                            }
                        }
                    }
                    break;
                case CommandCodes.UNDEFINED:
                {
                    // With no recognised command, the PID list is echoed only when the PGN is
                    // PDU1UnKnown; other PGNs get just the data bytes.
                    for (int Count = 0; Count < m_PIDData.Count; Count++)
                    {
                        if (m_PGN == PGN.PDU1UnKnown)
                        {// T0O Length Read do not echo the length of the PID being read
                            
                            ListBytes = m_PIDData[Count].GetPIDList(false);
                            Response.m_RawData.AddRange(ListBytes);
                        }
                        
                        //Add the Data
                        for (int Cnt = 0; Cnt < m_PIDData[Count].DataLength; Cnt++)
                        {
                            Response.m_RawData.Add(m_PIDData[Count][Cnt]);
                        }
                    }


                }
                    break;
                // Any other command leaves only the header before padding.
                default:
                    {
                        
                    }
                    break;
            }

            // Pads with 0xFF up to 14 bytes but never truncates: a six-byte header, status 131, a
            // two-byte PID list and two data bytes make 11, so three 0xFF follow.
            for (int Count = Response.m_RawData.Count; Count < 14; Count++)
            {
                Response.m_RawData.Add(0xFF);
            }

            return Response;
        }

        #endregion

        #region Privates

        /// <summary>
        /// Get an extended PID of a J1939 message
        /// </summary>
        protected CPIDBaseV1 GetCatExtPID(ref int Index)
        {
            // Reads one byte and advances Index. A byte from 0xF0 up starts a two-byte extended
            // PID, so F1 23 gives 0xF123 and moves Index by 2, while 0x41 gives a one-byte PID and
            // moves it by 1.
            CPIDBaseV1 PID;
            byte Msb = GetByte(Index++);
            if (Msb >= 0xF0 && Msb <= 0xFF)
            {
                UInt16 ExtPID = (UInt16)((Msb << 8) | GetByte(Index++));
                PID = new CExtendedPIDV1(ExtPID);
            }
            else
            {
                PID = new CPIDBaseV1(Msb);
            }
            return PID;
        }

        /// <summary>
        /// Process the message
        /// </summary>
        protected override void ProcessReceivedMessage()
        {
            // The layout read from m_PGNIndex is three PGN bytes, the priority, two skipped
            // address bytes, then a command byte at offset six.
            int Index = m_PGNIndex;
            UInt32 LongPGN = 0;
            byte Command = 0;
            CPIDBaseV1 PID;

            // Reset here so that branches which set no command leave UNDEFINED instead of a stale
            // value.
            this.m_Command = CommandCodes.UNDEFINED;

            // The word at Index supplies the upper 16 bits of the PGN and the following byte the
            // lowest eight.
            LongPGN = (UInt32)GetWORD(Index) << 8;
            Index += 2;
            LongPGN |= GetByte(Index++);

            m_PGN = (PGN)LongPGN;

            this.m_Priority = GetByte(Index++);

            Index += 2;	//To Skip Addresses

            Command = GetByte(Index++);

            // With PDU1UnKnown, the command byte decides how the PID is read; the three extended
            // commands read it right after the command.
            if (m_PGN == PGN.PDU1UnKnown && Command == (byte)CommandCodes.READ_EXTENDED)
            {
                PID = GetCatExtPID(ref Index);
                this.m_Command = CommandCodes.READ_EXTENDED;
            }
            else if (m_PGN == PGN.PDU1UnKnown && Command == (byte)CommandCodes.RELAY_EXTENDED)
            {
                PID = GetCatExtPID(ref Index);
                this.m_Command = CommandCodes.RELAY_EXTENDED;
            }
            else if (m_PGN == PGN.PDU1UnKnown && Command == (byte)CommandCodes.WRITE_EXTENDED)
            {
                PID = GetCatExtPID(ref Index);
                this.m_Command = CommandCodes.WRITE_EXTENDED;
            }
            else if (m_PGN == PGN.PDU1UnKnown && Command == (byte)CommandCodes.READ_EXTENDED_FULL_LENGTH)
            {
                // No PID bytes are consumed here; PID 0 is a placeholder.
                PID = new CPIDBaseV1(0);
                this.m_Command = CommandCodes.READ_EXTENDED_FULL_LENGTH;
            }
            else if (m_PGN == PGN.PDU1UnKnown)
            {
                // For an unrecognised command, step back so the byte just read is reread as the
                // start of the PID.
                Index--;
                PID = GetCatExtPID(ref Index);
                this.m_Command = CommandCodes.UNDEFINED;
            }
            else if (m_PGN == PGN.J1939_PGN_READ_REQUEST)
            {
                PID = new CPIDBaseV1(0);
                // The command byte and the next two bytes form the requested PGN low byte first,
                // so 45 23 01 gives 0x012345, which replaces m_PGN.
                LongPGN = (UInt32)Command;
                LongPGN |= (UInt32)GetByte(Index++) << 8;
                LongPGN |= (UInt32)GetByte(Index++) << 16;
                this.m_PGN = (PGN)LongPGN;
                this.m_Command = CommandCodes.READ;
            }
            else
            {
                PID = new CPIDBaseV1(0);
                // The command stays UNDEFINED, and stepping back leaves the byte read as a command
                // in the payload.
                Index--; // Shift the byte presuming no command.
            }

            //IMPORTANT: all messages should have PID, this provides a easy to use message to for extrapulation of pids and data.
            //Add Preamble
            m_RawData.AddVariable("PREPID", 0, Index);

            // Add post amble
            IByteDataV1 PostAmbleData =  m_RawData.AddVariable("POSTPID", Index, m_RawData.Count - Index); // This is just a pointer to the raw data.. no new data is created.
            
            //Attach to PID
            PID.PIDData = PostAmbleData;
            // Each call adds one PID, whose data is the POSTPID view from Index to the end; PREPID
            // covers everything before Index, including any bytes before m_PGNIndex.
            m_PIDData.Add(PID);
        }

        #endregion    

    }
    
}
