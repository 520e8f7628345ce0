// Stand-in for MSIExec.exe (Windows Installer's command line), over the msi.dll stand-in in Msi.cs.
// Takes: /i <package> | /x <product code>, /qn (no UI: there is none here), /L*v <log file>, NAME=value properties.
// Its exit code is Windows Installer's; a Unix exit status keeps only the low 8 bits (3010 arrives as 194).
using System;
using System.Collections.Generic;
using System.IO;

namespace WindowsInstaller
{
    static class Program
    {
        static int Main(string[] args)
        {
            string package = null, product = null, log = null;
            var props = new Dictionary<string, string>();
            for (int i = 0; i < args.Length; i++)
            {
                string a = args[i], next = i + 1 < args.Length ? args[i + 1] : null;
                if (a.Equals("/i", StringComparison.OrdinalIgnoreCase) && next != null) { package = Unix(next); i++; }
                else if (a.Equals("/x", StringComparison.OrdinalIgnoreCase) && next != null) { product = next; i++; }
                else if (a.StartsWith("/L", StringComparison.OrdinalIgnoreCase) && next != null) { log = Unix(next); i++; }
                else if (!a.StartsWith("/") && a.Contains("="))
                    props[a.Substring(0, a.IndexOf('='))] = a.Substring(a.IndexOf('=') + 1).Trim('"');
            }

            StringWriter text = new StringWriter();
            text.WriteLine("=== Verbose logging started: " + DateTime.Now + " ===");
            text.WriteLine("Command line: " + string.Join(" ", args));
            int result = 1639; // ERROR_INVALID_COMMAND_LINE
            if (package != null)
                result = Msi.MsiInstallProduct(package, props, text);
            else if (product != null)
                result = Msi.MsiRemoveProduct(product, text);
            text.WriteLine("=== Logging stopped: " + DateTime.Now + " === Result: " + result);

            if (log != null)
            {
                Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(log)));
                File.AppendAllText(log, text.ToString());
            }
            return result;
        }

        static string Unix(string path)
        {
            return path.Replace("\\\\", "\\").Replace('\\', '/');
        }
    }
}
