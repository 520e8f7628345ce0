/*
 * Builds a column of buttons, one for each readable Application XML file, ordered by APPXMLORDER,
 * followed by a settings button and a help button. Each application button launches its row's URL
 * or its exe with parameters. Buttons stack downward as buttonY advances, and the window height is
 * sized to the stack. Failures when reading a file or launching are passed to the Enterprise
 * Library exception policy, so the window still opens.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Globalization;
using System.Reflection;
using System.Resources;
using System.Threading;
using System.Windows.Forms;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;

namespace Bellatec.STWLaunchpad
{
    /// <summary>
    /// The launchpad: a narrow window with a column of buttons, one per STW application (its
    /// Application XML file, in APPXMLORDER), then STW Settings and STW Help.
    /// </summary>
    public class frmMain : Form
    {
        private const string stwl_frmMain_STWSettings = "stwl_frmMain_STWSettings";
        private const string stwl_frmMain_STWHelpFile = "stwl_frmMain_STWHelpFile";
        private const string HelpFile = "STWHelp.htm";

        private readonly ToolTip toolTip = new ToolTip();
        /// <summary>
        /// Top of the next button; AddButton advances it, and the constructor uses the final value
        /// for the window height.
        /// </summary>
        private int buttonY = Constants.ApplicationButtonPositionY;

        public frmMain()
        {
            // Captions of the settings and help buttons come from resources for the current UI
            // culture.
            ResourceManager rm = new ResourceManager(Constants.BaseName, Assembly.GetExecutingAssembly());
            CultureInfo ci = Thread.CurrentThread.CurrentUICulture;
            Text = Constants.Caption;
            Name = "frmMain";
            FormBorderStyle = FormBorderStyle.FixedToolWindow;
            MaximizeBox = false;
            foreach (DataRow launch in ReadApplicationXMLs())
            {
                // A fresh local per iteration, so each delegate launches its own row rather than
                // sharing the loop variable.
                DataRow app = launch;
                AddButton(Field(app, "name"), delegate { Launch(app); });
            }
            AddButton(rm.GetString(stwl_frmMain_STWSettings, ci), delegate
            {
                using (frmDataPreference pref = new frmDataPreference())
                {
                    pref.ShowDialog(this);
                }
            });
            AddButton(rm.GetString(stwl_frmMain_STWHelpFile, ci), delegate
            {
                frmHelp help = new frmHelp();
                help.HelpFileName = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, HelpFile);
                help.Show(this);
            });
            // Never shorter than the initial height; a longer stack makes the window taller.
            ClientSize = new Size(Constants.MainWindowWidth, Math.Max(Constants.MainWindowInitialHeight, buttonY));
        }

        /// <summary>
        /// The launch row of each Application XML file in &lt;CommonProgramFiles&gt;\Bellatec\STW\Application XML,
        /// listed files first in APPXMLORDER, others after them.
        /// </summary>
        private static List<DataRow> ReadApplicationXMLs()
        {
            List<DataRow> launches = new List<DataRow>();
            string folder = Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) + @"\Bellatec\STW\Application XML";
            if (!Directory.Exists(folder))
            {
                // With no folder there are no application buttons; settings and help are still
                // added.
                return launches;
            }
            // Rank lowercases file names before looking them up, so only lowercase entries here
            // can match.
            List<string> order = new List<string>(Constants.APPXMLORDER.Split('|'));
            string[] files = Directory.GetFiles(folder, Constants.SearchPattern);
            // Array.Sort is not stable, so files of equal rank, such as all unlisted ones, may
            // come out in any order.
            Array.Sort(files, delegate (string a, string b) { return Rank(order, a).CompareTo(Rank(order, b)); });
            foreach (string file in files)
            {
                try
                {
                    DataSet dsApp = new DataSet();
                    dsApp.ReadXml(file);
                    // Only the first launch row is used; a file without that table or row throws,
                    // is logged, and gets no button.
                    launches.Add(dsApp.Tables["launch"].Rows[0]);
                }
                catch (Exception ex)
                {
                    ExceptionPolicy.HandleException(ex, Constants.LaunchpadExPolicyName);
                }
            }
            return launches;
        }

        private static int Rank(List<string> order, string file)
        {
            int i = order.IndexOf(Path.GetFileName(file).ToLowerInvariant());
            // Unlisted files rank after every listed one, e.g. order "a.xml|b.xml": "B.XML" ranks
            // 1, "c.xml" ranks 2.
            return i < 0 ? order.Count : i;
        }

        private static string Field(DataRow row, string column)
        {
            // A missing column or a DBNull value gives an empty string.
            return row.Table.Columns.Contains(column) ? Convert.ToString(row[column]) : string.Empty;
        }

        /// <summary>
        /// Opens the application's url (http or https), else starts its exe with its parameters.
        /// </summary>
        private static void Launch(DataRow launch)
        {
            try
            {
                string url = Field(launch, Constants.URL);
                // Rows whose URL starts with Constants.Http, in any case, are opened as a URL; any
                // other row runs its exe.
                if (url.StartsWith(Constants.Http, StringComparison.OrdinalIgnoreCase))
                {
                    Process.Start(url);
                }
                else
                {
                    // An empty or invalid exe makes Process.Start throw, which the policy below
                    // handles.
                    Process.Start(Field(launch, "exe"), Field(launch, Constants.Parameters));
                }
            }
            catch (Exception ex)
            {
                ExceptionPolicy.HandleException(ex, Constants.LaunchpadExPolicyName);
            }
        }

        private void AddButton(string text, EventHandler click)
        {
            Button button = new Button();
            button.Text = text;
            button.Bounds = new Rectangle(Constants.ApplicationButtonPositionX, buttonY, Constants.ApplicationButtonWidth, Constants.ApplicationButtonHeight);
            button.Click += click;
            // The tooltip repeats the caption of every button.
            toolTip.SetToolTip(button, text);
            Controls.Add(button);
            buttonY += Constants.ApplicationButtonOffsetY;
        }
    }
}
