// Stand-in for an InstallShield Setup.exe (a product's setup launcher on its media, and the
// InstallShield uninstaller named by an UninstallString). Its file version is the version of the
// media. It hands the work to Windows Installer (MSIExec.exe, found in the current directory):
//   /v"<msiexec arguments>"          install the .msi package beside it with those arguments
//   /s /f1"<response.iss>" /f2"<log>" silent install from a response file (szDir = install folder)
//   -removeonly ... /f1"<response.iss>"  remove the product named in the response file ([{code}-DlgOrder])
using System;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;

[assembly: AssemblyVersion("10.1.0.0")]
[assembly: AssemblyFileVersion("10.1.0.0")]

namespace InstallShield
{
    static class Setup
    {
        static int Main(string[] args)
        {
            string folder = AppDomain.CurrentDomain.BaseDirectory;
            string package = Directory.GetFiles(folder, "*.msi").FirstOrDefault();
            string v = Arg(args, "/v"), iss = Arg(args, "/f1"), log = Arg(args, "/f2");
            string response = iss != null ? File.ReadAllText(iss.Trim('"').Replace('\\', '/')) : "";

            string msiArgs;
            if (args.Contains("-removeonly"))
            {
                Match code = Regex.Match(response, @"\[(\{[0-9A-Fa-f-]{36}\})-DlgOrder\]");
                if (!code.Success) return 1;
                msiArgs = "/x " + code.Groups[1].Value + " /qn";
            }
            else
            {
                msiArgs = "/i \"" + package + "\" " + v;
                Match dir = Regex.Match(response, @"szDir=(.*)");
                if (dir.Success) msiArgs += " /qn INSTALLDIR=\"" + dir.Groups[1].Value.Trim() + "\"";
            }

            ProcessStartInfo start = new ProcessStartInfo("MSIExec.exe", msiArgs);
            start.UseShellExecute = true;
            Process p = Process.Start(start);
            p.WaitForExit();
            if (log != null)
            {
                string path = log.Trim('"').Replace('\\', '/');
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
                File.WriteAllText(path, "[ResponseResult]\nResultCode=" + p.ExitCode + "\n");
            }
            return p.ExitCode;
        }

        /// <summary>The rest of the argument that starts with this switch, or null.</summary>
        static string Arg(string[] args, string name)
        {
            string a = args.FirstOrDefault(x => x.StartsWith(name, StringComparison.OrdinalIgnoreCase));
            return a == null ? null : a.Substring(name.Length);
        }
    }
}
