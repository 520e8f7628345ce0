/*
 * Hands data-link messages from producer threads to consumer threads through a queue paired with
 * two counting semaphores. Enqueue adds a message and releases the first semaphore, and ShutDown
 * releases the second. WaitForMessage blocks on both semaphores and dequeues only when the first
 * one wins. Callers compare the returned index with the Handles values to tell a message, a
 * shutdown or a timeout apart.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using ECMPlugin.Views.Interfaces;

namespace Common
{
    public class CMessageQueue
    {
        private const int m_QueueHandle = (int)Handles.QueueHandle;
        private const int m_ShutDownHandle = (int)Handles.ShutDownHandle;
        private Queue<ECMPlugin.Views.Interfaces.IDataLinkMessageV1> m_WriteQueue;
        /// <summary>
        /// Index 0 counts queued messages and index 1 counts shutdown requests; both start at zero,
        /// so waiters block until something is released.
        /// </summary>
        private WaitHandle[] m_Handles = new WaitHandle[] { new Semaphore(0, int.MaxValue), new Semaphore(0, int.MaxValue) };

        public CMessageQueue()
        {
            m_WriteQueue = new Queue<IDataLinkMessageV1>();
        }

        public void Enqueue(ECMPlugin.Views.Interfaces.IDataLinkMessageV1 NewMessage)
        {
            // The message is queued before Release, so a waiter woken by the semaphore always
            // finds it. Queue itself has no locking, so each access locks it.
            lock (m_WriteQueue)
                m_WriteQueue.Enqueue(NewMessage);
            ((Semaphore)(m_Handles[m_QueueHandle])).Release();
        }
        public int WaitForMessage(ref IDataLinkMessageV1 Message)
        {
            int Index = -1;
            // WaitAny takes one count from the signaled semaphore; when both are signaled it
            // returns the lower index, so queued messages are handed out before a shutdown is
            // seen.
            Index = WaitHandle.WaitAny(m_Handles);
            if (Index == m_QueueHandle)
                lock (m_WriteQueue)
                    Message = m_WriteQueue.Dequeue();
            return Index;
        }

        /// <summary>
        /// The return value is WaitHandle.WaitTimeout when the time runs out.
        /// </summary>
        public int WaitForMessage(int TimeOut, ref IDataLinkMessageV1 Message)
        {
            int Index = -1;
            // On timeout nothing is dequeued and Message keeps the value it came in with.
            Index = WaitHandle.WaitAny(m_Handles, TimeOut, false);
            if (Index == m_QueueHandle)
                lock (m_WriteQueue)
                    Message = m_WriteQueue.Dequeue();
            return Index;
        }
        public int Count
        {
            get
            {
                return m_WriteQueue.Count;
            }
        }

        public void ShutDown()
        {
            ((Semaphore)(m_Handles[m_ShutDownHandle])).Release();
        }

        public enum Handles
        {
            QueueHandle = 0,
            ShutDownHandle,
            TimeoutHandle = WaitHandle.WaitTimeout
        }

        public int TimeOutHandle
        {
            get
            {
                return (int)Handles.TimeoutHandle;
            }
        }
    }
}
