// Stand-in for Microsoft.Practices.EnterpriseLibrary.ExceptionHandling.ExceptionPolicy (Enterprise
// Library Exception Handling Application Block): only HandleException(Exception, string). The
// exception is logged under its policy name through the Logging stand-in. Every policy the suite
// names only logs (post-handling action None), so the answer to "should the caller rethrow?" is false.
using System;
using System.Diagnostics;
using Microsoft.Practices.EnterpriseLibrary.Logging;

namespace Microsoft.Practices.EnterpriseLibrary.ExceptionHandling
{
    public static class ExceptionPolicy
    {
        public static bool HandleException(Exception exceptionToHandle, string policyName)
        {
            if (exceptionToHandle == null)
                throw new ArgumentNullException("exceptionToHandle");
            Logger.Write(exceptionToHandle.ToString(), policyName, 0, 100, TraceEventType.Error);
            return false;
        }
    }
}
