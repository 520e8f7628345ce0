/*
 * Queues data-link messages that the communication adapter delivers through RxMessage, and raises
 * MessageArrived after each one. Consumers drain the queue with PopMessage, which returns null
 * once it is empty. A mutex guards the queue so RxMessage and PopMessage can run on different
 * threads.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using COMMUNICATIONADAPTERSERVERLib;
using ECMPlugin.VersionedData;
using ECMPlugin.VersionedData.Messages;
using ECMPlugin.Views.Interfaces;

namespace DataLink
{
    public class CCADispatch : ICommunicationAdapterDispatch
    {
        private Mutex m_MessageMutex;
        private Queue<IDataLinkMessageV1> m_MessageQueue;

        public CCADispatch()
        {
           m_MessageQueue = new Queue<IDataLinkMessageV1>();
           m_MessageMutex = new Mutex();
        }

        /// <summary>
        /// Removes and returns the oldest queued message, in arrival order, or null when nothing is
        /// queued.
        /// </summary>
        public IDataLinkMessageV1 PopMessage()
        {            
            IDataLinkMessageV1 Retval = null;

            m_MessageMutex.WaitOne();

            if (m_MessageQueue.Count > 0)
            {
                Retval = m_MessageQueue.Dequeue();
            }

            m_MessageMutex.ReleaseMutex();

            return Retval;
        }

        public event MessageEventHandler MessageArrived;
        protected virtual void OnMessageArrived(EventArgs e)
        {
            if (MessageArrived != null)
            {
                MessageArrived(this, e);
            }
        }

        /// <summary>
        /// The adapter passes the buffer as a ref to its first byte. Pinning that byte lets Count
        /// bytes be read through a pointer into a managed array, which the message objects can keep
        /// after this call returns.
        /// </summary>
        unsafe void ICommunicationAdapterDispatch.RxMessage(T_DATALINK DataLink, int TimeStamp, int Count, ref byte Message)
        {
            IDataLinkMessageV1 NewMessage = null;
            byte[] TmpMessage = new byte[Count];

            fixed (byte* ptr = &Message)
            {
                for (int i = 0; i < Count; i++)
                {
                    TmpMessage[i] = ptr[i];
                }
            }

            // The link type picks the message class; each class receives the copied bytes and
            // their count.
            switch (DataLink)
            {
                case T_DATALINK.T_DATALINK_TA:
                    NewMessage = new CATAMessageV1(TmpMessage, Count);
                    break;

                case T_DATALINK.T_DATALINK_CDL:
                    NewMessage = new CCDLMessageV1(TmpMessage, Count);
                    break;

                case T_DATALINK.T_DATALINK_J1939:
                    NewMessage = new CJ1939MessageV1(TmpMessage, Count);
                    break;

            }

            // The message is enqueued under the same mutex that PopMessage takes.
            m_MessageMutex.WaitOne();
            m_MessageQueue.Enqueue(NewMessage);
            m_MessageMutex.ReleaseMutex();

            // The event is raised after the mutex is released, so a handler that calls PopMessage
            // finds the new message already queued.
            OnMessageArrived(EventArgs.Empty);
        }
    }
}
