// Stand-in for kernel32.dll GetDiskFreeSpace (Windows only; no kernel32 under Mono): the free and
// total space of the drive that holds the root path, read through DriveInfo and counted in clusters
// of 8 sectors of 512 bytes (4096 bytes).
using System;
using System.IO;

namespace Kernel32
{
    public static class DiskSpace
    {
        private const uint SectorsPerCluster = 8;
        private const uint BytesPerSector = 512;

        public static bool GetDiskFreeSpace(string lpRootPathName, out uint lpSectorsPerCluster, out uint lpBytesPerSector,
            out uint lpNumberOfFreeClusters, out uint lpTotalNumberOfClusters)
        {
            lpSectorsPerCluster = SectorsPerCluster;
            lpBytesPerSector = BytesPerSector;
            long cluster = SectorsPerCluster * BytesPerSector;
            try
            {
                DriveInfo drive = new DriveInfo(lpRootPathName);
                lpNumberOfFreeClusters = (uint)Math.Min(uint.MaxValue, drive.AvailableFreeSpace / cluster);
                lpTotalNumberOfClusters = (uint)Math.Min(uint.MaxValue, drive.TotalSize / cluster);
                return true;
            }
            catch (Exception)
            {
                lpNumberOfFreeClusters = 0;
                lpTotalNumberOfClusters = 0;
                return false;
            }
        }
    }
}
