using System;
using System.IO;

namespace Bellatec.MasterInstaller.Logger
{
    /// <summary>
    /// The installer's one log, Installer.log in the installer log folder
    /// (CommonApplicationData\Bellatec\Installer), shared by every thread.
    /// </summary>
    public class LogString
    {
        private static LogString instance;
        private static readonly object sync = new object();
        private readonly string file;

        /// <summary>True when the line left open by AppendToLine is ended before the next entry.</summary>
        public bool LineTerminate { get; set; }

        private LogString()
        {
            string folder = Path.Combine(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Bellatec"), "Installer");
            Directory.CreateDirectory(folder);
            file = Path.Combine(folder, "Installer.log");
        }

        public static LogString GetLogString()
        {
            lock (sync)
            {
                if (instance == null)
                    instance = new LogString();
                return instance;
            }
        }

        public void Add(string text)
        {
            lock (sync)
            {
                File.AppendAllText(file, (LineTerminate ? Environment.NewLine : "") + DateTime.Now.ToString("s") + " " + text + Environment.NewLine);
                LineTerminate = false;
            }
        }

        public void AppendToLine(string text)
        {
            lock (sync)
            {
                File.AppendAllText(file, text);
                LineTerminate = true;
            }
        }
    }
}
