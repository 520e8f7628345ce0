using System;
using System.Collections.Generic;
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
}
