// Stand-in for the Windows ODBC Data Source Administrator (odbcad32.exe): a window listing the
// data sources unixODBC knows ("odbcinst -q -s"); DSNs are added or changed with odbcinst or in
// odbc.ini. The settings dialog of 015 reloads its DSN list when this window closes.
using System;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace ODBCAdministrator
{
    static class Program
    {
        [STAThread]
        static void Main()
        {
            var form = new Form { Text = "ODBC Data Source Administrator", ClientSize = new Size(360, 220), StartPosition = FormStartPosition.CenterScreen };
            var list = new ListBox { Dock = DockStyle.Fill };
            var close = new Button { Text = "Close", Dock = DockStyle.Bottom };
            close.Click += (s, e) => form.Close();
            form.Controls.Add(list);
            form.Controls.Add(close);
            list.Items.AddRange(DataSources());
            Application.Run(form);
        }

        static string[] DataSources()
        {
            try
            {
                var psi = new ProcessStartInfo("odbcinst", "-q -s") { UseShellExecute = false, RedirectStandardOutput = true };
                using (var p = Process.Start(psi))
                {
                    string output = p.StandardOutput.ReadToEnd();
                    p.WaitForExit();
                    return output.Replace("[", "").Replace("]", "").Split(new[] { '\n' }, StringSplitOptions.RemoveEmptyEntries);
                }
            }
            catch (Exception e)
            {
                return new[] { "(odbcinst: " + e.Message + ")" };
            }
        }
    }
}
