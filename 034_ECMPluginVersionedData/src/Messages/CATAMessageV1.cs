/*
 * Parses and builds proprietary ATA data-link messages. When a message is built from bytes, the
 * base constructor calls ProcessReceivedMessage, which runs SecuritySetup, then DecryptMessage,
 * then FillPIDDataList. The last step splits the bytes into PREPID and POSTPID ranges and records
 * one PID. CreateResponseMessage writes a reply header, a command byte, the PID bytes and the
 * data, then encrypts the reply. The keys and the rolling code are static, so a SEND_ID message
 * received earlier sets the keys that later messages of this class use.
 */
using System;
using System.Security.Cryptography;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;
using ECMPlugin.Views.ATACommandCodes;

namespace ECMPlugin.VersionedData.Messages
{
    /// <summary>
    /// This is the same as the J1939 message for non-broadcast messages. It includes support
    /// for the proprietary commands in the n00n nnnn range (do not confuse the nnnn in the previous range
    /// with the J1939 n indicating a broadcast or non-broadcast. It is simply a proprietary command)
    /// and for security implemented in the proprietary command packets.
    /// </summary>
	[Serializable()]
    public class CATAMessageV1  : CDataLinkMessageV1, IATAMessageV1
    {
        private const    int        m_CommandCodeIndex = 3;     // J1939 PGN number (it's the proprietary command code)
        private const    int        m_FEIndex  = 1;             // It's always FE (all but request message type)
        private const    int        m_PIDIndex = 4;
        private const    int        m_PublicFE = 0xFE;
        /// <summary>
        /// These are static, so every ATA message shares them: a received SEND_ID sets both keys,
        /// and each encrypted response advances m_EncryptCode for all later ones.
        /// </summary>
        private static   byte       m_DecryptKey;
        private static   byte       m_EncryptKey;
        private static   int        m_EncryptCode;
        private const    string     m_DecryptMap  = "19AB5C7DED91961B8BB7A2787A895E0B924D84";
        private const    string     m_EncryptMap  = "19AB5C7DED91961B8BB7A2787A895E0B924D84";

        public CATAMessageV1(byte[] Message, int Count) : base(Message, Count)
        {
            // This runs after the base constructor has already parsed the bytes, so it replaces
            // the zero that GetNonBroadCastPID writes for a NULL command; later address reads then
            // use byte 2 as the destination.
            m_DestinationAddress = 2;
        }

        // Note that the "copy constructor" is NOT deep -- it
        // copies pointers and references where appropriate.
        // A deep copy is made in CDeviceViewV1 in the access methods.
        public CATAMessageV1(CATAMessageV1 ToCopy) : base (ToCopy)
        {
            m_DestinationAddress = 2;
        }

        // This is meant to be used only by the derived class create response messages
        protected CATAMessageV1() : base()
        {
            m_DestinationAddress = 2;
        }

        override public void Copy(out IDataLinkMessageV1 ToCopy)
        {
            ToCopy = new CATAMessageV1(this);
        }

        override public void Copy(IDataLinkMessageV1 ToCopy)
        {
            base.Copy (ToCopy);
        }

        public CommandCodes CommandCode
        {
            get
            {
                // Returns NULL unless byte 1 is 0xFE and at least four bytes exist; otherwise the
                // command is the upper nibble of byte 3.
                if((IsProprietary == false) || (Count < 4))
                {
                    return CommandCodes.NULL;
                }
                // Example: a byte 3 of 0xE6 gives command nibble 0xE0 and, through Key, key 6.
                return (CommandCodes)(GetByte(m_CommandCodeIndex) & 0xF0);
            }
        }

        public byte Key
        {
            get
            {
                // Has no length or proprietary check; on a message shorter than four bytes GetByte
                // yields 0, so Key is 0.
                return (byte)(GetByte(m_CommandCodeIndex) & 0x0F);
            }
        }

        override public bool IsProprietary
        {
            get{ return (GetByte(1) == m_PublicFE);}
        }

        override public bool    IsReadRequest
        {
            get
            {
                bool    Ret = false;

                switch(CommandCode)
                {
                    case CommandCodes.READ:
                    case CommandCodes.QUALIFIED_READ:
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
                    case CommandCodes.SELECTIVE_WRITE:
                    case CommandCodes.QUALIFIEDWRITE:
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
            get
            {
                bool    Ret = false;

                switch(CommandCode)
                {
                    case CommandCodes.SELECTIVE_WRITE_ECHO:
                    case CommandCodes.QUALIFIED_WRITE_ECHO:
                    case CommandCodes.READ:
                    case CommandCodes.QUALIFIEDWRITE:
                    case CommandCodes.ENCRYPTED_RESPONSE:
                    {
                        Ret = true;
                        break;
                    }
                    default:{break;}
                }

                return Ret;
            }
        }
        override public DATALINK    DataLink{ get{ return DATALINK.ATA;}}

        protected void FillPIDDataList()
        {
            // I haven't found any non-proprietary ATA1 messages yet
            GetNonBroadCastPID();
        }

        override public IDataLinkMessageV1  CreateResponseMessage()
        {
            CATAMessageV1 OutMessage = new CATAMessageV1();
            UInt64  Tmp = 0;

            if (m_RawData.Count == 0)
            {
                return OutMessage;
            }

            // Put PGN (if applicable) and Destination in for the response message
            // There are no security keys parameters in the response message header
            if (CommandCode == CommandCodes.NULL)
            {
               OutMessage.m_RawData.Add(SourceAddress);
            }
            else
            {
               OutMessage.m_RawData.Add(DestinationAddress);
               OutMessage.m_RawData.Add(m_PublicFE);           // This is always 0xFE
               OutMessage.m_RawData.Add(SourceAddress);
            }

            switch(CommandCode)
            {
                case CommandCodes.NULL:
                case CommandCodes.QUALIFIED_READ:
                case CommandCodes.SELECTIVE_WRITE:
                case CommandCodes.READ:
                case CommandCodes.QUALIFIEDWRITE:
                {
                    if((CommandCode == CommandCodes.QUALIFIED_READ) || (CommandCode == CommandCodes.SELECTIVE_WRITE))
                    {
                        OutMessage.m_RawData.Add(0x90);
                    }
                    else if(CommandCode != CommandCodes.NULL)
                    {
                        // Each encrypted response first advances the shared rolling code, then
                        // places it in the low nibble of the command byte, the same nibble Key
                        // reads; for example, code 2 gives byte 0xE2.
                        GetNextEncryptCode();
                        OutMessage.m_RawData.Add((byte)(0xE0 | (byte)m_EncryptCode));
                    }
                    for(int IDX = 0; IDX < m_PIDData.Count; IDX++)
                    {
                        Tmp = m_PIDData[IDX].PID;
                        // A PID tagged 0xFB in its high byte by GetNonBroadCastPID sends only its
                        // low byte, and so does every PID of a NULL command. Example: 0xFB23
                        // writes 0x23, while 0x1234 writes 0x12 then 0x34.
                        if(((Tmp & 0xFF00) != 0xFB00) && (CommandCode != CommandCodes.NULL))
                        {
                            OutMessage.m_RawData.Add((byte)(Tmp>>8));
                        }
                        OutMessage.m_RawData.Add((byte)Tmp);
                        for(int DataIDX = 0; DataIDX < m_PIDData[IDX].DataLength; DataIDX++)
                        {
                            OutMessage.m_RawData.Add(m_PIDData[IDX][DataIDX]);
                        }
                    }
                    break;
                }
                case CommandCodes.SEND_ID:
                {
                    // The reply carries the encrypt key that SecuritySetup chose while this
                    // request was parsed.
                    OutMessage.m_RawData.Add((byte)CommandCodes.SEND_ID);
                    OutMessage.m_RawData.Add(m_EncryptKey);
                    break;
                }
                default:{break;}
            }

            // This runs on the response, so whether the response is XORed depends on the command
            // nibble just written at its byte 3, not on the request's command.
            OutMessage.EncryptMessage();
            return OutMessage;
        }

        protected void GetNonBroadCastPID()
        {
            CPIDBaseV1      TmpPIDData;
            UInt16          TmpPID = 0;
            int             BytesIn = m_PIDIndex;
            IByteDataV1     PostPIDData;
            int             PIDSize = 1;

            // Read requests hold a two-byte PID at bytes 4-5; other non-NULL commands hold a
            // one-byte PID at byte 4.
            if (IsReadRequest)
            {
                TmpPID = GetWORD(BytesIn);
                BytesIn += 2;
                PIDSize = 2;
            }
            else if(CommandCode == CommandCodes.NULL)
            {
                m_DestinationAddress = 0;
                m_SourceAddress = 0;
                BytesIn = m_FEIndex;
                TmpPID = GetByte(BytesIn++);
            }
            else
            {
                TmpPID = GetByte(BytesIn++);
            }

            // For write requests, a first PID byte with bits 0xFC set also takes in the next byte;
            // for example, bytes 0xFD, 0x10 give PID 0xFD10 and BytesIn 6.
            if((IsWriteRequest == true) && ((TmpPID & 0xFC) == 0xFC))
            {
                // This will be the case with multibyte parameters in proprietary messages
                // such as ADDRESS_CLAIM
                TmpPID = (UInt16)((TmpPID << 8) | GetByte(BytesIn++));
            }
            else if((TmpPID & 0xFF00) == 0 && (CommandCode != CommandCodes.NULL))
            {
                TmpPID = (UInt16)(TmpPID | 0xFB00);
                if(PIDSize == 2)
                {
                    BytesIn--;
                }
            }

            TmpPIDData = new CExtendedPIDV1(TmpPID);
            // PREPID covers the bytes before BytesIn and POSTPID covers the remaining
            // Count-BytesIn bytes; the POSTPID range becomes the PID's data.
            m_RawData.AddVariable("PREPID", 0, BytesIn);
            PostPIDData = m_RawData.AddVariable("POSTPID", BytesIn, (Count-BytesIn));
            TmpPIDData.PIDData = PostPIDData;
            m_PIDData.Add(TmpPIDData);
        }

        override protected void ProcessReceivedMessage()
        {
            // Order matters: SecuritySetup must set the keys before DecryptMessage uses them, and
            // decryption must finish before the PID is parsed from byte 4 onward.
            SecuritySetup();
            DecryptMessage();
            FillPIDDataList();
        }

        protected void DecryptMessage()
        {
            byte    Key;

            if(IsEncryptedRequest)
            {
                // The key index is m_DecryptKey plus the low two bits of Key. It selects two hex
                // characters starting at twice that index, read as base 16; for example,
                // m_DecryptKey 3 and Key 6 give index 5, which is characters 10-11.
                Key = Convert.ToByte(m_DecryptMap.Substring((m_DecryptKey+(this.Key&0x03)) * 2, 2), 16);

                // Bytes 0-3 are left clear, so CommandCode and Key stay readable; XOR with the
                // same key restores the original bytes.
                for(int IDX = 4; IDX < Count; IDX++)
                    m_RawData[IDX] ^= Key;
            }
        }

        protected void EncryptMessage()
        {
            byte    Key;

            if(IsEncryptedRequest)
            {
                // Uses m_EncryptKey plus the rolling code m_EncryptCode; with the key at most 14
                // and the code at most 3, the index is at most 17.
                Key = Convert.ToByte(m_EncryptMap.Substring((m_EncryptKey+m_EncryptCode) * 2, 2), 16);

                for(int IDX = 4; IDX < Count; IDX++)
                    m_RawData[IDX] ^= Key;
            }
        }

        private void GetNextEncryptCode()
        {
            // Cycles through 0, 1, 2, 3; starting from the static default of 0, the first response
            // uses 1.
            m_EncryptCode = (++m_EncryptCode)%4;
        }

        protected void SecuritySetup()
        {
            if(CommandCode == CommandCodes.SEND_ID)
            {
                byte[]  RandByte = new byte[1];

                using(RandomNumberGenerator Rand = RandomNumberGenerator.Create())
                {
                    Rand.GetBytes(RandByte);
                }

                // m_EncryptKey is 0-14, and m_DecryptKey, taken from the low nibble of byte 4, is
                // 0-15; adding the two-bit offset, the decrypt index reaches at most 18.
                m_EncryptKey = (byte)(RandByte[0] % 15);
                m_DecryptKey = (byte)(GetByte(m_PIDIndex) & 0x0F);
            }
        }
    }
}
