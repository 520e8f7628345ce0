/*
 * Base class for data-link messages. It keeps the raw bytes, the positions of the source and
 * destination address bytes, a processed flag and the list of parsed PIDs. The byte-array
 * constructor loads the bytes and then calls the abstract ProcessReceivedMessage, so each derived
 * class parses inside the base constructor. The copy constructor and Copy duplicate the raw data
 * and every PID, then point the first PID at the copy's own POSTPID range. GetByte and GetWORD
 * return 0 for positions past the end instead of throwing.
 */
using System;
using System.Collections.Generic;

using ECMPlugin.Views.Interfaces;
using ECMPlugin.Views.Enums;

namespace ECMPlugin.VersionedData.Messages
{
	/// <summary>
	/// Summary description for CDataLinkMessageV1.
	/// </summary>
	[Serializable()]
	public abstract class CDataLinkMessageV1 : IDataLinkMessageV1
    {
        /// <summary>
        /// These are indexes of the address bytes within m_RawData, not the address values.
        /// </summary>
        protected int         m_SourceAddress;
        protected int         m_DestinationAddress;
        protected bool        m_HasBeenProcessed;

        protected IByteDataV1       m_RawData;
        protected List<IPIDBaseV1>  m_PIDData = new List<IPIDBaseV1>();

		public CDataLinkMessageV1(byte[] Message, int Count)
		{
			m_RawData  = new CByteDataV1(Count);
            m_RawData.AddRange(Message);
            // This is a virtual call from the constructor: derived field initializers have already
            // run, but derived constructor bodies run only after parsing.
            ProcessReceivedMessage();
		}

        // Note that the "copy constructor" is NOT deep -- it
        // copies pointers and references where appropriate.
        // A deep copy is made in CDeviceViewV1 in the access methods.
        public CDataLinkMessageV1(CDataLinkMessageV1 ToCopy)
        {
            m_RawData = new CByteDataV1();
            Copy(ToCopy);
        }

        // This is meant to be used only by the derived class create response messages
        protected CDataLinkMessageV1()
        {
            m_RawData = new CByteDataV1();
        }

        public virtual void Copy(IDataLinkMessageV1 ToCopy)
        {
            // SourceIndex and DestinationIndex supply the source message's address positions.
            m_HasBeenProcessed = ToCopy.HasBeenProcessed;
            m_SourceAddress    = ToCopy.SourceIndex;
            m_DestinationAddress  = ToCopy.DestinationIndex;
            
            // The raw data is duplicated first, because the POSTPID range below is taken from this
            // new copy.
            ToCopy.RawData.Copy(out m_RawData);

            IPIDBaseV1   PIDData;
            List<IPIDBaseV1> DataList = ToCopy.GetPIDDataList();
            m_PIDData = new List<IPIDBaseV1>(DataList.Count);
            foreach(IPIDBaseV1 ThePIDData in DataList)
            {
                ThePIDData.Copy(out PIDData);
                m_PIDData.Add(PIDData);
            }

            if(m_RawData.ContainsVariable("POSTPID") && (m_PIDData.Count > 0))
            {
                // Only the first PID is rebound, so its data refers to this copy's raw bytes
                // rather than the source message's.
                m_PIDData[0].PIDData = m_RawData["POSTPID"];
            }
        }

        public int SourceIndex
        {
            get{ return m_SourceAddress;}
        }

        public int DestinationIndex
        {
            get{ return m_DestinationAddress;}
        }

        public virtual byte SourceAddress
        {
           get{ return GetByte(m_SourceAddress);}
           set
           {
               // Pads with zero bytes up to the index before writing; for example, Count 0 and
               // index 2 add three zeros, then set byte 2.
               if(m_SourceAddress >= m_RawData.Count)
               {
                   while(m_RawData.Count <= m_SourceAddress)
                   {
                       m_RawData.Add(0);
                   }
               }

               m_RawData[m_SourceAddress] = value;
           }
        }

        public virtual byte DestinationAddress
        {
           get{ return GetByte(this.m_DestinationAddress);}
           set
           {
               if(m_DestinationAddress >= m_RawData.Count)
               {
                   while(m_RawData.Count <= m_DestinationAddress)
                   {
                       m_RawData.Add(0);
                   }
               }

               m_RawData[m_DestinationAddress] = value;
           }
        }

        public abstract void    Copy(out IDataLinkMessageV1 ToCopy);
        public abstract bool    IsReadRequest       {get;}
        public abstract bool    IsWriteRequest      {get;}
        public abstract bool    IsEncryptedRequest  {get;}
        public abstract bool    IsProprietary   {get;}

        public List<IPIDBaseV1>   GetPIDDataList()
        {
            // Returns the list itself, so any change the caller makes affects this message.
            return m_PIDData;
        }

        public void SetPIDDataList(List<IPIDBaseV1> PIDData)
        {
            m_PIDData = PIDData;
        }

        public abstract IDataLinkMessageV1  CreateResponseMessage();
        public abstract DATALINK            DataLink { get;}

        public bool HasBeenProcessed
        {
            get{ return m_HasBeenProcessed;}
            set{ m_HasBeenProcessed = value;}
        }

        public byte[] ToArray()
        {
            return m_RawData.ToArray();
        }

        public Int32 Count
        {
            get{ return m_RawData.Count;}
        }

        public IPIDBaseV1 PIDData
        {
            get
            {
                // This should never happen, but we check anyway
                if((m_PIDData.Count == 0) || (m_PIDData[0] == null))
                {
                    throw new ArgumentNullException("CDataLinkMessageV1::m_PIDData is null.  This indicates a serious processing error.");
                }

                return m_PIDData[0];
            }
        }

        public UInt64 PID
        {
            get{ return PIDData.PID;}

            set
            {
                // Replaces only the first PID with one built by GetPID from the new value and
                // keeps the existing data range; an empty list throws through PIDData.
                IByteDataV1 Data = PIDData.PIDData;
                CPIDBaseV1  NewPID = (CPIDBaseV1)CPIDBaseV1.GetPID(value);
                NewPID.PIDData = Data;
                m_PIDData[0] = NewPID;
            }
        }

        public IByteDataV1 RawData
        {
            get{ return m_RawData;}
        }

        protected abstract void ProcessReceivedMessage();

        protected byte GetByte(int Index)
        {
            byte Ret = 0;

            if (Count > Index)
            {
                Ret = m_RawData[Index];
            }

            return Ret;
        }

        protected UInt16 GetWORD(int Index)
        {
            UInt16 Ret = 0;

            if (Count > Index)
            {
                Ret =  m_RawData[Index];
            }
            // Reads big-endian: bytes 0x12, 0x34 give 0x1234, and if only the first byte exists
            // the result is that byte alone, 0x0012.
            if (Count > (Index + 1))
            {
                 Ret = (UInt16)((Ret << 8) | m_RawData[Index+1]);
            }

            return Ret;
        }
    }
}
