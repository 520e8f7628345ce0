/*
 * Wraps a COM communication adapter so data-link messages can be sent and received through an
 * IMessageHandler. Startup stores the link settings and starts a thread that builds the adapter
 * through the gateway and calls Setup with a CADetectNotification that holds this wrapper.
 * CreateTransport needs m_CA from that step. It then opens the transport, registers a CCADispatch
 * with a filter, subscribes MessageReceived and starts the transmit thread. Messages given to
 * ProcessMessage are queued and sent by TxMessageThread, incoming ones are forwarded to the
 * Startup handler, and Stop tears all of this down under the shared m_Locker.
 */
using System;
using System.Threading;
using Common.Messaging;
using Common;
using Common.Enums;

namespace DataLink
{
	public class CCommAdapterWrapper : IMessageHandler
	{


        /// <summary>
        /// Serializes adapter creation, transport creation, each transmit and Stop across the
        /// caller, the setup thread and the transmit thread.
        /// </summary>
        Object m_Locker = new Object();
		private COMMUNICATIONADAPTERSERVERLib.CommunicationAdapterGateway m_CAGateway;
		private COMMUNICATIONADAPTERSERVERLib.ICommunicationAdapter m_CA;
        private CADetectNotification m_SetupNotification;
        private COMMUNICATIONADAPTERSERVERLib.ICommunicationAdapterTransport m_CATransport;
        private CCADispatch m_CADispatch;
        private IMessageHandler m_MessageCallBack;
        private CMessageQueue m_MessageQueue;
        
        private ECMPlugin.Views.Enums.DATALINK m_DL;
		private COMPORT m_Port;
		private BAUDRATE m_Rate;
		private uint m_Instance;
		private ulong m_ECMTag;
        private Boolean m_IsRunning;
        #region Constructor / Operators


		public CCommAdapterWrapper()
		{
            m_IsRunning = false;
			m_CA = null;
			m_CADispatch = null;
			m_CATransport = null;
			m_ECMTag = 0;
			m_Instance = 0;
            m_MessageQueue = new CMessageQueue();
		}
        /// <summary>
        /// The finalizer calls Stop, so the queue is shut down and the adapter stopped even if the
        /// owner never calls Stop.
        /// </summary>
        ~CCommAdapterWrapper()
        {
            Stop();
        }

		#endregion

		#region Public Interface

        public void Startup(IMessageHandler Handler, ECMPlugin.Views.Enums.DATALINK DL, COMPORT Port, BAUDRATE Rate, UInt64 ECMTag, UInt32 Instance)
        {
            // A second Startup stops the running adapter first, dropping its dispatch subscription
            // and transport before new settings are stored.
            if (m_IsRunning)
            {//first stop the old one.
                Stop();
            }
            m_MessageCallBack = Handler;
			m_DL = DL;
			m_Port = Port;
			m_Rate = Rate;
			m_Instance = Instance;
			m_ECMTag = ECMTag;
			m_CATransport = null;
			m_CADispatch = null;

            // Startup returns before m_CA exists, and m_IsRunning stays false until
            // CreateTransport succeeds.
            Thread thread = new Thread(new ParameterizedThreadStart(StartComAdapterThread));
            thread.Start(this);
        }

        public static void StartComAdapterThread(object ThisCommAdapter)
        {
            CCommAdapterWrapper thisCommAdapter = ThisCommAdapter as CCommAdapterWrapper;
            if (thisCommAdapter != null)
            {
                lock (thisCommAdapter.m_Locker)
                {
                    thisCommAdapter.m_CAGateway = new COMMUNICATIONADAPTERSERVERLib.CommunicationAdapterGatewayClass();
                    COMMUNICATIONADAPTERSERVERLib.CommunicationAdapterSetupInformation SetupInfo;
                   
                    SetupInfo = new COMMUNICATIONADAPTERSERVERLib.CommunicationAdapterSetupInformationClass();
                    // Each setting is cast by numeric value to the COM enum, so the local and COM
                    // enums must keep matching values.
                    SetupInfo.BaudRate = (COMMUNICATIONADAPTERSERVERLib.E_BAUD_RATE)thisCommAdapter.m_Rate;
                    SetupInfo.DataLink = (COMMUNICATIONADAPTERSERVERLib.E_DATA_LINK_TYPE)thisCommAdapter.m_DL;
                    SetupInfo.ComPort = (COMMUNICATIONADAPTERSERVERLib.E_COM_PORT)thisCommAdapter.m_Port;
                    thisCommAdapter.m_CA = (COMMUNICATIONADAPTERSERVERLib.ICommunicationAdapter)thisCommAdapter.m_CAGateway.CreateCommunicationAdapter((COMMUNICATIONADAPTERSERVERLib.T_COMMUNICATION_ADAPTER)(7));
                    thisCommAdapter.m_SetupNotification = new CADetectNotification(thisCommAdapter);
                    thisCommAdapter.m_CA.Setup(SetupInfo, thisCommAdapter.m_SetupNotification);
                }
            }
        }

        public void Stop()
        {
            lock (m_Locker)
            {
                m_IsRunning = false;
                // TxMessageThread exits only when the queue reports ShutDownHandle, so shutting
                // the queue down here is what ends that thread.
                m_MessageQueue.ShutDown();
                m_MessageCallBack = null;
                if (m_CADispatch != null)
                {
                    // A new delegate with the same target and method compares equal, so this
                    // removes the handler added in CreateTransport.
                    m_CADispatch.MessageArrived -= new MessageEventHandler(MessageReceived);
                    m_CADispatch = null;
                }
                m_CATransport = null;
                if (m_CA != null)
                {
                    m_CA.Stop();
                    m_CA = null;
                }
            }
        }

        public void CreateTransport()
        {
            lock(m_Locker)
            {
                // Any failure creating or casting the transport returns with m_IsRunning
                // unchanged, so IsRunning shows whether the link came up.
                try
                {
				    object transport = m_CA.CreateTransport();
                    m_CATransport = (COMMUNICATIONADAPTERSERVERLib.ICommunicationAdapterTransport)transport;
                }
                catch (Exception)
                {
                    return;
                }
			    if (m_DL == ECMPlugin.Views.Enums.DATALINK.J1939)
			    {
                    byte[] address = UnversionedData.Functions.HelperFunctions.CreateJ1939Address(m_ECMTag, (Byte)m_Instance).ToArray();
				    if (address != null)
				    {
                          // The COM call takes a length plus the first element by reference, which
                          // is how the whole byte array reaches the adapter.
                          m_CA.ProtectJ1939Address(address.Length, ref address[0]);
				    }
			    }

                m_CADispatch = new CCADispatch();
                Byte[] Filter = CreateFilters();
                m_CATransport.Register(m_CADispatch);
                if (Filter != null)
			    {
				    // CreateFilters returns a non-empty array in every case, so Filter[0] is
				    // always valid and AddFilter always runs.
				    m_CATransport.AddFilter(Filter.Length, ref Filter[0]);
			    }

                m_CADispatch.MessageArrived += new MessageEventHandler(MessageReceived);

                Thread thread = new Thread(new ParameterizedThreadStart(TxMessageThread));
                thread.Start(this);




                // Set last, only after the transport, dispatch subscription and transmit thread
                // all exist.
                m_IsRunning = true;
            }
        }

        public Boolean IsRunning
        {
            get { return m_IsRunning; }
        }
        #endregion


        #region Private / protected Functions
        public void ProcessMessage(ECMPlugin.Views.Interfaces.IDataLinkMessageV1 MessageToProcess)
        {
            m_MessageQueue.Enqueue(MessageToProcess);
           
        }

        public static void TxMessageThread(object ThisCommAdapter)
        {
            ECMPlugin.Views.Interfaces.IDataLinkMessageV1 msg = null;
            CCommAdapterWrapper thisCA = (CCommAdapterWrapper)ThisCommAdapter;
            Boolean stop = false;
            int Handle = 0;
            while(!stop)
            {
               
                // The wait happens outside m_Locker, so Stop can take the lock and shut the queue
                // down while this thread is blocked.
                Handle = thisCA.m_MessageQueue.WaitForMessage(ref msg);
                lock (thisCA.m_Locker)
                {
                    switch ((CMessageQueue.Handles)Handle)
                    {
                        case CMessageQueue.Handles.QueueHandle:
                            // Empty messages are dropped. What goes out is the response built from
                            // the queued message, not the queued message itself.
                            if (msg.Count > 0)
                            {
                                ECMPlugin.Views.Interfaces.IDataLinkMessageV1 OutMsg = msg.CreateResponseMessage();
                                Byte[] messageArray = OutMsg.ToArray();
                                if (thisCA != null && thisCA.m_CATransport != null)
                                {
                                    thisCA.m_CATransport.TxMessage(OutMsg.Count, ref messageArray[0]);
                                }
                            }
                            break;
                        case CMessageQueue.Handles.ShutDownHandle:
                            stop = true;
                            break;
                    }
                }
            }
            
            
        }

		/// <summary>
		/// Builds the receive filter for the current data link. KWP2000 repeats bits 40 to 47 of
		/// m_ECMTag after each byte. For example, an ECMTag of 0x2A0000000000 gives 0x2A in every
		/// second position. J1939 puts the low byte of m_Instance in its first entry. Any other
		/// link gets a single zero byte.
		/// </summary>
		private Byte[] CreateFilters()
		{
			Byte[] FilterBytes = null;
			switch (m_DL)
			{
				case ECMPlugin.Views.Enums.DATALINK.CARB:
                    FilterBytes = new Byte[] { 0xAC, 0xAB, 0xA2, 0x00, 0xB5 };
					break;

				case ECMPlugin.Views.Enums.DATALINK.KWP2000:
					FilterBytes = new Byte[] {0x0D, (Byte)(m_ECMTag >> 40), 0x0C, (Byte)(m_ECMTag >> 40), 0x09, (Byte) (m_ECMTag >> 40),
											0xA2, (Byte)(m_ECMTag >> 40), 0x35, (Byte) (m_ECMTag >> 40), 0x0D , 0xFE};
					break;

				case ECMPlugin.Views.Enums.DATALINK.J1939:
					FilterBytes = new Byte[] {0x08,0x00,0x00,0x00,0x00,0x00,(Byte) m_Instance,  
											  0x08,0x00,0x00,0x00,0x00,0x00,0xFF};
					break;

				default:
					FilterBytes = new Byte[] { 0x00 };
					break;
			}

			return FilterBytes;
		}


     

        /// <summary>
        /// Pops one message per event and forwards it only if a handler is still set. Exceptions
        /// from the pop or the handler are swallowed, so they never reach the dispatch that raised
        /// the event. This runs without m_Locker.
        /// </summary>
        void MessageReceived(object sender, EventArgs e)
        {
            try
            {
                ECMPlugin.Views.Interfaces.IDataLinkMessageV1 newMsg = m_CADispatch.PopMessage();
                if (newMsg != null && m_MessageCallBack != null)
                {
                    
                    m_MessageCallBack.ProcessMessage(newMsg);
                }
            }
            catch (Exception) { }
        }

        #endregion
	}
}
