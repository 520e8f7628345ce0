/*
 * Gathers the log folders picked with the checkboxes into one zip archive, then either saves it to
 * a path the user chooses or hands it to SendFileTo.MAPI as an attachment. Both button paths go
 * through ZipLogs, which builds base folders with trailing backslashes, resolves one or more
 * folders per checked box and passes each to AddDirectory, which skips folders that don't exist.
 * The Upload Utility folder is found through the registry and the version of its executable.
 * Errors are shown in a message box and turned into a false return instead of being thrown.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;
using System.Security;
using Microsoft.Win32;
using Ionic.Utils.Zip;
using System.Diagnostics;

namespace GetLogs
{
    public partial class GetLogsForm : Form
    {
        public GetLogsForm()
        {
            InitializeComponent();
        }

        private void buttonSaveLogs_Click(object sender, EventArgs e)
        {
           SaveLogs();
        }

        private void buttonEmailLogs_Click(object sender, EventArgs e)
        {
            EmailLogs();
        }

        /// <summary>
        /// These handlers only set Checked; ZipLogs reads the checkboxes when the archive is built,
        /// so changes take effect on the next save or email.
        /// </summary>
        private void buttonSelectAll_Click(object sender, EventArgs e)
        {
            this.checkBoxCBT.Checked = true;
            this.checkBoxTA.Checked = true;
            this.checkBoxInstall.Checked = true;
            this.checkBoxSR.Checked = true;
            this.checkBoxSTW.Checked = true;
            this.checkBoxUpload.Checked = true;
        }

        private void buttonSelectNone_Click(object sender, EventArgs e)
        {
            this.checkBoxCBT.Checked = false;
            this.checkBoxTA.Checked = false;
            this.checkBoxInstall.Checked = false;
            this.checkBoxSR.Checked = false;
            this.checkBoxSTW.Checked = false;
            this.checkBoxUpload.Checked = false;
        }

        private bool EmailLogs()
        {
            try
            {
                // GetTempFileName creates an empty file to reserve a unique name; deleting it
                // leaves just the name, which ZipLogs uses as the archive path, so the attachment
                // keeps the temp file's extension.
                String sTempFile = Path.GetTempFileName();
                File.Delete(sTempFile);
                if (!ZipLogs(sTempFile))
                {
                    return false;
                }

                SendFileTo.MAPI msg = new SendFileTo.MAPI();
                msg.AddAttachment(sTempFile);
                msg.SendMailPopup("STW Support - log files", "See attached log file");

                return true;
            }
            catch (Exception e)
            {
                // Catches failures from creating the temp name and from the mail call; ZipLogs
                // reports its own errors and returns false instead.
                MessageBox.Show(e.Message);
                return false;
            }
        }

        private bool SaveLogs()
        {
            DateTime systemDate = DateTime.Now;
            SaveFileDialog s = new SaveFileDialog();
            try
            {
                // The format string's leading hyphen is literal, giving "STWLogs-" plus
                // year-month-day; DefaultExt below supplies ".zip" when the user types no
                // extension.
                s.FileName = "STWLogs" + systemDate.ToString("-yyyy-MM-dd");
            }
            catch (SecurityException)
            {
            }
            // If setting the property raises SecurityException, the dialog keeps its default
            // folder and the save still goes ahead.
            try
            {
                s.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);
            }
            catch (SecurityException)
            {
            }
            s.DefaultExt = "zip";
            s.Filter = "Zip files (*.zip)|*.zip|All files (*.*)|*.*";
            // A cancelled dialog writes nothing and still returns true; only a failed ZipLogs
            // returns false.
            if (s.ShowDialog() == DialogResult.OK)
            {
                if (ZipLogs(s.FileName))
                {
                    MessageBox.Show("File saved successfully!", "STW Log Utility");
                }
                else
                {
                    return false;
                }
            }
            return true;
        }
    
    
        private bool ZipLogs(string zipFileName)
        {
            try
            {

                // AppendBackslash guarantees a trailing backslash, so names like "Bellatec\\..."
                // can be appended directly.
                string commonAppData = AppendBackslash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData));
                string programFiles = AppendBackslash(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles));
                string systemDir = AppendBackslash(Environment.GetFolderPath(Environment.SpecialFolder.System));
                // Cuts at the first "system", e.g. "C:\Windows\System32\" becomes "C:\Windows\".
                // If "system" is absent (Mono's System folder is empty), the path is left as it is.
                if (systemDir.IndexOf("system", StringComparison.InvariantCultureIgnoreCase) >= 0)
                systemDir = systemDir.Remove(systemDir.IndexOf("system", StringComparison.InvariantCultureIgnoreCase));
                //Delete any existing file
                if (File.Exists(zipFileName))
                {
                    // Removing an existing file first means the archive is built from scratch at
                    // that path.
                    File.Delete(zipFileName);
                }

                ZipFile zip = new ZipFile(zipFileName);

                //Add these folders if user selected "Service Report" checkbox
                if(checkBoxSR.Checked)
                {
                    //Add log folder
                    string srLogDir = GetSRLogPath(commonAppData);
                    // GetSRLogPath always returns a non-empty path here, so this check passes;
                    // AddDirectory still skips the folder if it is missing.
                    if (srLogDir.Length > 0)
                    {
                        AddDirectory(zip, srLogDir);
                    }

                    //Add database folder which contains some log files
                    string srDatabaseDir = GetOldSRLogPath(commonAppData);
                    if (srDatabaseDir.Length > 0)
                    {
                        AddDirectory(zip, srDatabaseDir);
                    }
                }
                

                //Add this folder (includes SIMS log files)
                if (checkBoxUpload.Checked)
                {
                    // GetUULogPath returns an empty string when the Upload Utility is not
                    // installed or its executable is missing, and this check then skips it.
                    string sLogDir = GetUULogPath(commonAppData);
                    if (sLogDir.Length > 0)
                    {
                        AddDirectory(zip, sLogDir);
                    }
                }

                //STW logs
                if (checkBoxSTW.Checked)
                {
                    // The launchpad folder under common application data is preferred; the folder
                    // under Program Files is used only when the first one is absent.
                    string sLogDir = commonAppData + "Bellatec\\STW\\STWLaunchpadLog";
                    if ( Directory.Exists(sLogDir))
                    {
                        AddDirectory(zip, sLogDir);
                    }
                    else if ( Directory.Exists( programFiles + "\\STW\\STW\\logfiles"))
                    {
                        //catch the case where the vendor dir does not exist, but STW->Logfiles dir does (may happen for uninstalled applications)
                        AddDirectory(zip, programFiles + "\\STW\\STW\\logfiles");

                    }
                }

                //TA (Technical Analysis)
                if (checkBoxTA.Checked)
                {
                    // No existence check is needed here because AddDirectory skips missing
                    // folders.
                    AddDirectory(zip, commonAppData + "\\Bellatec\\TA\\log");
                }

                //CBT (Component Based Troubleshooting)
                if (checkBoxCBT.Checked)
                {
                    AddDirectory(zip, commonAppData + "\\Bellatec\\CBT\\Log");
                }

                //Installation logs (master installer and the product installers)
                if (checkBoxInstall.Checked)
                {
                    AddDirectory(zip, commonAppData + "Bellatec\\Installer");
                }
                
                // Nothing reaches disk until Save runs after all selected folders are queued; an
                // exception here is caught below, reported, and gives false.
                zip.Save();
                return true;
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
                return false;
            }
        }

        /// <summary>
        /// Example: "C:\ProgramData" becomes "C:\ProgramData\" and "C:\" is unchanged. The replace
        /// step also collapses any doubled backslash elsewhere, including a leading pair.
        /// </summary>
        private static string AppendBackslash(string folder)
        {
            if (!folder.EndsWith("\\"))
            {
                folder += "\\";
            }
            //remove double backslashes
            folder = folder.Replace("\\\\", "\\");
            return folder;
        }

        /// <summary>
        /// A missing folder is not an error and returns true. The callers in ZipLogs ignore the
        /// result, so one failing folder is reported but does not stop the others.
        /// </summary>
        private bool AddDirectory(ZipFile zip, string path)
        {
            try
            {
                if (Directory.Exists(path))
                {
                    zip.AddDirectory(path);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Same pattern as AddDirectory but for a single file: a missing file returns true and an
        /// exception is shown and returns false.
        /// </summary>
        private bool AddFile(ZipFile zip, string path)
        {
            try
            {
                if (File.Exists(path))
                {
                    zip.AddFile(path);
                }
            }
            catch (Exception e)
            {
                MessageBox.Show(e.Message);
                return false;
            }
            return true;
        }

        /// <summary>
        /// The base path must already end with a backslash, as AppendBackslash ensures, or the
        /// folder name would be joined without a separator.
        /// </summary>
        private string GetSRLogPath(string sCommonAppDataPath)
        {
            string srLogFile;
            srLogFile = sCommonAppDataPath + "Bellatec\\Service Report\\Log";

            return srLogFile;
        }

     
        private string GetOldSRLogPath(string sCommonAppDataPath)
        {
            string oldSRLogFile;
            oldSRLogFile = sCommonAppDataPath + "Bellatec\\Service Report\\Database";

            return oldSRLogFile;

        }

        /// <summary>
        /// Returns an empty string when the HKLM key, its Location value or the executable is
        /// missing. Otherwise the executable's version picks the folder: 2007.1 gives the install
        /// folder plus "\\Logs", while 2007.2 or 2008.0 gives the Logs folder under common
        /// application data.
        /// </summary>
        private string GetUULogPath(string sCommonAppDataPath)
        {
            string logDir;
            string uuDir = String.Empty;
            RegistryKey hkey;
            RegistryKey rk = Registry.LocalMachine;

            hkey = rk.OpenSubKey("SOFTWARE\\Bellatec Inc.\\SIMS DBS Upload Utility");
            if (hkey == null)
            {
                //key does not exist, software is not installed
                return String.Empty;
            }

            //read from registry key
            uuDir = hkey.GetValue("Location", String.Empty).ToString();
            // GetValue falls back to an empty string when the value is absent, and ToString turns
            // a non-string value into text before this length check.
            if (uuDir.Length == 0)
            {
                return String.Empty;
            }

            if (File.Exists(uuDir + "\\STWTODBS.exe"))
            {
                FileVersionInfo fileVersionInfo = FileVersionInfo.GetVersionInfo(uuDir + "\\STWTODBS.exe");
                //logging location changed in v2007.2 to [CommonAppPath]\Logs
                if ((fileVersionInfo.FileMajorPart > 2007)
                    || ((fileVersionInfo.FileMajorPart == 2007)
                     &&(fileVersionInfo.FileMinorPart >= 2)))
                {
                    //logging file going to [CommonAppPath]\...\SIMS DBS Upload Utility\Logs
                    logDir = sCommonAppDataPath + "Bellatec\\SIMS DBS Upload Utility\\Logs";
                }
                else
                {
                    logDir = uuDir + "\\Logs";
                }
            }
            else
            {
                //file does not exist
                return String.Empty;
            }

            return logDir;
        }
    }
}
