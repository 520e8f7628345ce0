/*
 * Parses and builds proprietary CDL data-link messages, where byte 2 holds the command and the PID
 * starts at byte 3. The base constructor calls ProcessReceivedMessage, which only parses the PID.
 * GetNonBroadCastPID reads the PID in a form chosen by the command, or by the upper nibble of byte
 * 2 when the command is unknown, and splits the bytes into PREPID and POSTPID ranges.
 * CreateResponseMessage rebuilds a reply from the parsed PIDs: swapped addresses, the PID bytes,
 * length bytes where needed, the data, and an optional tattle-tale trailer. Messages of this class
 * are never encrypted.
 */
using System;
using UnversionedData.Functions;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.CDLCommandCodes;

namespace ECMPlugin.VersionedData.Messages
{
    /// <summary>
    /// This is the same as the J1939 message for non-broadcast messages. It includes support
    /// for the proprietary commands in the 00nn nnnn range (not present in native J1939).
    /// </summary>
    [Serializable()]
    public class CCDLMessageV1 : CDataLinkMessageV1, ICDLMessageV1
    {
        /// <summary>
        /// A value of -1 means no tattle-tale. Any value from 0 up makes each PID in the response
        /// end with a tattle-tale trailer that carries the low byte of this value.
        /// </summary>
        private int  m_TattleTale = -1;

        private const    int        m_PIDIndex = 3;
        private const    int        m_CommandCodeIndex = 2;
        private const    int        m_ReadPID = 0x20;
        private const    int        m_WritePID = 0xB2;

        public CCDLMessageV1(byte[] Message, int Count) : base(Message, Count)
        {
            // Makes byte 1 the destination; with the default source index of 0, byte 0 is the
            // source.
            m_DestinationAddress = 1;
        }

        // Note that the "copy constructor" is NOT deep -- it
        // copies pointers and references where appropriate.
        // A deep copy is made in CDeviceViewV1 in the access methods.
        public CCDLMessageV1(CCDLMessageV1 ToCopy) : base (ToCopy)
        {
            m_DestinationAddress = 1;
        }

        // This is meant to be used only by the derived class create response messages
        protected CCDLMessageV1() : base()
        {
            m_DestinationAddress = 1;
        }

        override public void Copy(out IDataLinkMessageV1 ToCopy)
        {
            ToCopy = new CCDLMessageV1(this);
        }

        override public void Copy(IDataLinkMessageV1 ToCopy)
        {
            base.Copy (ToCopy);
            // The tattle-tale value carries over only from another CDL message; otherwise this
            // object keeps its own value.
            ICDLMessageV1   CDLMsg = ToCopy as ICDLMessageV1;

            if(CDLMsg != null)
            {
                m_TattleTale = CDLMsg.TattleTale;
            }
        }

        public CommandCodes CommandCode
        {
            get 
            {
                CommandCodes Ret = CommandCodes.UNKNOWN;
                byte         Val = GetByte(m_CommandCodeIndex);

                // Any byte 2 value that is not a defined CommandCodes member becomes UNKNOWN,
                // which GetNonBroadCastPID then treats as the first PID byte.
                if(Enum.IsDefined(typeof(CommandCodes), (CommandCodes)Val))
                {
                    Ret = (CommandCodes)Val;
                }

                return Ret;
            }
        }

        // In this object, it's always proprietary
        override public bool IsProprietary
        {
            get{ return true;}
        }

        override public bool    IsReadRequest
        {
            get
            {
                bool    Ret = false;

                switch(CommandCode)
                {
                    case CommandCodes.SHORT_READ:
                    case CommandCodes.READ:
                    case CommandCodes.QUALIFIED_READ:
                    case CommandCodes.SUBLISTED_READ:
                    {
                        Ret = true;
                        break;
                    }
                    default:{break;}
                }

                return Ret;
            }
        }

        override public bool    IsWriteRequest
        {
            get
            {
                bool    Ret = false;

                switch(CommandCode)
                {
                    case CommandCodes.WRITE:
                    {
                        Ret = true;
                        break;
                    }
                    default:{break;}
                }

                return Ret;
            }
        }

        override public bool    IsEncryptedRequest
        {
            // We never encrypt CDL messages
            get{ return false;}
        }
        override public DATALINK    DataLink{ get{ return DATALINK.CDL;}}

        public int TattleTale
        {
            get{ return m_TattleTale;}
            set{ m_TattleTale = value;}
        }

        protected void FillPIDDataList()
        {
            GetNonBroadCastPID();
        }

        override public IDataLinkMessageV1  CreateResponseMessage()
        {
            CCDLMessageV1   OutMessage = new CCDLMessageV1();
            byte[]          Val;
            int             PIDSize = 0;

            if (m_RawData.Count == 0)
            {
                return OutMessage;
            }

            // The response starts with the request's destination byte, then its source byte, so
            // the two addresses trade places.
            OutMessage.m_RawData.Add(DestinationAddress);
            OutMessage.m_RawData.Add(SourceAddress);

            switch(CommandCode)
            {
                case CommandCodes.UNKNOWN:
                case CommandCodes.SHORT_READ:
                case CommandCodes.READ:
                case CommandCodes.QUALIFIED_READ:
                case CommandCodes.WRITE:
                case CommandCodes.SLAVE_RESPONSE:
                case CommandCodes.SUBLISTED_READ:
                {
                    for(int IDX = 0; IDX < m_PIDData.Count; IDX++)
                    {
                        PIDSize = m_PIDData[IDX].PIDSize;
                        Val = new byte[PIDSize];
                        for(int ValIDX = 0; ValIDX < PIDSize; ValIDX++)
                        {
                            // PID bytes go out most significant first over PIDSize bytes; for
                            // example, PIDSize 2 and PID 0xF120 give 0xF1, 0x20.
                            Val[ValIDX] = (byte)(m_PIDData[IDX].PID >> 8*(PIDSize-ValIDX-1));
                        }

				        if(CommandCode == CommandCodes.SLAVE_RESPONSE)
				        {
					        // Slave responses put 0xBD in front of each PID.
					        OutMessage.m_RawData.Add(0xBD);
				        }
                        OutMessage.m_RawData.AddRange(Val);

                        if(CommandCode == CommandCodes.QUALIFIED_READ)
                        {
                            // Response bytes 4-5 hold the qualifier sublist, and they are removed
                            // when bits 32-47 of the PID are zero.
                            if((m_PIDData[IDX].PID & 0x0000FFFF00000000) == 0)
                            {
                                OutMessage.m_RawData.RemoveRange(4, 2);
                            }
                            // A length byte is inserted at index 4, equal to the bytes after index
                            // 3 plus the data length. Example: with no sublist, 8 bytes remain, so
                            // 4 plus a DataLength of 2 gives 6.
                            OutMessage.m_RawData.Insert(4, (byte)((OutMessage.m_RawData.Count - 4) + m_PIDData[IDX].DataLength));
                        }
                        else if(HelperFunctions.IsMultiByte(m_PIDData[IDX].PID))
                        {
                            // Multibyte PIDs get a data length byte right after the PID bytes;
                            // 3+(PIDSize-1) equals 2+PIDSize because the header is two bytes long.
                            OutMessage.m_RawData.Insert(3+(PIDSize-1), (byte)m_PIDData[IDX].DataLength);
                        }

                        for(int DataIDX = 0; DataIDX < m_PIDData[IDX].DataLength; DataIDX++)
                        {
                            OutMessage.m_RawData.Add(m_PIDData[IDX][DataIDX]);
                        }

                        if(m_TattleTale > -1)
                        {
                            // The trailer is ADD_TATTLE_TALE, then a count of PIDSize+1, then the
                            // PID list bytes, then the tattle-tale byte.
                            OutMessage.m_RawData.Add((byte)CommandCodes.ADD_TATTLE_TALE);
                            OutMessage.m_RawData.Add((byte)(m_PIDData[IDX].PIDSize + 1));
                            OutMessage.m_RawData.AddRange(m_PIDData[IDX].GetPIDList(false));
                            OutMessage.m_RawData.Add((byte)m_TattleTale);
                        }
                    }
                    break;
                }
                default:
                {
                    break;
                }
            }
            return OutMessage;
        }

        protected void GetNonBroadCastPID()
        {
            CPIDBaseV1      TmpPIDData;
            int             BytesIn = m_PIDIndex;
            IByteDataV1     PostPIDData;
            ushort          PID16 = 0;
            ushort          QualParam = 0;
            ushort          Qualretval = 0;
            ushort          Ref1 = 0;
            ushort          Ref2 = 0;

            switch(CommandCode)
            {
                // Byte 2 did not name a command, so parsing restarts at byte 2 and its upper
                // nibble picks the PID form.
                case CommandCodes.UNKNOWN:
                {
                    BytesIn--;
                    switch(GetByte(BytesIn) & 0xF0)
                    {
                        // Example: bytes 0xD3, 0x00, 0x05 give parameter 0xD3 and value 5 as a
                        // sublisted PID, with BytesIn 5.
                        case 0xD0:
                        {
                            QualParam = GetByte(BytesIn++);
                            Qualretval = GetWORD(BytesIn);
                            BytesIn += 2;
                            TmpPIDData = new CSublistedPIDV1(QualParam, Qualretval);
                            break;
                        }
                        // Example: bytes 0xF1, 0x20 give extended PID 0xF120 and BytesIn 4.
                        case 0xF0:
                        {
                            PID16 = GetWORD(BytesIn);
                            BytesIn += 2;
                            TmpPIDData = new CExtendedPIDV1(PID16);
                            break;
                        }
                        default:
                        {
                            TmpPIDData = new CPIDBaseV1(GetByte(BytesIn++));
                            break;
                        }
                    }
                    break;
                }
                case CommandCodes.SHORT_READ:
                {
                    // SHORT_READ carries a one-byte PID at byte 3.
                    TmpPIDData = new CPIDBaseV1(GetByte(BytesIn++));
                    break;
                }
                case CommandCodes.READ:
                {
                    // READ carries a 16-bit PID at bytes 3-4.
                    TmpPIDData = new CExtendedPIDV1(GetWORD(BytesIn));
                    BytesIn += 2;
                    break;
                }
                case CommandCodes.SUBLISTED_READ:
                {
                    // A zero byte at index 3 is skipped before the one-byte parameter and the
                    // 16-bit value are read.
                    if(GetByte(BytesIn) == 0)
                        BytesIn++;
                    QualParam = GetByte(BytesIn++);
                    Qualretval = GetWORD(BytesIn);
                    BytesIn += 2;
                    TmpPIDData = new CSublistedPIDV1(QualParam, Qualretval);
                    break;
                }
                case CommandCodes.QUALIFIED_READ:
                {
                    // Byte 3 is skipped, and four 16-bit words from byte 4 give the qualifier
                    // parameter, the qualifier value and two reference words, leaving BytesIn at
                    // 12.
                    QualParam = GetWORD(++BytesIn);
                    BytesIn += 2;
                    Qualretval = GetWORD(BytesIn);
                    BytesIn += 2;
                    Ref1 = GetWORD(BytesIn);
                    BytesIn += 2;
                    Ref2 = GetWORD(BytesIn);
                    BytesIn += 2;
                    TmpPIDData = new CQualifiedPIDV1(QualParam, Qualretval, Ref1, Ref2);
                    break;
                }
                case CommandCodes.WRITE:
                {
                    // Byte 3 is skipped and the upper nibble of byte 4 picks the PID form; BytesIn
                    // is not advanced here, so each branch reads from byte 4.
                    int Code = GetByte(++BytesIn) & 0xF0;

                    switch(Code)
                    {
                        case 0xD0:
                        {
                            QualParam = GetByte(BytesIn++);
                            Qualretval = GetWORD(BytesIn);
                            BytesIn+= 2;
                            TmpPIDData = new CSublistedPIDV1(QualParam, Qualretval);
                            break;
                        }
                        case 0xF0:
                        {
                            TmpPIDData = new CExtendedPIDV1(GetWORD(BytesIn));
                            BytesIn += 2;
                            break;
                        }
                        default:
                        {
                            TmpPIDData = new CPIDBaseV1(GetByte(BytesIn++));
                            break;
                        }
                    }
                    // Multibyte PIDs are followed by a byte count, which is kept out of the data
                    // range.
                    if(HelperFunctions.IsMultiByte(TmpPIDData.PID))
                    {
                        BytesIn++;   // Skip the count of bytes in the message
                    }
                    break;
                }
                case CommandCodes.SLAVE_RESPONSE:
                {
                    TmpPIDData = new CExtendedPIDV1(GetWORD(BytesIn));
                    BytesIn += 2;
                    break;
                }
                default:
                {
                    // Other commands get a placeholder PID of 0 and BytesIn stays 3, so POSTPID
                    // starts at byte 3.
                    TmpPIDData = new CPIDBaseV1((byte)0);
                    break;
                }
            }
            
            // PREPID holds everything before BytesIn and POSTPID holds the rest, which becomes the
            // PID's data.
            m_RawData.AddVariable("PREPID", 0, BytesIn);
            PostPIDData = m_RawData.AddVariable("POSTPID", BytesIn, (Count-BytesIn));
            TmpPIDData.PIDData = PostPIDData;
            m_PIDData.Add(TmpPIDData);
        }

        override protected void ProcessReceivedMessage()
        {
            // CDL messages have no security step, so processing is only PID parsing.
            FillPIDDataList();
        }
    }
}
