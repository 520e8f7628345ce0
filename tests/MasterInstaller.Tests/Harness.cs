using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Bellatec.MasterInstaller.BusinessLogic;
using Bellatec.MasterInstaller.BusinessLogic.Installers;
using Bellatec.MasterInstaller.GUI;
using Microsoft.Win32;
using Xunit;
using Xunit.Abstractions;
using Xunit.Sdk;

[assembly: CollectionBehavior(DisableTestParallelization = true)]
[assembly: TestCaseOrderer("MasterInstaller.Tests.ExitLast", "MasterInstaller.Tests")]

namespace MasterInstaller.Tests
{
    /// <summary>
    /// Runs the test whose installer calls Application.Exit last: under Mono that leaves a quit
    /// message behind that stops the windows of later tests.
    /// </summary>
    public class ExitLast : ITestCaseOrderer
    {
        public IEnumerable<T> OrderTestCases<T>(IEnumerable<T> testCases) where T : ITestCase
        {
            return testCases.OrderBy(t => t.TestMethod.Method.Name.StartsWith("OutOfDate"));
        }
    }

    /// <summary>
    /// Installer media made for one test in the test's output folder (the program's folder, where the
    /// Windows Installer, Setup.exe and shutdown.exe stand-ins are), which is the current directory as
    /// when the installer is started from its media. Removed again afterwards.
    /// </summary>
    public class Media : IDisposable
    {
        public static readonly CultureInfo Culture = new CultureInfo("en-US");
        public readonly string Dir = AppDomain.CurrentDomain.BaseDirectory.TrimEnd('/');
        private readonly List<string> folders = new List<string> { "Advertisements", "EULA" };
        private readonly List<string> keys = new List<string>();
        const string UpgradeCodes = @"SOFTWARE\Microsoft\Windows\CurrentVersion\Installer\UpgradeCodes\";

        public Media()
        {
            Environment.CurrentDirectory = Dir;
            Thread.CurrentThread.CurrentUICulture = Culture;
            Dispose();
            Directory.CreateDirectory(Path.Combine(Dir, "Advertisements"));
            Directory.CreateDirectory(Path.Combine(Dir, "EULA"));
        }

        public string Store { get { return Path.Combine(Dir, "InstalledProducts.txt"); } }
        public string ShutdownLog { get { return Path.Combine(Dir, "shutdown.log"); } }

        /// <summary>A product folder on the media: its Setup.exe and its package with the given extra table rows.</summary>
        public string Product(string folder, string setup, string package, string code, string version, string upgrade, params string[] rows)
        {
            string path = Path.Combine(Dir, folder);
            Directory.CreateDirectory(path);
            folders.Add(folder);
            File.Copy(Path.Combine(Dir, "Setup.exe"), Path.Combine(path, setup), true);
            File.WriteAllLines(Path.Combine(path, package), new[] {
                "Property\tProductCode\t" + code, "Property\tProductVersion\t" + version,
                "Property\tProductName\t" + folder, "Property\tUpgradeCode\t" + upgrade }.Concat(rows).ToArray());
            return path;
        }

        /// <summary>A product left installed by Windows Installer (and its upgrade code registered).</summary>
        public void Installed(string code, string version, string upgrade)
        {
            File.AppendAllText(Store, string.Join("\t", code, version, "", upgrade, "") + "\n");
            if (upgrade.Length > 0)
                Key(UpgradeCodes + WindowsInstaller.Msi.Packed(upgrade), WindowsInstaller.Msi.Packed(code), "");
        }

        public void Key(string path, string name, string value)
        {
            keys.Add(path);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(path))
            {
                key.SetValue(name, value);
                key.Flush();
            }
        }

        public string[] InstalledProduct(string code)
        {
            return File.Exists(Store) ? File.ReadAllLines(Store).Select(l => l.Split('\t')).FirstOrDefault(p => p[0] == code) : null;
        }

        public void Dispose()
        {
            foreach (string f in folders)
                if (Directory.Exists(Path.Combine(Dir, f))) Directory.Delete(Path.Combine(Dir, f), true);
            foreach (string k in keys)
                Registry.LocalMachine.DeleteSubKeyTree(k, false);
            File.Delete(Store);
            File.Delete(ShutdownLog);
        }

        /// <summary>InstallTool initialised from this media, as MainForm does it.</summary>
        public InstallTool Tool()
        {
            InstallTool tool = new InstallTool();
            tool.Init();
            return tool;
        }

        public static ISTWAppInstaller App(InstallTool tool, string name)
        {
            return tool.Applications.Cast<ISTWAppInstaller>().Single(a => a.Name == name);
        }

        /// <summary>Runs the chosen installs and waits for InstallerCompleted; returns the threads events came on.</summary>
        public static List<int> Install(InstallTool tool)
        {
            List<int> threads = new List<int>();
            ManualResetEvent done = new ManualResetEvent(false);
            tool.InstallerStart += (s, e) => threads.Add(Thread.CurrentThread.ManagedThreadId);
            tool.InstallerCompleted += (s, e) => done.Set();
            tool.InstallApplications();
            Assert.True(done.WaitOne(120000), "install did not complete");
            return threads;
        }
    }

    /// <summary>
    /// Runs the installer window on its own STA thread. Each other form it shows (dialogs, message
    /// boxes) is handed to onDialog on the UI thread; ready runs once the main form is shown.
    /// </summary>
    public static class Ui
    {
        public static List<string> Run(Func<Form> create, Action<Form> ready, Action<Form> onDialog)
        {
            List<string> seen = new List<string>();
            Exception error = null;
            Form main = null;
            bool shown = false;
            Thread ui = new Thread(() =>
            {
                try
                {
                    Thread.CurrentThread.CurrentUICulture = Media.Culture;
                    Application.ThreadException += (s, e) => error = error ?? e.Exception;
                    if (create == null)
                        typeof(MainForm).Assembly.EntryPoint.Invoke(null, null);
                    else
                    {
                        main = create();
                        main.Shown += delegate { shown = true; };
                        Application.Run(main);
                    }
                }
                catch (Exception e) { error = e; }
            });
            ui.SetApartmentState(ApartmentState.STA);
            ui.Start();
            HashSet<Form> handled = new HashSet<Form>();
            DateTime deadline = DateTime.Now.AddMinutes(3);
            while (ui.IsAlive && DateTime.Now < deadline)
            {
                Thread.Sleep(100);
                Form[] forms;
                try { forms = Application.OpenForms.Cast<Form>().ToArray(); }
                catch (InvalidOperationException) { continue; }
                foreach (Form f in forms)
                {
                    if (handled.Contains(f) || !f.IsHandleCreated || !f.Visible) continue;
                    bool isMain = f == main || create == null && f is MainForm;
                    // The main window is ready once shown (its Load has run) and no dialog is open.
                    if (isMain && (forms.Length > 1 || create != null && !shown)) continue;
                    try
                    {
                        f.BeginInvoke((MethodInvoker)delegate
                        {
                            try { if (isMain) ready(f); else onDialog(f); }
                            catch (Exception e) { error = e; f.Close(); if (main != null) main.Close(); }
                        });
                    }
                    catch (InvalidOperationException) { continue; } // not shown yet
                    handled.Add(f);
                    if (isMain) main = f; else seen.Add(f.GetType().Name);
                }
            }
            if (error != null) throw new Exception("UI thread: " + error);
            Assert.False(ui.IsAlive, "the installer window did not close");
            return seen;
        }

        public static T Find<T>(Control parent, string name) where T : Control
        {
            return (T)All(parent).First(c => c.Name == name);
        }

        public static IEnumerable<Control> All(Control parent)
        {
            foreach (Control c in parent.Controls)
            {
                yield return c;
                foreach (Control d in All(c)) yield return d;
            }
        }

        /// <summary>Clicks the form's button with this text, or closes the form when it has none.</summary>
        public static void Click(Form f, string text)
        {
            Button b = All(f).OfType<Button>().FirstOrDefault(x => x.Text == text);
            if (b != null) b.PerformClick(); else f.Close();
        }

        public static InstallTool Tool(Form f)
        {
            return (InstallTool)typeof(MainForm).GetField("AppInstaller", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
        }
    }
}
