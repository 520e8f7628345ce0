using System;
using System.Windows.Forms;

namespace Bellatec.STWLaunchpad
{
    internal static class Program
    {
        /// <summary>
        /// Start of STWLaunchpad.exe: shows the launchpad window.
        /// </summary>
        [STAThread]
        private static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new frmMain());
        }
    }
}
