// Stand-in for Windows' shutdown.exe: it does not restart this machine; it records the request
// ("-r" = restart) as a line in shutdown.log beside itself.
using System;
using System.IO;

static class Shutdown
{
    static int Main(string[] args)
    {
        File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "shutdown.log"),
            DateTime.Now.ToString("s") + " " + string.Join(" ", args) + Environment.NewLine);
        return 0;
    }
}
