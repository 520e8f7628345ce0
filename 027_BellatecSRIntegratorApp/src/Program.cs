using System;
using System.Windows.Forms;

namespace Bellatec.SR.IntegratorApp
{
    static class Program
    {
        /// <summary>
        /// Started with the attachment's path as its argument; the window reads it from the command line.
        /// </summary>
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new frmSRIntegrator());
        }
    }
}
