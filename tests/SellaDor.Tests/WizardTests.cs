/*
 * Runs the wizard program through its own Main on a separate STA thread and drives its windows
 * from the test thread. Every control access goes through Invoke or BeginInvoke on the owning
 * form. The Wizard helper resets the program's static argument fields by reflection before each
 * start, finds shown windows by polling Application.OpenForms, and answers modal dialogs by
 * setting their DialogResult. On dispose it ends the program's message loop. The tests set the
 * write times of sample logs in the folder named in the registry. They then check the start-up
 * language, the welcome page, the cancel prompt, the listing by date, the module tree, the checked
 * file paths and the mail written on finish.
 */
using System;
using System.Collections;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Ionic.Zip;
using Microsoft.Win32;
using SellaDor;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace SellaDor.Tests
{
    /// <summary>The program started through its Main on a UI thread of its own; the test drives its windows through Invoke.</summary>
    sealed class Wizard : IDisposable
    {
        /// <summary>
        /// The entry class is not public, so it is reached by name through the assembly of a public
        /// form.
        /// </summary>
        static readonly Type program = typeof(WizMainForm).Assembly.GetType("SellaDor.Program");
        readonly Thread thread;
        public Form Form;

        public Wizard(params string[] args)
        {
            // A new process: the arguments kept by Program start empty.
            foreach (string field in new[] { "m_EmailAddress", "m_HelpFile", "m_Language" })
                program.GetField(field, BindingFlags.NonPublic | BindingFlags.Static).SetValue(null, "");
            // Main is invoked by reflection on its own thread, so its message loop never blocks
            // the test. The string array is wrapped in an object array so that it becomes Main's
            // single parameter instead of being spread into separate arguments.
            thread = new Thread(() => program.GetMethod("Main", BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, new object[] { args }));
            // Set before Start, because the apartment state cannot change once the thread is
            // running, and Windows Forms needs STA.
            thread.SetApartmentState(ApartmentState.STA);
            thread.Start();
        }

        public static object Call(string method, params object[] args)
        {
            // Looks up a static method of any visibility by name and invokes it with the given
            // arguments.
            return program.GetMethod(method, BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static).Invoke(null, args);
        }

        /// <summary>Waits for a shown window of the program (other than the wizard) and returns it.</summary>
        public Form Window(Func<Form, bool> which)
        {
            Form found = null;
            // OpenForms can change while this thread enumerates it, which throws
            // InvalidOperationException. That poll is skipped and the next one tries again, until
            // 30 seconds have passed and the assert fails.
            Assert.True(SpinWait.SpinUntil(() =>
            {
                try { found = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && which(f)); }
                catch (InvalidOperationException) { }
                return found != null;
            }, 30000));
            return found;
        }

        public Wizard Shown()
        {
            // Remembers the wizard form. Do, Get, Click and Dispose all go through it, so Shown
            // must come first.
            Form = Window(f => f is WizMainForm);
            return this;
        }

        /// <summary>
        /// Returns any shown window other than the wizard, such as a message box. Before Shown,
        /// Form is null, so the first shown window of any kind matches.
        /// </summary>
        public Form Dialog() { return Window(f => f != Form); }

        /// <summary>
        /// Invoke runs the delegate on the thread that owns the control and hands its result back,
        /// cast to the caller's type.
        /// </summary>
        public static T On<T>(Control c, Func<T> f) { return (T)c.Invoke(f); }
        public T Do<T>(Func<T> f) { return On(Form, f); }
        public void Do(Action a) { Form.Invoke(a); }
        /// <summary>
        /// Searches the wizard's child controls recursively and takes the first control with that
        /// name. It throws when there is none.
        /// </summary>
        public T Get<T>(string name) where T : Control { return (T)Form.Controls.Find(name, true)[0]; }
        /// <summary>
        /// BeginInvoke does not wait, so a click that opens a modal box returns at once and the
        /// test can go on to find and answer that box.
        /// </summary>
        public void Click(string button) { Form.BeginInvoke(new Action(() => Get<Button>(button).PerformClick())); }

        /// <summary>
        /// Setting DialogResult on a modal form, on the form's own thread, ends its ShowDialog with
        /// that result.
        /// </summary>
        public static void Answer(Form dialog, DialogResult result) { dialog.Invoke(new Action(() => dialog.DialogResult = result)); }

        /// <summary>
        /// True once Main has returned. A short timeout shows that the program is still running.
        /// </summary>
        public bool Ended(int ms = 30000) { return thread.Join(ms); }

        public void Dispose()
        {
            // Posts ExitThread to the program's thread so its message loop ends and Main can
            // return. This happens only while the thread still runs and the wizard form is known.
            if (thread.IsAlive && Form != null)
                Form.BeginInvoke(new Action(Application.ExitThread));
            // Returns after at most 30 seconds, whether or not the thread has ended.
            thread.Join(30000);
        }
    }

    public class WizardTests
    {
        const string Support = "support@example.com";
        /// <summary>
        /// The log folder is read once from the local machine registry. If the key is absent,
        /// OpenSubKey returns null and the type initializer throws.
        /// </summary>
        static readonly string Logs = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Offboard Information Products\Component Logger").GetValue("Path").ToString();

        /// <summary>The sample logs of the setup script: two of today, one of a month ago.</summary>
        static void Samples()
        {
            // Only the write times change, so the three files must already be in the folder.
            File.SetLastWriteTime(Path.Combine(Logs, "CL_FlashOK.olf"), DateTime.Now);
            File.SetLastWriteTime(Path.Combine(Logs, "CL_FlashFailed.olf"), DateTime.Now);
            // Thirty days back puts this log outside the default date range but inside the 60-day
            // range set by the listing test.
            File.SetLastWriteTime(Path.Combine(Logs, "CL_Old.olf"), DateTime.Now.AddDays(-30));
        }

        static string[] Texts(TreeNodeCollection nodes) { return nodes.Cast<TreeNode>().Select(n => n.Text).ToArray(); }

        [Fact]
        public void StartsWithItsThreeArgumentsInTheirLanguage()
        {
            using (var w = new Wizard(Support, "help.chm", "KRK").Shown())
            {
                Assert.Equal("Log File Sending Wizard", w.Do(() => w.Form.Text));
                // Read on the program's own thread, without the test's culture flowing into the call.
                string culture = null;
                // Suppressing flow means the posted delegate does not carry the test thread's
                // execution context. The culture it reads is therefore the one on the program's
                // own thread.
                using (ExecutionContext.SuppressFlow())
                    w.Form.BeginInvoke(new Action(() => culture = Thread.CurrentThread.CurrentCulture.Name + " " + Thread.CurrentThread.CurrentUICulture.Name));
                // The value is set on the program's thread, so the test polls until it appears.
                Assert.True(SpinWait.SpinUntil(() => culture != null, 30000));
                // With KRK as the third argument, both the formatting culture and the UI culture
                // must be ko-KR.
                Assert.Equal("ko-KR ko-KR", culture);
            }
        }

        [Fact]
        public void WithFewerArgumentsShowsUnableToStart()
        {
            using (var w = new Wizard(Support, "help.chm"))
            {
                // With only two arguments the wizard form never appears, so the first shown window
                // is the error box.
                Form box = w.Dialog();
                Assert.Equal("Log File Sending Wizard", Wizard.On(box, () => box.Text));
                Assert.False(box is WizMainForm);
                Wizard.Answer(box, DialogResult.OK);
                // Answering OK lets Main return, which ends the thread within the wait.
                Assert.True(w.Ended());
            }
        }

        [Fact]
        public void BringingARunningInstanceToTheFrontLeavesOutTheWindowsCallsHere()
        {
            // Called with the test process itself. The test passes as long as the call returns
            // without throwing.
            Wizard.Call("HandleRunningInstance", Process.GetCurrentProcess());
        }

        [Fact]
        public void WelcomePageShowsTheSupportAddressAndCancelAsksFirst()
        {
            using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
            {
                Assert.Equal("Welcome to the Log File Sending Wizard", w.Do(() => w.Get<Label>("WelcomeTxtBox").Text));
                // The support address from the first argument must appear in the welcome memo.
                Assert.Contains("The log files will be sent to " + Support + ".", w.Do(() => w.Get<RichTextBox>("WizardMemoTxtBox").Text));

                w.Click("CancelBtn");
                // Answering No keeps the wizard running, which Ended(500) confirms after half a
                // second. A second Cancel answered Yes then ends the program.
                Wizard.Answer(w.Dialog(), DialogResult.No);
                Assert.False(w.Ended(500));
                w.Click("CancelBtn");
                Wizard.Answer(w.Dialog(), DialogResult.Yes);
                Assert.True(w.Ended());
            }
        }

        [Fact]
        public void ListsTheLogsOfTheDateRange()
        {
            Samples();
            using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
            {
                // Going to the second page fills the log list later on, so the test polls until
                // items appear.
                w.Click("NextBtn");
                var list = w.Get<CheckedListBox>("LogFilesChkListBox");
                // Item texts are sorted by name on the program's thread, so the order in which
                // files are found does not matter.
                Func<string[]> items = () => w.Do(() => list.Items.Cast<object>().Select(i => i.ToString()).OrderBy(n => n).ToArray());
                Assert.True(SpinWait.SpinUntil(() => items().Length > 0, 30000));
                // With the default range, only the two logs dated today are listed.
                Assert.Equal(new[] { "CL_FlashFailed.olf", "CL_FlashOK.olf" }, items());

                // Moving the start date 60 days back must refresh the list at once with the
                // month-old log added.
                w.Do(() => w.Get<DateTimePicker>("FromDatePicker").Value = DateTime.Today.AddDays(-60));
                Assert.Equal(new[] { "CL_FlashFailed.olf", "CL_FlashOK.olf", "CL_Old.olf" }, items());
            }
        }

        [Fact]
        public void ShowsTheModulesOfTheSelectedLogAndFlagsCriticalErrors()
        {
            Samples();
            using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
            {
                w.Click("NextBtn");
                var list = w.Get<CheckedListBox>("LogFilesChkListBox");
                var tree = w.Get<TreeView>("ECMTree");
                // Waits for exactly the two logs of today before selecting one.
                Assert.True(SpinWait.SpinUntil(() => w.Do(() => list.Items.Count) == 2, 30000));

                // Selecting a log fills the tree with one root node and one child per module found
                // in that file.
                w.Do(() => list.SelectedItem = "CL_FlashOK.olf");
                Assert.Equal(new[] { "ECMs found in the log file" }, w.Do(() => Texts(tree.Nodes)));
                Assert.Equal(new[] { "Engine Control Module", "Transmission Control Module" }, w.Do(() => Texts(tree.Nodes[0].Nodes)));
                // Each module node lists four lines: serial number, part number, engine serial and
                // product ID. A value the log does not hold shows as Unavailable.
                Assert.Equal(new[] { "ECM Serial Number: 1234ABCD", "Software Group Part Number: 123-4567-00", "Engine Serial Number: ENG12345", "Product ID: C15" },
                    w.Do(() => Texts(tree.Nodes[0].Nodes[0].Nodes)));
                Assert.Equal(new[] { "ECM Serial Number: 9876ZYXW", "Personality Module Part Number: 765-4321-01", "Engine Serial Number: Unavailable", "Product ID: CX31" },
                    w.Do(() => Texts(tree.Nodes[0].Nodes[1].Nodes)));
                // The critical error label stays hidden for the good log and becomes visible once
                // the failed log is selected.
                Assert.False(w.Do(() => w.Get<Label>("CriticalErrLbl").Visible));

                w.Do(() => list.SelectedItem = "CL_FlashFailed.olf");
                Assert.Equal(new[] { "Engine Control Module" }, w.Do(() => Texts(tree.Nodes[0].Nodes)));
                Assert.True(w.Do(() => w.Get<Label>("CriticalErrLbl").Visible));
            }
        }

        [Fact]
        public void HandsTheCheckedLogsOnWithTheirFullPaths()
        {
            Samples();
            using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
            {
                w.Click("NextBtn");
                var list = w.Get<CheckedListBox>("LogFilesChkListBox");
                Assert.True(SpinWait.SpinUntil(() => w.Do(() => list.Items.Count) == 2, 30000));
                // Only the item that is checked is handed on, not the other listed log.
                w.Do(() => list.SetItemChecked(list.Items.IndexOf("CL_FlashOK.olf"), true));
                // WizSecondStep is both the control's name and its type. The call runs on the
                // program's thread and returns a non-generic list of paths.
                var files = w.Do(() => w.Get<WizSecondStep>("WizSecondStep").GetCheckedLogFiles());
                Assert.Equal(new[] { Path.Combine(Logs, "CL_FlashOK.olf") }, files.Cast<string>().ToArray());
                Assert.True(File.Exists((string)files[0]));
            }
        }

        [Fact]
        public void FinishZipsTheCheckedLogsAndMailsThemToSupport()
        {
            Samples();
            // A fresh data folder for this run. XDG_DATA_HOME points at it, and the test
            // afterwards reads the mail from the Outbox folder beneath it.
            string data = Path.Combine(Path.GetTempPath(), "selladormail_" + Guid.NewGuid().ToString("N"));
            // The earlier value, which is null when the variable was unset, is put back in
            // finally.
            string saved = Environment.GetEnvironmentVariable("XDG_DATA_HOME");
            try
            {
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", data);
                using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
                {
                    w.Click("NextBtn");
                    var list = w.Get<CheckedListBox>("LogFilesChkListBox");
                    Assert.True(SpinWait.SpinUntil(() => w.Do(() => list.Items.Count) == 2, 30000));
                    // Finish with nothing checked brings up a box. After it is answered OK, the
                    // wizard stays open.
                    w.Click("FinishBtn");
                    Wizard.Answer(w.Dialog(), DialogResult.OK);
                    Assert.False(w.Ended(500));

                    // Both logs are checked on the program's thread; Finish then sends the mail
                    // and the program ends.
                    w.Do(() => { list.SetItemChecked(0, true); list.SetItemChecked(1, true); });
                    w.Click("FinishBtn");
                    Assert.True(w.Ended());
                }
                // Exactly one .eml file must have been written to the outbox.
                string mail = File.ReadAllText(Directory.GetFiles(Path.Combine(data, "Outbox"), "*.eml").Single());
                Assert.Contains("To: " + Support + "\r\n", mail);
                Assert.Contains("Subject: Component Logger log files\r\n", mail);
                // The zip's base64 body is taken up to the first dash. Base64 never contains a
                // dash, so the match stops where the MIME boundary line starts, and the text is
                // then decoded and read as a zip.
                string zip = Regex.Match(mail, "filename=\"BRIDEMEXLogs.zip\"\r\n\r\n([^-]*)").Groups[1].Value;
                using (var z = ZipFile.Read(new MemoryStream(Convert.FromBase64String(zip))))
                    Assert.Equal(new[] { "CL_FlashFailed.olf", "CL_FlashOK.olf" }, z.EntryFileNames.OrderBy(n => n).ToArray());

                // No mail client (the outbox cannot be written): the zip file is offered as a link instead.
                File.WriteAllText(Path.Combine(data, "NoMail"), "");
                // NoMail is a file, not a folder, so no Outbox can be made under it and the
                // program must offer the zip file instead.
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", Path.Combine(data, "NoMail"));
                using (var w = new Wizard(Support, "help.chm", "ENU").Shown())
                {
                    w.Click("NextBtn");
                    var list = w.Get<CheckedListBox>("LogFilesChkListBox");
                    Assert.True(SpinWait.SpinUntil(() => w.Do(() => list.Items.Count) == 2, 30000));
                    w.Do(() => list.SetItemChecked(0, true));
                    w.Click("FinishBtn");
                    // The box must show the support address in its message, and the zip path in
                    // the temp folder in its link label.
                    var box = (CustomMessageBox)w.Window(f => f is CustomMessageBox);
                    Assert.Contains(Support, Wizard.On(box, () => box.Controls.Find("MessageLbl", false)[0].Text));
                    Assert.Equal(Path.Combine(Path.GetTempPath(), "BRIDEMEXLogs.zip"), Wizard.On(box, () => box.Controls.Find("HyperlinkLbl", false)[0].Text));
                    Wizard.Answer(box, DialogResult.OK);
                    Assert.True(w.Ended());
                }
            }
            finally
            {
                // Puts the variable back so later tests see the value it had before this one.
                Environment.SetEnvironmentVariable("XDG_DATA_HOME", saved);
            }
        }
    }
}
