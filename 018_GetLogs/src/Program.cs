using System;
using System.Windows.Forms;

namespace GetLogs
{
    static class Program
    {
        /// <summary>
        /// The main entry point for the application.
        /// </summary>
        [STAThread]
        static void Main()
        {
            // Must run before any control is created so the controls get visual styles.
            Application.EnableVisualStyles();
            // Throws if called after the first window has been created.
            Application.SetCompatibleTextRenderingDefault(false);
            Application.Run(new GetLogsForm());
        }
    }
}
