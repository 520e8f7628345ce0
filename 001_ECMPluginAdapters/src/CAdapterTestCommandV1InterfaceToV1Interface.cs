/*
 * Wraps an ITestCommandV1, passing asynchronous commands straight through and wrapping the byte
 * data returned by a synchronous command in an adapter.
 */
using System;
using ECMPlugin.Views.Interfaces;

namespace ECMPlugin.Adapters
{
    [Serializable]
    [Adapter]
    public class CAdapterTestCommandV1InterfaceToV1Interface : ITestCommandV1
    {
        ITestCommandV1 m_TestCommand;

        public CAdapterTestCommandV1InterfaceToV1Interface(ITestCommandV1 CalStepCommand)
        {
            m_TestCommand = ConvertAdapterViewToSourceView(CalStepCommand);
        }

        public bool PerformCommandAsync(int StepNumber, CommandExecutorV1 Func)
        {
            return m_TestCommand.PerformCommandAsync(StepNumber, Func);
        }
        /// <summary>
        /// Data starts null and is set only when the source returns true, so on failure the caller
        /// gets null even if the source filled DataRef; on success DataRef is wrapped in a new byte
        /// data adapter.
        /// </summary>
        public bool PerformCommandSync(int StepNumber, int Timeout, out IByteDataV1 Data)
        {
            Data = null;
            IByteDataV1 DataRef;
            bool Result = m_TestCommand.PerformCommandSync(StepNumber, Timeout, out DataRef);
            if (Result == true)
            {
                Data = new CAdapterByteDataV1InterfaceToV1Interface(DataRef);
            }
            
            return Result;
        }

        /// <summary>
        /// Collapses one adapter layer so that wrappers do not nest.
        /// </summary>
        internal static ITestCommandV1 ConvertAdapterViewToSourceView(ITestCommandV1 TestCommand)
        {
             CAdapterTestCommandV1InterfaceToV1Interface Adapter;
            ITestCommandV1 ConvertedView;

            ConvertedView = TestCommand;
            if ((Adapter = TestCommand as CAdapterTestCommandV1InterfaceToV1Interface) != null)
            {
                ConvertedView = Adapter.m_TestCommand;
            }

            return ConvertedView;
        }
    }
}
