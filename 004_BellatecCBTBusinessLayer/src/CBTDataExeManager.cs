/*
 * Expands the CBT data archive that sits beside the SIS DVD application files. This happens only
 * when running from disc or when a mode change is requested. It removes any earlier cbtdata
 * folder, checks the drive has room, runs cbtdata.exe from the cbt folder, waits for it and then
 * deletes the exe. A recursive helper first clears file attributes so that the recursive folder
 * delete is not blocked by read-only files. When the exe and ini are not both present, it reports
 * the missing file only if the cbtdata folder is also gone. If the folder still exists, it returns
 * without doing anything.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.Runtime.InteropServices;
using Bellatec.CBT.Common;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.ExceptionManagement;
using static Kernel32.DiskSpace;

namespace Bellatec.CBT.BusinessLayer
{
    public class CBTDataExeManager
    {
        public void ExpandCBTDataExe(bool blnModeChangeRequest)
        {
            CBTMode currMode = CBTCommon.GetCurrentExecutionMode();
            //CBT data will need to be expanded:
            //1. When launched from the DVD
            //2. When the admin wants to change from network to DVD
            if ((currMode == CBTMode.dvd) || blnModeChangeRequest)
            {
                string strAppFilesPath;
                string strCBTFolderPath;
                string strCBTDataExePath;
                string strCBTDataIniPath;

                // All paths sit under the app files path plus \cbt, so the exe, the ini and the
                // extracted cbtdata folder are side by side; for example, G:\app-files gives
                // G:\app-files\cbt\cbtdata.exe.
                strAppFilesPath = CBTCommon.GetSISDVDAppFilesUNCPath() + "\\" + "cbt";

                strCBTDataExePath = strAppFilesPath + "\\" + "cbtdata.exe";
                strCBTDataIniPath = strAppFilesPath + "\\" + "cbtdata.ini";

                strCBTFolderPath = strAppFilesPath + "\\" + "cbtdata";

                bool blnCBTDataExeExists = File.Exists(strCBTDataExePath);
                bool blnCBTDataIniExists = File.Exists(strCBTDataIniPath);
                bool blnCBTFolderExists = Directory.Exists(strCBTFolderPath);

                // Expansion needs both the exe and the ini. The folder's presence only matters in
                // the branch below, where a folder that still exists means nothing is done.
                if (blnCBTDataExeExists && blnCBTDataIniExists)
                {
                    string strDevicePath;

                    // Remove the cbtdata folder, if exists previously.
                    if (blnCBTFolderExists)
                    {
                        // A recursive Directory.Delete fails on read-only files, so their
                        // attributes are reset to Normal first.
                        SetDirContentAttribToNormal(strCBTFolderPath);
                        Directory.Delete(strCBTFolderPath, true);
                    }

                    //Check for space requirements
                    uint unSectorsPerCluster, unBytesPerSector, unNumberOfFreeClusters, TotalNumberOfClusters;
                    long lnSpaceReqd;
                    long lnFreeSpaceAvailable;

                    // Free space is measured on the root of the drive that holds cbtdata.exe,
                    // because the data is extracted there.
                    strDevicePath = Directory.GetDirectoryRoot(strCBTDataExePath);
                    GetDiskFreeSpace(strDevicePath, out unSectorsPerCluster, out unBytesPerSector, out unNumberOfFreeClusters, out TotalNumberOfClusters);

                    // Example: 8 sectors per cluster times 512 bytes per sector gives 4096, and
                    // the data layer sizes the requirement in units of this cluster size.
                    uint unBytesPerCluster = (unSectorsPerCluster * unBytesPerSector);
                    lnSpaceReqd = CBTDAO.GetSpaceReqdForCBTData(unBytesPerCluster);
                    // Each factor is widened to long before multiplying so large drives do not
                    // wrap the uint range. For example, 2,000,000 free clusters at 4096 bytes is
                    // 8,192,000,000 bytes, well above the uint maximum of about 4.29 billion.
                    lnFreeSpaceAvailable = (long)unNumberOfFreeClusters * (long)unBytesPerSector * (long)unSectorsPerCluster;
                    // The comparison is strict, so free space exactly equal to the requirement is
                    // treated as insufficient.
                    if (lnFreeSpaceAvailable > lnSpaceReqd)
                    {
                        Process process = new Process();
                        try
                        {
                            process.StartInfo.FileName = strCBTDataExePath;
                            process.StartInfo.WorkingDirectory = CBTCommon.GetSISDVDAppFilesUNCPath() + "\\" + "cbt";
                            process.Start();
                            // Blocking until the extractor exits means the exe is no longer
                            // running when it is deleted, and the folder is complete before the
                            // method returns.
                            process.WaitForExit();
                            
                            // Delete the cbtdata.exe after extraction.
                            File.SetAttributes(strCBTDataExePath, FileAttributes.Normal);
                            // Resetting the attributes first lets a read-only copy of the exe be
                            // deleted.
                            File.Delete(strCBTDataExePath);
                        }
                        catch (Exception)
                        {
                            // Any failure in starting, waiting or deleting is reported as this
                            // single user message, and the original exception is not kept.
                            throw new CBTMsgException("CBTData expansion process failed");
                        }                        
                    }
                    else
                    {
                        throw new CBTMsgException("There is insufficient space to expand CBT data");
                    }
                }
                else if (blnCBTFolderExists == false)
                {
                    //The cbtdata directory has been deleted for some reason
                    //show msg about how to get the missing files.
                    if (blnCBTDataExeExists == false && blnCBTDataIniExists == false)
                    {
                        // When neither file exists, the message points to the SIS install or the
                        // configured path; otherwise it names the single missing file.
                        throw new CBTMsgException(string.Format("Please install SIS Library or specify correct SIS DVD Application files path in Edit Menu -> Preferences.", strAppFilesPath));
                    }
                    else if (blnCBTDataExeExists == false)
                    {
                        throw new CBTMsgException(string.Format("CBTData.exe not found. Please copy this file to {0} folder and then restart CBT.", strAppFilesPath));
                    }
                    else
                    {
                        throw new CBTMsgException(string.Format("CBTData.ini file not found. Please copy this file to {0} folder and then restart CBT.", strAppFilesPath));
                    }
                }
            }

        }

        //Ensure that this does only for the dir which were created recently. not others.
        //This is because others may have external files stored, which shdnt be touched.
        private void SetDirContentAttribToNormal(string strDirectory)
        {
            //First handle files in current directory
            string[] arrFiles = Directory.GetFiles(strDirectory);
            // Only file attributes change here; the directories themselves keep theirs.
            foreach (string file in arrFiles)
            {
                File.SetAttributes(file, FileAttributes.Normal);
            }

            //Then recursively handle sub-dirs if any..
            string[] arrSubDirs = Directory.GetDirectories(strDirectory);
            if (arrSubDirs.Length > 0)
            {
                for (int i = 0; i < arrSubDirs.Length; i++)
                {
                    // The recursion is depth-first: each subfolder's files are reset before its
                    // own subfolders are visited.
                    SetDirContentAttribToNormal(arrSubDirs[i]);
                }
            }
        }
    }
}
