/*
 * Lets the user pick a named log set, then shows the newest matching log file and keeps reloading
 * it as files change. Form1_Load builds the list of LogSet entries and binds it to the toolbar
 * combo box. Choosing an entry points the shared FileSystemWatcher at that set's folder and
 * filter, finds the newest matching file with FindLatestFile, and loads it through DisplayFile.
 * Each later write to a matching file raises the watcher's Changed event, which reloads that file
 * into the text box and scrolls to its end while Autoscroll is checked.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;

namespace LogViewer
{
    public partial class Form1 : Form
    {
        public Form1()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Builds the log sets from folders under the machine-wide common application data folder,
        /// so every user of the machine sees the same logs.
        /// </summary>
        private void Form1_Load(object sender, EventArgs e)
        {
            string strCommonAppDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            // Every path below is built by appending backslash-separated names to this root.
            string strCatRootPath = strCommonAppDataPath + @"\Bellatec\";

            string strServiceReportLogsPath = strCatRootPath + @"Service Report\Log";
            string strTALogsPath = strCatRootPath + @"TA\log";
            string strSTWLaunchpadLogsPath = strCatRootPath + @"STW\STWLaunchpadLog";
            string strDBSUploadLogsPath = strCatRootPath + @"SIMS DBS Upload Utility\Logs";
            string strCBTLogsPath = strCatRootPath + @"CBT\Log";
            string strInstallerLogsPath = strCatRootPath + @"\Installer";

            // Several sets share one folder and differ only by file pattern, so the filter, not
            // the folder, tells them apart.
            ArrayList arrLogSets = new ArrayList();
            // This placeholder has an empty path, so selecting it changes neither the watcher nor
            // the text box.
            arrLogSets.Add(new LogSet("<<none>>", string.Empty, string.Empty));
            arrLogSets.Add(new LogSet("Service Report", strServiceReportLogsPath, "ServiceReportLog*.log"));
            arrLogSets.Add(new LogSet("Report Server", strServiceReportLogsPath, "RptServerLog*.log"));
            arrLogSets.Add(new LogSet("TA", strTALogsPath, "*.log"));
            arrLogSets.Add(new LogSet("STW Launchpad", strSTWLaunchpadLogsPath, "*.*"));
            arrLogSets.Add(new LogSet("Upload Utility", strDBSUploadLogsPath, "*.*"));
            arrLogSets.Add(new LogSet("SR Integrator", strServiceReportLogsPath, "integratorapp*.*"));
            arrLogSets.Add(new LogSet("CBT DVD/Network", strCBTLogsPath, "*.*"));

            arrLogSets.Add(new LogSet("Master Installer", strInstallerLogsPath, "Installer.log"));
            arrLogSets.Add(new LogSet("Data Tech Installer", strInstallerLogsPath, "Cat Data Technician*.log"));
            arrLogSets.Add(new LogSet("CBT Installer", strInstallerLogsPath, "Component Based Troubleshooting*.log"));
            arrLogSets.Add(new LogSet("Upload Utility Installer", strInstallerLogsPath, "DBS Upload Utility*.log"));
            arrLogSets.Add(new LogSet("SIS DVD Installer", strInstallerLogsPath, "SIS DVD*.log"));
            arrLogSets.Add(new LogSet("STW Launchpad Installer", strInstallerLogsPath, "STW Launchpad*.log"));
            arrLogSets.Add(new LogSet("Service Report Installer", strInstallerLogsPath, "STW Service Report*.log"));
            arrLogSets.Add(new LogSet("TA Installer", strInstallerLogsPath, "Technical Analysis*.log"));
            arrLogSets.Add(new LogSet("Contoso ET Installer", strInstallerLogsPath, "Electronic Technician*.log"));

            // The handler is attached before DataSource is assigned, so binding the list can
            // already raise it for the first selected item; the empty-path placeholder keeps that
            // call from touching the disk.
            this.toolStripComboBoxSelectLog.SelectedIndexChanged += new System.EventHandler(this.toolStripComboBoxSelectLog_SelectedIndexChanged);
            this.toolStripComboBoxSelectLog.ComboBox.DataSource = arrLogSets;
            // The combo box shows DisplayName and reports LogPath as its value, rather than the
            // longer ToString text.
            this.toolStripComboBoxSelectLog.ComboBox.DisplayMember = "DisplayName";
            this.toolStripComboBoxSelectLog.ComboBox.ValueMember = "LogPath";

        }

        private void toolStripComboBoxSelectLog_SelectedIndexChanged(object sender, EventArgs e)
        {
            // when they select a new log set, update the watch on the 
            // appropriate directory with the appropriate file filter

            ToolStripComboBox toolStripComboBoxSender = (ToolStripComboBox)sender;
            ComboBox comboBoxSender = toolStripComboBoxSender.ComboBox;

            object selectedItem = comboBoxSender.SelectedItem;

            if (selectedItem != null)
            {
                string strLogPath = ((LogSet)selectedItem).LogPath;
                string strFileFilter = ((LogSet)selectedItem).FileFilter;
                // An empty path marks the placeholder, so nothing is watched or shown for it.
                if (strLogPath != string.Empty)
                {
                    // A missing folder only shows a message; the watcher keeps watching whatever
                    // it watched before.
                    if (Directory.Exists(strLogPath))
                    {
                        // Mono's watcher needs the system's separator, not the "\" the paths are built with.
                        this.fileSystemWatcher1.Path = strLogPath.Replace('\\', Path.DirectorySeparatorChar);
                        this.fileSystemWatcher1.Filter = strFileFilter;
                        this.fileSystemWatcher1.EnableRaisingEvents = true;

                        // If no file matches, the watcher still switches to the new set, but the
                        // text box keeps the previous file's text until a matching file is
                        // written.
                        string strLatestFilePath = FindLatestFile(strLogPath, strFileFilter);
                        if (strLatestFilePath != string.Empty)
                        {
                            DisplayFile(strLatestFilePath);
                        }
                    }
                    else
                    {
                        MessageBox.Show("The specified directory does not exist: " + strLogPath);
                    }
                }
            }
        }

        /// <summary>
        /// Returns the full path of the matching file with the latest write time, or an empty
        /// string when none matches. For example, with a.log written at 10:00 and b.log at 11:00 it
        /// returns b.log. Because the comparison is strict, the first file listed wins a tie, and
        /// files not newer than the starting baseline are never chosen.
        /// </summary>
        private string FindLatestFile(string filePath, string fileFilter)
        {
            DirectoryInfo theDirectory = new DirectoryInfo(filePath);
            FileInfo[] arrFiles = theDirectory.GetFiles(fileFilter);

            // find the newest file in the directory
            DateTime lastWriteTime = new DateTime(1980, 1, 1);
            string strLatestFilePath = string.Empty;

            foreach (FileInfo theFileInfo in arrFiles)
            {
                if (theFileInfo.LastWriteTime > lastWriteTime)
                {
                    lastWriteTime = theFileInfo.LastWriteTime;
                    strLatestFilePath = theFileInfo.FullName;
                }
            }
            return strLatestFilePath;
        }

        /// <summary>
        /// Runs on the form's thread because the watcher's SynchronizingObject is the form. It
        /// shows the file that changed, which need not be the one FindLatestFile picked.
        /// </summary>
        private void fileSystemWatcher1_Changed(object sender, System.IO.FileSystemEventArgs e)
        {
            DisplayFile(e.FullPath);
        }

        /// <summary>
        /// Replaces the text box contents with the whole file and shows the file's name in the
        /// toolbar; every call rereads the entire file, not only the appended part.
        /// </summary>
        private void DisplayFile(string logFilePath)
        {
            try
            {
                Cursor.Current = Cursors.WaitCursor;

                // show the current log file name in the toolbar
                FileInfo latestFileInfo = new FileInfo(logFilePath);
                toolStripTextBoxCurrentLog.Text = latestFileInfo.Name;

                // remove anything that was in there already
                textBox1.Clear();

                // open the file, write it to the textbox
                string strText = string.Empty;
                // FileShare.ReadWrite lets the file open while the program writing the log still
                // holds it open for writing.
                using (FileStream fs = new FileStream(logFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
                {
                    StreamReader sr = new StreamReader(fs);
                    strText = sr.ReadToEnd();
                }
                textBox1.Text = strText;

                // scroll to the bottom to show the end of the log
                if (toolStripButtonAutoscroll.Checked)
                {
                    // Putting the caret after the last character and scrolling to it brings the
                    // end of the log into view.
                    textBox1.SelectionStart = textBox1.Text.Length;
                    textBox1.ScrollToCaret();
                }

                Cursor.Current = Cursors.Default;
            }
            catch (Exception ex)
            {
                // On any failure the message goes only to the console and the cursor is reset; a
                // failure after Clear leaves the text box empty.
                Console.WriteLine("The file could not be read:");
                Console.WriteLine(ex.Message);
                Cursor.Current = Cursors.Default;
            }
        }
    }
}
