using System;
using System.Collections.Generic;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    /// <summary>
    /// Fans out host PID change events to many plugin handlers while holding a single host
    /// subscription per tag.
    /// </summary>
    [Serializable]
    public class CAdapterPIDChanges : MarshalByRefObject
    {
        /// <summary>
        /// Each tag maps to a multicast delegate. A null value means there are no current
        /// subscribers, though the key may still be present.
        /// </summary>
        Dictionary<ulong, EventHandler<CPIDChangeEventArgsV1>> m_PIDChanged;

        IPluginDatabaseInterfaceV1 m_Database;

        // Keep the object alive
        public override object InitializeLifetimeService()
        {
            // Unlimited lease, so host callbacks into PIDChanged never hit a disconnected proxy.
            return null;
        }

        public CAdapterPIDChanges(IPluginDatabaseInterfaceV1 Database)
        {
            m_Database = Database;
            m_PIDChanged = new Dictionary<ulong, EventHandler<CPIDChangeEventArgsV1>>();
        }

        /// <summary>
        /// Register for pid changed events
        /// </summary>
        /// <param name="PIDTag">The pid tag to watch for changes</param>
        /// <param name="NewEventHandler">The event handler to call when pid changed</param>
        public void RegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            if (m_PIDChanged.ContainsKey(PIDTag) == false)
            {
                // A null placeholder is added first so the null check below subscribes with the
                // host exactly once.
                m_PIDChanged.Add(PIDTag, null);
            }

            // There are not any subscribers to the PID event
            if (m_PIDChanged[PIDTag] == null)
            {
                // Register for the PID
                m_Database.RegisterForPIDChange(PIDTag, PIDChanged);
            }

            // Removing before adding keeps a handler from being added twice. Registering the same
            // handler twice still gives one call per change.
            m_PIDChanged[PIDTag] -= NewEventHandler;
            m_PIDChanged[PIDTag] += NewEventHandler;
        }

        /// <summary>
        /// UnRegister for pid changed events
        /// </summary>
        /// <param name="PIDTag">The pid tag to watch for changes</param>
        /// <param name="NewEventHandler">The event handler to call when pid changed</param>
        public void UnRegisterForPIDChange(ulong PIDTag, EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            if (m_PIDChanged.ContainsKey(PIDTag) == true)
            {
                m_PIDChanged[PIDTag] -= NewEventHandler;

                // There are no subscribers to the PID event
                if (m_PIDChanged[PIDTag] == null)
                {
                    // The host subscription is dropped when the last handler goes. The key is kept
                    // with a null value, so a later Register subscribes again.
                    m_Database.UnRegisterForPIDChange(PIDTag, PIDChanged);
                }
            }
        }

        /// <summary>
        /// UnRegisters all of the events that were sent to the handler
        /// that are not currently handling events for this object.
        /// </summary>
        /// <param name="NewEventHandler">The Event Handler to remove</param>
        public void UnRegisterAllPIDChangeEvents(EventHandler<CPIDChangeEventArgsV1> NewEventHandler)
        {
            // A copy is taken because UnRegisterForPIDChange writes to the dictionary, and writing
            // during enumeration would throw.
            List<KeyValuePair<ulong, EventHandler<CPIDChangeEventArgsV1>>> EventList = new List<KeyValuePair<ulong, EventHandler<CPIDChangeEventArgsV1>>>(m_PIDChanged);

            foreach (KeyValuePair<ulong, EventHandler<CPIDChangeEventArgsV1>> EventPair in EventList)
            {
                // Only the given handler is removed from each tag. Other handlers stay registered.
                UnRegisterForPIDChange(EventPair.Key, NewEventHandler);
            }
        }

        /// <summary>
        /// Called when the PID changes
        /// </summary>
        /// <param name="sender">The sender of the event</param>
        /// <param name="e">Cancel PID, process this PID, and PID Information</param>
        public void PIDChanged(object sender, CPIDChangeEventArgsV1 e)
        {
            // The null check covers tags whose last handler has been removed. The sender is
            // replaced by this object, and the event arguments are wrapped.
            if ((m_PIDChanged.ContainsKey(e.PID.PID) == true) && (m_PIDChanged[e.PID.PID] != null))
            {
                m_PIDChanged[e.PID.PID](this, new CAdapterPIDChangeEventArgsV1InterfaceToV1Interface(e));
            }
        }


    }
}
