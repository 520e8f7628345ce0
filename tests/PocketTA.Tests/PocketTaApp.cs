using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using TechnicalAnalysis;

/// <summary>
/// Runs Pocket TA (TALaunch.Main) on its own STA thread, as the program starts, and drives its
/// forms from the test thread. A timer on the program's thread answers the modal dialogs the
/// program opens: message boxes (text recorded, answered with Answer), file dialogs (FileToChoose
/// typed into the dialog and confirmed, else Cancel) and the program's own dialogs (OnDialog).
/// </summary>
sealed class PocketTaApp : IDisposable
{
    public const string ProgramFolder = "/Program Files/Pocket TA/";
    const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance | BindingFlags.Static;

    public TALaunch Form;
    public readonly ConcurrentQueue<string> Messages = new ConcurrentQueue<string>();
    public volatile DialogResult Answer = DialogResult.No;
    public volatile string FileToChoose;
    public Action<Form> OnDialog;
    /// <summary>An exception of OnDialog, thrown again by Wait.</summary>
    public Exception Failure;
    readonly HashSet<Form> seen = new HashSet<Form>();
    readonly Thread thread;

    PocketTaApp()
    {
        // The program keeps its state in static fields (one program per device process): start
        // each run from the values they are declared with.
        foreach (var t in new[] { typeof(TALaunch), typeof(TAHeader), typeof(EditTestTA1), typeof(EditTestTA2), typeof(EditTestDaily), typeof(EditTestPM) })
            t.TypeInitializer?.Invoke(null, null);
        var started = new ManualResetEvent(false);
        thread = new Thread(() =>
        {
            var timer = new System.Windows.Forms.Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                var open = new List<Form>();
                foreach (Form f in Application.OpenForms) if (!f.InvokeRequired) open.Add(f);
                if (Form == null && open.Count > 0) { Form = (TALaunch)open[0]; started.Set(); }
                foreach (var f in open)
                    if (f != Form && f.Visible && seen.Add(f)) Answer_(f);
            };
            timer.Start();
            typeof(TALaunch).GetMethod("Main", Any).Invoke(null, null);
            timer.Stop();
        });
        thread.SetApartmentState(ApartmentState.STA);
        thread.IsBackground = true;
        thread.Start();
        if (!started.WaitOne(30000)) throw new TimeoutException("Pocket TA did not start");
        Do(() => { }); // Load has run
    }

    public static PocketTaApp Start() => new PocketTaApp();

    void Answer_(Form f)
    {
        if (f.GetType().Name == "MessageBoxForm")
        {
            Messages.Enqueue((string)f.GetType().GetField("msgbox_text", Any).GetValue(f));
            f.DialogResult = Answer;
        }
        else if (f.GetType().FullName == "System.Windows.Forms.CommonDialog+DialogForm")
        {
            ComboBox name = null; Button ok = null;
            foreach (Control c in f.Controls)
            {
                if (c is ComboBox cb && cb.DropDownStyle == ComboBoxStyle.DropDown) name = cb;
                if (c is Button b && b.Text != "Cancel" && b.Text != "Help") ok = b;
            }
            if (FileToChoose == null) { f.DialogResult = DialogResult.Cancel; return; }
            name.Text = FileToChoose;
            ok.PerformClick();
        }
        else
        {
            // Run outside the timer's tick, so that message boxes the handler raises get answered.
            f.BeginInvoke((Action)(() =>
            {
                try { OnDialog?.Invoke(f); }
                catch (Exception ex) { Failure = ex; f.Close(); }
            }));
        }
    }

    /// <summary>Runs an action on the program's thread and waits for it.</summary>
    public void Do(Action a)
    {
        var r = Form.BeginInvoke(a);
        if (!r.AsyncWaitHandle.WaitOne(60000)) throw new TimeoutException("UI action did not finish");
        Form.EndInvoke(r);
    }

    public T Get<T>(Func<T> f) { T v = default(T); Do(() => v = f()); return v; }

    /// <summary>Starts an action that opens a modal dialog; returns what waits for its end.</summary>
    public IAsyncResult Post(Action a) => Form.BeginInvoke(a);

    public void Wait(IAsyncResult r)
    {
        if (!r.AsyncWaitHandle.WaitOne(60000)) throw new TimeoutException("dialog did not close: " + string.Join(", ", seen) + " / " + string.Join(" / ", Messages));
        if (Failure != null) throw new Exception("dialog handler failed", Failure);
    }

    public static object Field(object o, string name) => (o as Type ?? o.GetType()).GetField(name, Any).GetValue(o is Type ? null : o);
    public static T Field<T>(object o, string name) => (T)Field(o, name);
    public T Ctl<T>(string name) => Field<T>(Form, name);

    /// <summary>Raises a control's event as the user would (e.g. OnClick, OnLostFocus).</summary>
    public static void Raise(Control c, string onEvent) => typeof(Control).GetMethod(onEvent, Any).Invoke(c, new object[] { EventArgs.Empty });

    public static void Click(MenuItem m) => m.PerformClick();

    /// <summary>Ends the program's message loop, as its own Exit does.</summary>
    public bool WaitForExit(int ms = 30000) => thread.Join(ms);

    public void Dispose()
    {
        if (thread.IsAlive)
        {
            Answer = DialogResult.No;
            FileToChoose = null;
            try { Form.BeginInvoke((Action)(() => Form.Close())); } catch (Exception) { }
            thread.Join(30000);
        }
    }
}
