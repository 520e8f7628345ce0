// Shim for the older DotNetZip namespace Ionic.Utils.Zip: the class under its old name over the
// DotNetZip 1.16.0 package's Ionic.Zip.ZipFile (AddFile, Save and Dispose come from there).
namespace Ionic.Utils.Zip
{
    public class ZipFile : Ionic.Zip.ZipFile
    {
        /// <summary>A zip archive to be saved under that name (read first if it exists).</summary>
        public ZipFile(string zipFileName) : base(zipFileName) { }

        /// <summary>
        /// Adds a folder's files and subfolders under the folder's own path in the archive, as AddFile
        /// keeps a file's path (DotNetZip 1.16 would put them at the archive's root); a doubled
        /// separator in the name counts once.
        /// </summary>
        public new Ionic.Zip.ZipEntry AddDirectory(string directoryName)
        {
            string path = System.IO.Path.GetFullPath(directoryName.Replace('\\', System.IO.Path.DirectorySeparatorChar));
            return base.AddDirectory(path, path);
        }
    }
}
