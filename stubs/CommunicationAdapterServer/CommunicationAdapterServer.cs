// Stand-in for COMMUNICATIONADAPTERSERVERLib, the COM type library of the vendor's Communication Adapter Server and
// the serial data-link device behind it, which 014_DataLink drives. Only the members 014 calls. The device is a
// loopback: a frame written on its outside end (CommunicationAdapterLoopback.Write) arrives at every running adapter
// transport of that data link (through its dispatch's RxMessage) whose filters let it pass; every frame a transport
// sends (TxMessage) can be read back there (CommunicationAdapterLoopback.Read). The enum values are those of 033's
// BAUDRATE and COMPORT and of 035's DATALINK, which 014 casts to them.
using System;
using System.Collections.Generic;
using System.Threading;

namespace COMMUNICATIONADAPTERSERVERLib
{
    public enum E_BAUD_RATE
    {
        BAUD_RATE_9600 = 0, BAUD_RATE_19200, BAUD_RATE_38400, BAUD_RATE_57600, BAUD_RATE_115200, BAUD_RATE_ANY,
        BAUD_RATE_USE_CURRENT, BAUD_RATE_230400, BAUD_RATE_460800, BAUD_RATE_N5, BAUD_RATE_N4, BAUD_RATE_N3,
        BAUD_RATE_N2, BAUD_RATE_N1, BAUD_RATE_DEFAULT, BAUD_RATE_P1, BAUD_RATE_P2
    }

    public enum E_COM_PORT { COM_PORT_1 = 0, COM_PORT_2, COM_PORT_3, COM_PORT_4, COM_PORT_5 = 105 }

    public enum E_DATA_LINK_TYPE
    {
        DATA_LINK_CDL = 0, DATA_LINK_ATA, DATA_LINK_J1939, DATA_LINK_VDIAG, DATA_LINK_ETHERNET, DATA_LINK_CARB,
        DATA_LINK_KWP2000, DATA_LINK_CDL2, DATA_LINK_NONE
    }

    /// <summary>The data link a received frame came from; the numbers of E_DATA_LINK_TYPE.</summary>
    public enum T_DATALINK { T_DATALINK_CDL = 0, T_DATALINK_TA = 1, T_DATALINK_J1939 = 2 }

    /// <summary>014 asks for adapter type 7, the serial data-link adapter.</summary>
    public enum T_COMMUNICATION_ADAPTER { T_COMMUNICATION_ADAPTER_SERIAL = 7 }

    public interface ICommunicationAdapterDetectNotification
    {
        void SetupComplete(int Result);
        void TestComplete(int Success);
    }

    public interface ICommunicationAdapterDispatch
    {
        void RxMessage(T_DATALINK DataLink, int TimeStamp, int Count, ref byte Message);
    }

    public interface ICommunicationAdapterTransport
    {
        void Register(ICommunicationAdapterDispatch Dispatch);
        void AddFilter(int Count, ref byte Filter);
        void TxMessage(int Count, ref byte Message);
    }

    public interface ICommunicationAdapter
    {
        void Setup(CommunicationAdapterSetupInformation SetupInfo, ICommunicationAdapterDetectNotification Notification);
        void Stop();
        object CreateTransport();
        void ProtectJ1939Address(int Count, ref byte Address);
    }

    public interface CommunicationAdapterSetupInformation
    {
        E_BAUD_RATE BaudRate { get; set; }
        E_DATA_LINK_TYPE DataLink { get; set; }
        E_COM_PORT ComPort { get; set; }
    }

    public class CommunicationAdapterSetupInformationClass : CommunicationAdapterSetupInformation
    {
        public E_BAUD_RATE BaudRate { get; set; }
        public E_DATA_LINK_TYPE DataLink { get; set; }
        public E_COM_PORT ComPort { get; set; }
    }

    public interface CommunicationAdapterGateway
    {
        object CreateCommunicationAdapter(T_COMMUNICATION_ADAPTER AdapterType);
    }

    public class CommunicationAdapterGatewayClass : CommunicationAdapterGateway
    {
        public object CreateCommunicationAdapter(T_COMMUNICATION_ADAPTER AdapterType)
        {
            return new CommunicationAdapter();
        }
    }

    internal static class Marshalling
    {
        public static unsafe byte[] ToArray(int Count, ref byte First)
        {
            byte[] Bytes = new byte[Count];

            fixed (byte* Pointer = &First)
            {
                for (int i = 0; i < Count; i++)
                {
                    Bytes[i] = Pointer[i];
                }
            }
            return Bytes;
        }
    }

    internal class CommunicationAdapter : ICommunicationAdapter
    {
        private E_DATA_LINK_TYPE m_DataLink;
        private Transport m_Transport;

        public void Setup(CommunicationAdapterSetupInformation SetupInfo, ICommunicationAdapterDetectNotification Notification)
        {
            m_DataLink = SetupInfo.DataLink;
            // The loopback device is found at once; 0 is success.
            Notification.SetupComplete(0);
        }

        public void Stop()
        {
            CommunicationAdapterLoopback.ReleaseJ1939Address(this);
            if (m_Transport != null)
            {
                CommunicationAdapterLoopback.Remove(m_Transport);
                m_Transport = null;
            }
        }

        public object CreateTransport()
        {
            m_Transport = new Transport((T_DATALINK)m_DataLink);
            return m_Transport;
        }

        /// <summary>The J1939 address the ECM claims: its first byte (then the 8-byte device name).</summary>
        public void ProtectJ1939Address(int Count, ref byte Address)
        {
            CommunicationAdapterLoopback.ClaimJ1939Address(this, Marshalling.ToArray(Count, ref Address)[0]);
        }
    }

    internal class Transport : ICommunicationAdapterTransport
    {
        public readonly T_DATALINK DataLink;
        public ICommunicationAdapterDispatch Dispatch;
        private readonly List<byte[]> m_Filters = new List<byte[]>();

        public Transport(T_DATALINK Link)
        {
            DataLink = Link;
        }

        public void Register(ICommunicationAdapterDispatch NewDispatch)
        {
            Dispatch = NewDispatch;
            CommunicationAdapterLoopback.Add(this);
        }

        /// <summary>
        /// J1939 filters are 7-byte entries laid out like a frame header (flags, PGN in 3 bytes, priority, source,
        /// destination); flag 0x08 lets frames to that destination pass. Other data links take every frame.
        /// </summary>
        public void AddFilter(int Count, ref byte Filter)
        {
            byte[] Bytes = Marshalling.ToArray(Count, ref Filter);

            lock (m_Filters)
            {
                for (int Start = 0; DataLink == T_DATALINK.T_DATALINK_J1939 && Start + 7 <= Count; Start += 7)
                {
                    m_Filters.Add(new List<byte>(Bytes).GetRange(Start, 7).ToArray());
                }
            }
        }

        /// <summary>J1939 frames: 3 PGN bytes (most significant first), priority, source, destination, data.</summary>
        public bool Passes(byte[] Frame)
        {
            lock (m_Filters)
            {
                if (m_Filters.Count == 0)
                {
                    return true;
                }
                foreach (byte[] Entry in m_Filters)
                {
                    if ((Entry[0] & 0x08) != 0 && Frame.Length > 5 && Frame[5] == Entry[6])
                    {
                        return true;
                    }
                }
                return false;
            }
        }

        public void TxMessage(int Count, ref byte Message)
        {
            CommunicationAdapterLoopback.Transmitted(DataLink, Marshalling.ToArray(Count, ref Message));
        }
    }

    /// <summary>
    /// The outside end of the loopback device: what a tool on the data link would send and see.
    /// </summary>
    public static class CommunicationAdapterLoopback
    {
        private static readonly object m_Lock = new object();
        private static readonly List<Transport> m_Transports = new List<Transport>();
        private static readonly Dictionary<T_DATALINK, Queue<byte[]>> m_Sent = new Dictionary<T_DATALINK, Queue<byte[]>>();
        private static readonly Dictionary<object, byte> m_J1939Addresses = new Dictionary<object, byte>();

        internal static void Add(Transport NewTransport)
        {
            lock (m_Lock)
            {
                m_Transports.Add(NewTransport);
                Monitor.PulseAll(m_Lock);
            }
        }

        internal static void Remove(Transport OldTransport)
        {
            lock (m_Lock)
            {
                m_Transports.Remove(OldTransport);
            }
        }

        internal static void ClaimJ1939Address(object Adapter, byte Address)
        {
            lock (m_Lock)
            {
                m_J1939Addresses[Adapter] = Address;
            }
        }

        internal static void ReleaseJ1939Address(object Adapter)
        {
            lock (m_Lock)
            {
                m_J1939Addresses.Remove(Adapter);
            }
        }

        internal static void Transmitted(T_DATALINK DataLink, byte[] Frame)
        {
            lock (m_Lock)
            {
                if (!m_Sent.ContainsKey(DataLink))
                {
                    m_Sent.Add(DataLink, new Queue<byte[]>());
                }
                m_Sent[DataLink].Enqueue(Frame);
                Monitor.PulseAll(m_Lock);
            }
        }

        private static TimeSpan Remaining(DateTime End)
        {
            return End > DateTime.UtcNow ? End - DateTime.UtcNow : TimeSpan.Zero;
        }

        /// <summary>J1939 addresses claimed by the running ECMs.</summary>
        public static byte[] J1939Addresses
        {
            get { lock (m_Lock) { return new List<byte>(m_J1939Addresses.Values).ToArray(); } }
        }

        /// <summary>
        /// Puts a frame on the data link. Waits up to TimeOut ms for a running transport of that link (the ECMs set
        /// up on their own threads) and hands the frame to every one whose filters let it pass; false when none did.
        /// </summary>
        public static bool Write(T_DATALINK DataLink, byte[] Frame, int TimeOut)
        {
            List<Transport> Receivers = new List<Transport>();
            DateTime End = DateTime.UtcNow.AddMilliseconds(TimeOut);

            lock (m_Lock)
            {
                while (!m_Transports.Exists(T => T.DataLink == DataLink) && DateTime.UtcNow < End)
                {
                    Monitor.Wait(m_Lock, Remaining(End));
                }
                Receivers = m_Transports.FindAll(T => T.DataLink == DataLink && T.Passes(Frame));
            }
            foreach (Transport Receiver in Receivers)
            {
                Receiver.Dispatch.RxMessage(DataLink, Environment.TickCount, Frame.Length, ref Frame[0]);
            }
            return Receivers.Count > 0;
        }

        /// <summary>The next frame sent on the data link, waiting up to TimeOut ms; null when none came.</summary>
        public static byte[] Read(T_DATALINK DataLink, int TimeOut)
        {
            DateTime End = DateTime.UtcNow.AddMilliseconds(TimeOut);

            lock (m_Lock)
            {
                while (!(m_Sent.ContainsKey(DataLink) && m_Sent[DataLink].Count > 0) && DateTime.UtcNow < End)
                {
                    Monitor.Wait(m_Lock, Remaining(End));
                }
                return m_Sent.ContainsKey(DataLink) && m_Sent[DataLink].Count > 0 ? m_Sent[DataLink].Dequeue() : null;
            }
        }
    }
}
