using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;

namespace TechnicalAnalysis.Tests
{
    // Finds the program's controls by their designer names.
    static class Ui
    {
        public static T Find<T>(Control root, string name) where T : Control
        {
            return (T)root.Controls.Find(name, true).Single();
        }
    }

    // While alive, handles the modal windows the program opens, so a test never blocks on one (a WinForms
    // timer ticks inside their modal loops): a message box is answered with Answer and its text kept; a
    // window of a type given to On is passed to its handler, which must close it.
    sealed class Dialogs : IDisposable
    {
        private readonly Timer timer = new Timer { Interval = 50 };
        private readonly Dictionary<string, Action<Form>> handlers = new Dictionary<string, Action<Form>>();
        private readonly HashSet<Form> seen = new HashSet<Form>();
        public readonly List<string> Messages = new List<string>();
        public DialogResult Answer;

        public Dialogs(DialogResult answer = DialogResult.OK)
        {
            Answer = answer;
            timer.Tick += delegate
            {
                foreach (Form form in Application.OpenForms.Cast<Form>().ToArray())
                {
                    if (!form.Visible || !seen.Add(form)) continue;
                    string type = form.GetType().Name;
                    if (type == "MessageBoxForm")
                    {
                        FieldInfo text = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance);
                        Messages.Add(text == null ? form.Text : (string)text.GetValue(form));
                        form.DialogResult = Answer;
                    }
                    else if (handlers.ContainsKey(type))
                    {
                        handlers[type](form);
                    }
                }
            };
            timer.Start();
        }

        public Dialogs On(string formType, Action<Form> handler)
        {
            handlers[formType] = handler;
            return this;
        }

        public void Dispose()
        {
            timer.Dispose();
        }
    }

    // The desktop TA runs on, as the README starts it: the stand-in document opener (stubs/ShellOpen) on
    // the PATH, also as Mono's help viewer.
    static class Desktop
    {
        public static void Use()
        {
            string opener = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/ShellOpen"));
            if (!Environment.GetEnvironmentVariable("PATH").StartsWith(opener))
                Environment.SetEnvironmentVariable("PATH", opener + ":" + Environment.GetEnvironmentVariable("PATH"));
            Environment.SetEnvironmentVariable("MONO_HELP_VIEWER", "xdg-open");
        }

        // Waits for a program the file was opened in (a process holding its path on its command line),
        // ends it by its id and tells whether there was one.
        public static bool Opened(string file)
        {
            for (DateTime end = DateTime.Now.AddSeconds(30); DateTime.Now < end; System.Threading.Thread.Sleep(50))
            {
                foreach (string proc in Directory.GetDirectories("/proc"))
                {
                    int pid;
                    string commandLine;
                    if (!int.TryParse(Path.GetFileName(proc), out pid)) continue;
                    try { commandLine = File.ReadAllText(Path.Combine(proc, "cmdline")); }
                    catch (Exception) { continue; } // ended meanwhile
                    if (!commandLine.Contains(file)) continue;
                    try { Process.GetProcessById(pid).Kill(); }
                    catch (Exception) { } // ended by itself
                    return true;
                }
            }
            return false;
        }
    }
}
