using System;
using System.Windows.Forms;
using Bellatec.MasterInstaller.GUI;

namespace Bellatec.MasterInstaller
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new MainForm());
        }
    }
}
