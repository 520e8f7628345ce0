/*
 * Runs Form1 as the program's main window, with visual styles turned on.
 */
using System;
using System.Windows.Forms;

namespace LogViewer
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            Application.EnableVisualStyles();
            Application.Run(new Form1());
        }
    }
}
