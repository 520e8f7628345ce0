/*
 * Base class for the BDT states: it holds the data link and the message IDs and packet size that
 * belong to it. Both constructors store the link first and then call SetupPIDS, because SetupPIDS
 * branches on m_DataLink and the handlers in derived states read the resulting IDs. The
 * ConnectionResponse codes are written into connection replies, and TransferCommand bytes begin
 * each transfer command message. Derived states read the IDs and the packet size only through the
 * protected properties.
 */
using System.ComponentModel;
using Common.States;
using Common;
using Common.Static.Managers;
using ECMPlugin.Views.Enums;
using UnversionedData.BDT;

namespace BDTManager
{
    public abstract class CBDTCDLATABase : CBDTBase
    {
        /// <summary>
        /// These values are cast to ushort and written as two byte codes into the EndOfData field
        /// of a connection response.
        /// </summary>
        public enum ConnectionResponse
        {
            ConnectionAccepted = 0,
            DataTypeNotSupported = 1,
            DataIndexNotSupported = 2,
            FileTooLarge = 3,
            EncryptionNotSupported = 4,
            CompressionNotSupported = 5,
            TooManyConnections = 6,
            Busy = 7,
            InappropriateSecurityLevel = 8,
            ConditionsNotMet = 9,
            VersionNotSupported = 10
        }

        /// <summary>
        /// The first byte of a command message; CBDTDataReadState picks its handler by this byte
        /// and sends RequestToSend itself.
        /// </summary>
        public enum TransferCommand : byte
        {
            RequestToSend = 0x01,
            ClearToSend = 0x02,
            Pause = 0x03,
            EndOfMessage = 0x04
        }

        /// <summary>
        /// Sent in the version reply as a 16-bit value.
        /// </summary>
        protected const ushort m_PROTOCOL = 2;
        /// <summary>
        /// All of these stay zero until SetupPIDS runs in the constructor.
        /// </summary>
        private ushort m_BDTCommandPid = 0;
        private ushort m_BDTDataPid = 0;
        private ushort m_BDTConnectionResponsePid = 0;
        private ushort m_BDTConnectionRequestPid = 0;
        private ushort m_BDTVersionsRequestPid = 0;
        private int m_MaxDataLength = 0;
        private DATALINK m_DataLink;

        public CBDTCDLATABase(DATALINK DataLink, IStateManager Manager, BindingList<CBDTFileParser> BDTFiles)
            : base(Manager, BDTFiles)
        {
            m_DataLink = DataLink;
            SetupPIDS();
        }


        /// <summary>
        /// Used by CBDTDataReadState, which passes a timeout of 3000 on to CBDTBase.
        /// </summary>
        public CBDTCDLATABase(DATALINK DataLink, IStateManager Manager, BindingList<CBDTFileParser> BDTFiles, int Timeout)
            : base(Manager, BDTFiles, Timeout)
        {
            m_DataLink = DataLink;
            SetupPIDS();
        }

        /// <summary>
        /// Must run in the constructor before any message is handled, because the handlers read
        /// these IDs. Any link other than CDL gets the second set.
        /// </summary>
        protected void SetupPIDS()
        {
            // Only CDL gets the first set of IDs; every other DATALINK value falls through to the
            // second set.
            if (m_DataLink == DATALINK.CDL)
            {
                m_BDTCommandPid = 0x92;
                m_BDTDataPid = 0x93;
                m_BDTConnectionResponsePid = 0xF85F;
                m_BDTConnectionRequestPid = 0xF85E;
                m_BDTVersionsRequestPid = 0xF86A;
                // Packet payload size used to split files into messages; CDL allows 24 bytes,
                // the other link 10.
                m_MaxDataLength = 24;
            }
            else
            {
                m_BDTCommandPid = 0xFE43;
                m_BDTDataPid = 0xFE44;
                m_BDTConnectionResponsePid = 0xFE18;
                m_BDTConnectionRequestPid = 0xFE17;
                m_BDTVersionsRequestPid = 0xFE15;
                m_MaxDataLength = 10;
            }
        }

        /// <summary>
        /// The ID properties have setters, so a derived state can replace an ID after SetupPIDS has
        /// run; MaxDataLength and DataLink are read only.
        /// </summary>
        protected ushort BDTCommandPid
        {
            set { m_BDTCommandPid = value; }
            get { return m_BDTCommandPid; }
        }

        protected ushort BDTDataPid
        {
            set { m_BDTDataPid = value; }
            get { return m_BDTDataPid; }
        }

        protected ushort BDTConnectionResponsePid
        {
            set { m_BDTConnectionResponsePid = value; }
            get { return m_BDTConnectionResponsePid; }
        }

        protected ushort BDTConnectionRequestPid
        {
            set { m_BDTConnectionRequestPid = value; }
            get { return m_BDTConnectionRequestPid; }
        }

        protected ushort BDTVersionsRequestPid
        {
            set { m_BDTVersionsRequestPid = value; }
            get { return m_BDTVersionsRequestPid; }
        }

        protected int MaxDataLength
        {
            get { return m_MaxDataLength; }
        }

        protected DATALINK DataLink
        {
            get { return m_DataLink; }
        }
    }
}
