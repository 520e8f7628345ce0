namespace Bellatec.ServiceReportServer
{
    using System;
    using System.IO;
    using Bellatec.ServiceReport.Utility;

    /// <summary>
    /// The program's own log, RptServerLog.log in the Service Report log folder, beside the
    /// report's ServiceReportLogNN.log (both read by the log viewer).
    /// </summary>
    internal static class ServerLog
    {
        private const string LogFileName = "RptServerLog.log";

        public static void Write(ServiceReportModules module, string message)
        {
            try
            {
                File.AppendAllText(RegHelper.GetLogsFolder() + LogFileName,
                    DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") + " Module:" + (int)module + " " + module + Environment.NewLine + message + Environment.NewLine);
            }
            catch (Exception)
            {
            }
        }
    }
}
