// Stand-in for the Windows CE coredll.dll CreateProcess call (P/Invoke, not present off the device).
// Starts the image with the command line through Process.Start; device paths in the command line
// (rooted, '\' separated, e.g. \Program Files\...) are handed on as paths of this machine.
using System;
using System.Diagnostics;

namespace WindowsCE
{
    public static class Coredll
    {
        /// <returns>Nonzero when the process started, 0 otherwise (as CreateProcess).</returns>
        public static int CreateProcess(string strImageName, string strCmdLine, IntPtr pProcessAttributes,
            IntPtr pThreadAttributes, int bInheritsHandle, int dwCreationFlags, IntPtr pEnvironment,
            IntPtr pCurrentDir, byte[] bArray, object oProc)
        {
            string cmdLine = strCmdLine ?? string.Empty;
            if (cmdLine.StartsWith("\\"))
                cmdLine = "\"" + cmdLine.Replace('\\', System.IO.Path.DirectorySeparatorChar) + "\"";
            try
            {
                Process.Start(new ProcessStartInfo(strImageName, cmdLine) { UseShellExecute = false });
                return 1;
            }
            catch (Exception)
            {
                return 0;
            }
        }
    }
}
