using System;
using System.Diagnostics ;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Holds process and thread handles and ids as 32-bit values; only field storage, with no
    /// behavior.
    /// </summary>
    public class ProcessInfo
    {
        public Int32 Process;
        public Int32 Thread;
        public Int32 ProcessID;
        // the actual 'process id'
        // ( GetOwnerProcess in CE )
        public Int32 ThreadID;

    }
}
