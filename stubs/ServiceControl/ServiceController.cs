// Stand-in for Windows service control, which Mono does not implement (its ServiceController
// throws NotImplementedException): System.ServiceProcess.ServiceController with the members the
// suite calls (Status, Start, WaitForStatus, ExecuteCommand; Stop for the command line), over
// services as an install leaves them: HKLM\SYSTEM\CurrentControlSet\Services\<name>, value
// ImagePath = the service program. A started service runs in its own process (see
// ServiceHostProcess.cs), which takes control requests on a loopback port written to
// <temp>/<name>.scm as "port pid".
using System.Diagnostics;
using System.IO;
using System.Net.Sockets;
using System.Threading;
using Microsoft.Win32;

namespace System.ServiceProcess
{
    public enum ServiceControllerStatus { Stopped = 1, StartPending, StopPending, Running, ContinuePending, PausePending, Paused }

    public class ServiceController
    {
        public ServiceController(string name)
        {
            ServiceName = name;
        }

        public string ServiceName { get; set; }

        public ServiceControllerStatus Status
        {
            get
            {
                ImagePath(ServiceName);
                return Send(ServiceName, "status") == "running" ? ServiceControllerStatus.Running : ServiceControllerStatus.Stopped;
            }
        }

        /// <summary>Starts the service's process and returns once the service has run OnStart.</summary>
        public void Start()
        {
            if (Status != ServiceControllerStatus.Stopped)
                throw new InvalidOperationException("An instance of the service " + ServiceName + " is already running.");
            string self = typeof(ServiceController).Assembly.Location;
            var psi = new ProcessStartInfo("/bin/sh", string.Format(
                "-c \"exec setsid \\\"$0\\\" \\\"$1\\\" run \\\"$2\\\" </dev/null >\\\"$3\\\" 2>&1 &\" \"{0}\" \"{1}\" \"{2}\" \"{3}\"",
                Process.GetCurrentProcess().MainModule.FileName, self, ServiceName, ControlFile(ServiceName) + ".out"));
            psi.UseShellExecute = false;
            Process.Start(psi).WaitForExit();
            for (int i = 0; i < 300 && Status != ServiceControllerStatus.Running; i++)
                Thread.Sleep(100);
            if (Status != ServiceControllerStatus.Running)
                throw new InvalidOperationException("Cannot start service " + ServiceName + " on computer '.'.");
        }

        /// <summary>Returns once the service has the given status; throws when the time runs out first.</summary>
        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            DateTime end = DateTime.Now + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.Now >= end)
                    throw new TimeoutException("Time out has expired and the operation has not been completed.");
                Thread.Sleep(250);
            }
        }

        public void ExecuteCommand(int command)
        {
            if (Send(ServiceName, "command " + command) != "ok")
                throw new InvalidOperationException("Cannot control " + ServiceName + " service on computer '.'.");
        }

        /// <summary>Stops the service and returns once its process has let go of it.</summary>
        public void Stop()
        {
            if (Send(ServiceName, "stop") != "ok")
                throw new InvalidOperationException("Cannot stop " + ServiceName + " service on computer '.'.");
            for (int i = 0; i < 300 && File.Exists(ControlFile(ServiceName) + ".lock"); i++)
                Thread.Sleep(100);
        }

        internal static string ImagePath(string name)
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\" + name))
            {
                string image = key == null ? null : key.GetValue("ImagePath") as string;
                if (string.IsNullOrEmpty(image))
                    throw new InvalidOperationException("Service " + name + " was not found on computer '.'.");
                return image.Trim('"');
            }
        }

        internal static string ControlFile(string name)
        {
            return Path.Combine(Path.GetTempPath(), name + ".scm");
        }

        /// <summary>
        /// One request line to the service's process; null when it does not answer, or has ended (its
        /// port may since serve another program).
        /// </summary>
        internal static string Send(string name, string request)
        {
            try
            {
                string[] entry = File.ReadAllText(ControlFile(name)).Split(' ');
                if (Process.GetProcessById(int.Parse(entry[1])).HasExited)
                    return null;
                int port = int.Parse(entry[0]);
                using (var client = new TcpClient("127.0.0.1", port) { ReceiveTimeout = 60000 })
                using (var stream = client.GetStream())
                {
                    var writer = new StreamWriter(stream) { AutoFlush = true };
                    writer.WriteLine(request);
                    return new StreamReader(stream).ReadLine();
                }
            }
            catch (Exception)
            {
                return null;
            }
        }
    }
}
