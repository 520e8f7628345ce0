/*
 * Starts a single-instance Windows Forms wizard. Main first checks for another process running the
 * same executable file and, if one exists, brings its window forward instead of opening a new one.
 * Otherwise it reads the command-line arguments into static fields, loads the resource manager and
 * sets the thread culture, then runs WizMainForm. The static properties and helper methods give
 * the rest of the program the argument values, localized strings and message boxes, so they depend
 * on Main having set those fields first.
 */
using System;
using System.Reflection;
using System.Resources;
using System.Diagnostics;
using System.Windows.Forms;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Threading;

namespace SellaDor
{
   static class Program
   {
        /// <summary>
        /// The ResourceManager built in Main looks up this base name in the executing assembly.
        /// </summary>
        public const string RC_BASENAME = "SellaDor.Properties.Resources";
        const string UNABLE_TO_START_PROGRAM = "RC_UNABLE_START_PROGRAM";
        const string WIZARD_TITLE_BAR = "RC_WIZARD_TITLE_BAR";
        /// <summary>
        /// Main copies the email, help file and language only when exactly three arguments are
        /// given; otherwise all three fields stay empty strings.
        /// </summary>
        const int EXPECTED_NUMBER_OF_CMD_LINE_ARGS = 3;
        const int SW_SHOWNORMAL = 1;
        private static string m_EmailAddress = "";
        private static string m_HelpFile = "";
        private static string m_Language = "";
        /// <summary>
        /// This stays null until Main creates it, so ResourceMGR and ShowError only work after that
        /// step.
        /// </summary>
        private static ResourceManager m_RM;

        [DllImport("User32.dll")]
        private static extern bool ShowWindow(IntPtr hWnd, int cmdShow);

        [DllImport("User32.dll")]
        public static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int x, int y, int cx, int cy, uint Flags);

        [DllImport("User32.dll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);

      [STAThread]
      static void Main(string[] args)
      {
         try
         {
            // A non-null result means this start only activates the other window and opens no form
            // of its own.
            Process instance = RunningInstance();
            if (instance == null)
            {
               Application.EnableVisualStyles();
               Application.SetCompatibleTextRenderingDefault(false);

                // Check for specific number of command line arguments
                if (args.Length == EXPECTED_NUMBER_OF_CMD_LINE_ARGS)
                {
                    m_EmailAddress = args[0];
                    m_HelpFile = args[1];
                    m_Language = args[2];
                }

                m_RM = new ResourceManager(RC_BASENAME, Assembly.GetExecutingAssembly());

                SetCulture();

                // The culture is set before the form is built, so the resource lookups the form
                // makes use that UI culture.
                Application.Run(new WizMainForm());
            }
            else
            {
               HandleRunningInstance(instance);
            }
         }
         catch
         {
            // Any exception thrown during startup ends here, including one from SetCulture or from
            // the form while it runs.
            MessageBox.Show(ResourceMGR.GetString(UNABLE_TO_START_PROGRAM), ResourceMGR.GetString(WIZARD_TITLE_BAR), MessageBoxButtons.OK, MessageBoxIcon.Error);
         }
      }

      /// <summary>
      /// Returns the first other process with the same name whose main module is this assembly's
      /// file, or null if there is none.
      /// </summary>
      static Process RunningInstance()
      {
         Process current = Process.GetCurrentProcess();
         Process[] instances = Process.GetProcessesByName(current.ProcessName);

         foreach (Process process in instances)
         {
            if (!process.Id.Equals(current.Id))
               if (Assembly.GetExecutingAssembly().Location.Replace("/", @"\") == process.MainModule.FileName)
                  return process;
         }
         return null;
      }

        /// <summary>
        /// Sets both CurrentCulture and CurrentUICulture on the UI thread. Codes without their own
        /// branch drop their third letter, so "FRA" becomes "fr". With no language argument,
        /// m_Language is empty, Remove throws, and Main's catch shows the start-up error.
        /// </summary>
        static void SetCulture()
        {
            // This function sets the language is based on the command-line args.
            // The language is one of the following:
            //    CHS: Chinese (Simplified - PRC)
            //    DEU: German
            //    ENU: English (US)
            //    ESN: Spanish
            //    FRA: French
            //    ITA: Italian
            //    JPN: Japanese
            //    KRJ: Korean J
            //    KRK: Korean K

            if (m_Language == "CHS")
            {
                CultureInfo ci = CultureInfo.CreateSpecificCulture("zh-CN");
                Thread.CurrentThread.CurrentCulture = ci;
                Thread.CurrentThread.CurrentUICulture = ci;
            }
            else if (m_Language == "JPN")
            {
                CultureInfo ci = CultureInfo.CreateSpecificCulture("ja");
                Thread.CurrentThread.CurrentCulture = ci;
                Thread.CurrentThread.CurrentUICulture = ci;
            }
            else if (m_Language == "KRJ" || m_Language == "KRK")
            {
                CultureInfo ci = CultureInfo.CreateSpecificCulture("ko-KR");
                Thread.CurrentThread.CurrentCulture = ci;
                Thread.CurrentThread.CurrentUICulture = ci;
            }
            else
            {
                // Remove the 3rd character, and set the language. For example:
                // Language:  "ENU" becomes "en".
                CultureInfo ci = CultureInfo.CreateSpecificCulture(m_Language.Remove(2, 1).ToLower());
                Thread.CurrentThread.CurrentCulture = ci;
                Thread.CurrentThread.CurrentUICulture = ci;
            }
        }

        /// <summary>
        /// Holds the first command-line argument, or an empty string if the argument count was not
        /// three.
        /// </summary>
        public static String BRIDEMEXSupportEmailAddress
        {
          get { return m_EmailAddress; }
        }

        public static ResourceManager ResourceMGR
        {
          get { return m_RM; }
        }

        public static String HelpFile
        {
          get { return m_HelpFile; }
        }

        /// <summary>
        /// Shows the exception message under the localized wizard title, so it needs m_RM to be
        /// set.
        /// </summary>
        public static void ShowError(Exception ex)
        {
            String strError = "Error Message: " + ex.Message + "\n";
            MessageBox.Show(strError, m_RM.GetString(WIZARD_TITLE_BAR));
        }

        public static void HandleRunningInstance(Process instance)
        {
            // SW_SHOWNORMAL restores the window if it is minimized before it is brought to the
            // front. user32 exists on Windows only.
            if (Environment.OSVersion.Platform != PlatformID.Win32NT)
                return;
            // The handle is that of the process's main window.
            ShowWindow(instance.MainWindowHandle, SW_SHOWNORMAL);
            SetForegroundWindow(instance.MainWindowHandle);
        }

        public static void ShowCustomMsgBox(IWin32Window owner, string Title, string Message, string HyperlinkMessage)
        {
            CustomMessageBox customMessageBox = new CustomMessageBox(Title, Message, HyperlinkMessage);
            customMessageBox.ShowDialog(owner);
            // A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            customMessageBox.Dispose();
            customMessageBox = null;
        }
    }
}
