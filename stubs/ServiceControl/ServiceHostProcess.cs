// Stand-in for the Windows Service Control Manager's side of a service process (and for sc.exe):
//   ServiceControl.exe start|stop <name>         start or stop an installed service
//   ServiceControl.exe <command> <name>          send a custom command (128-255)
//   ServiceControl.exe run <name>                the service's process (what Start launches)
// "run" loads the service program in its own AppDomain with the program's .config, runs its Main,
// takes the services it hands to ServiceBase.Run (through Mono's hook, as mono-service does),
// calls OnStart of the one named <name>, then serves "status", "command N" and "stop" requests.
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.ServiceProcess;

/// <summary>
/// Plays the Service Control Manager's part with one process per service. That process is found
/// through a lock file and a loopback port, and it calls the service's protected On* methods by
/// reflection. It has no pending or paused states.
/// </summary>
static class ServiceHostProcess
{
    static int Main(string[] args)
    {
        if (args.Length != 2)
        {
            Console.Error.WriteLine("Usage: ServiceControl.exe start|stop|run|<command> <service name>");
            return 2;
        }
        try
        {
            var controller = new ServiceController(args[1]);
            switch (args[0])
            {
                case "start": controller.Start(); break;
                case "stop": controller.Stop(); break;
                case "run": return Run(args[1]);
                case "domain": RunInDomain(args[1]); break;
                default: controller.ExecuteCommand(int.Parse(args[0])); break;
            }
            return 0;
        }
        catch (Exception ex)
        {
            Console.Error.WriteLine(ex);
            return 1;
        }
    }

    static int Run(string name)
    {
        string image = ServiceController.ImagePath(name);
        string lockFile = ServiceController.ControlFile(name) + ".lock";
        if (!TakeLock(lockFile))
            return 1;
        try
        {
            var setup = new AppDomainSetup { ApplicationBase = Path.GetDirectoryName(image), ConfigurationFile = image + ".config" };
            AppDomain domain = AppDomain.CreateDomain(name, null, setup);
            domain.ExecuteAssembly(typeof(ServiceHostProcess).Assembly.Location, new[] { "domain", name });
        }
        finally
        {
            File.Delete(lockFile);
        }
        Environment.Exit(0);
        return 0;
    }

    /// <summary>One process per service: the lock file holds the id of the process that runs it.</summary>
    static bool TakeLock(string lockFile)
    {
        for (int attempt = 0; attempt < 2; attempt++)
        {
            try
            {
                using (var writer = new StreamWriter(new FileStream(lockFile, FileMode.CreateNew)))
                    writer.Write(Process.GetCurrentProcess().Id);
                return true;
            }
            catch (IOException)
            {
                int pid;
                if (!int.TryParse(File.ReadAllText(lockFile), out pid))
                    return false;
                try
                {
                    if (!Process.GetProcessById(pid).HasExited)
                        return false;
                }
                catch (ArgumentException)
                {
                }
                File.Delete(lockFile); // left by a process that has ended
            }
        }
        return false;
    }

    static string serviceName;

    static void RunInDomain(string name)
    {
        serviceName = name;
        FieldInfo hook = typeof(ServiceBase).GetField("RunService", BindingFlags.Static | BindingFlags.NonPublic);
        hook.SetValue(null, Delegate.CreateDelegate(hook.FieldType, typeof(ServiceHostProcess).GetMethod("RunServices", BindingFlags.Static | BindingFlags.NonPublic)));
        MethodInfo main = Assembly.LoadFrom(ServiceController.ImagePath(name)).EntryPoint;
        main.Invoke(null, main.GetParameters().Length == 0 ? null : new object[] { new string[0] });
    }

    static void RunServices(ServiceBase[] services)
    {
        ServiceBase service = services.FirstOrDefault(s => s.ServiceName == serviceName);
        if (service == null)
            throw new InvalidOperationException("The service process holds no service named " + serviceName);
        // OnStart runs before the control file is written, so Status reads Stopped until OnStart
        // returns, where Windows would report StartPending.
        Control(service, "OnStart", new object[] { new string[0] });

        var listener = new TcpListener(IPAddress.Loopback, 0);
        listener.Start();
        string controlFile = ServiceController.ControlFile(serviceName);
        File.WriteAllText(controlFile, ((IPEndPoint)listener.LocalEndpoint).Port + " " + Process.GetCurrentProcess().Id);
        try
        {
            for (bool running = true; running;)
            {
                using (TcpClient client = listener.AcceptTcpClient())
                using (NetworkStream stream = client.GetStream())
                {
                    string[] request = (new StreamReader(stream).ReadLine() ?? "").Split(' ');
                    string answer = "ok";
                    // Only status, custom commands and stop are served here, so there is no pause
                    // or continue. Any command number reaches OnCustomCommand, whereas Windows
                    // rejects custom command numbers below 128.
                    if (request[0] == "status")
                        answer = "running";
                    else if (request[0] == "command" && request.Length == 2)
                        Control(service, "OnCustomCommand", new object[] { int.Parse(request[1]) });
                    else if (request[0] == "stop")
                    {
                        // OnStop is called whatever the service's CanStop says, whereas Windows
                        // refuses to stop a service that does not accept stop requests.
                        Control(service, "OnStop", null);
                        listener.Stop();
                        File.Delete(controlFile);
                        running = false;
                    }
                    else
                        answer = "unknown request";
                    new StreamWriter(stream) { AutoFlush = true }.WriteLine(answer);
                }
            }
        }
        finally
        {
            listener.Stop();
            File.Delete(controlFile);
        }
    }

    static void Control(ServiceBase service, string method, object[] args)
    {
        typeof(ServiceBase).GetMethod(method, BindingFlags.Instance | BindingFlags.NonPublic).Invoke(service, args);
    }
}
