// Stand-in for Microsoft.Practices.EnterpriseLibrary.Logging.Logger (Enterprise Library Logging
// Application Block): only the Write overload the suite calls. Each entry is appended as one
// line to a flat log file: the file named by appSettings "LogFile" in the calling program's
// configuration (environment variables expanded; a relative path is taken under
// CommonApplicationData), else "<program>.log" beside the program.
using System;
using System.Configuration;
using System.Diagnostics;
using System.IO;

namespace Microsoft.Practices.EnterpriseLibrary.Logging
{
    public static class Logger
    {
        private static readonly object sync = new object();

        public static void Write(object message, string category, int priority, int eventId, TraceEventType severity)
        {
            string line = string.Format("{0:yyyy-MM-dd HH:mm:ss.fff}\t{1}\t{2}\tPriority {3}\tEventId {4}\t{5}",
                DateTime.Now, severity, category, priority, eventId, message);
            lock (sync)
            {
                try
                {
                    string file = LogFile;
                    Directory.CreateDirectory(Path.GetDirectoryName(file));
                    File.AppendAllText(file, line + Environment.NewLine);
                }
                catch (Exception ex)
                {
                    // As the real block does, a failing listener never reaches the caller.
                    Console.Error.WriteLine("Logger: " + ex.Message + ": " + line);
                }
            }
        }

        public static string LogFile
        {
            get
            {
                string file = ConfigurationManager.AppSettings["LogFile"];
                if (string.IsNullOrEmpty(file))
                {
                    string exe = Process.GetCurrentProcess().MainModule.FileName;
                    string entry = System.Reflection.Assembly.GetEntryAssembly()?.Location;
                    return Path.ChangeExtension(string.IsNullOrEmpty(entry) ? exe : entry, ".log");
                }
                file = Environment.ExpandEnvironmentVariables(file).Replace('\\', Path.DirectorySeparatorChar);
                if (!Path.IsPathRooted(file))
                    file = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), file);
                return file;
            }
        }
    }
}
