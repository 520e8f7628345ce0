/*
 * Wraps a CPIDChangeEventArgsV1 in a subclass of the same type and overrides PID to read from the
 * wrapped args. Any adapter passed in is first collapsed to its inner args.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter]
    public class CAdapterPIDChangeEventArgsV1InterfaceToV1Interface : CPIDChangeEventArgsV1
    {
        CPIDChangeEventArgsV1 m_PIDChangeEventArgs;

        public CAdapterPIDChangeEventArgsV1InterfaceToV1Interface(CPIDChangeEventArgsV1 PIDChangeEventArgs)
        {
            m_PIDChangeEventArgs = ConvertAdapterViewToSourceView(PIDChangeEventArgs);
        }
        /// <summary>
        /// Leaves the wrapped args null, so reading PID would throw; only code inside this class
        /// can call it.
        /// </summary>
        private CAdapterPIDChangeEventArgsV1InterfaceToV1Interface() { }

        public override IPIDBaseV1 PID
        {
            get
            {
                return m_PIDChangeEventArgs.PID;
            }
        }

        /// <summary>
        /// Returns the inner args of an adapter, or the argument unchanged.
        /// </summary>
        internal static CPIDChangeEventArgsV1 ConvertAdapterViewToSourceView(CPIDChangeEventArgsV1 PIDChangeEventArgs)
        {
            CAdapterPIDChangeEventArgsV1InterfaceToV1Interface Adapter;
            CPIDChangeEventArgsV1 ConvertedView;

            ConvertedView = PIDChangeEventArgs;
            if ((Adapter = PIDChangeEventArgs as CAdapterPIDChangeEventArgsV1InterfaceToV1Interface) != null)
            {
                ConvertedView = Adapter.m_PIDChangeEventArgs;
            }

            return ConvertedView;
        }
    }
}
