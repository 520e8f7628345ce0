// Shim for the older DotNetZip namespace Ionic.Utils.Zip: the class under its old name over the
// DotNetZip 1.16.0 package's Ionic.Zip.ZipFile (AddFile, Save and Dispose come from there).
namespace Ionic.Utils.Zip
{
    public class ZipFile : Ionic.Zip.ZipFile
    {
        /// <summary>A zip archive to be saved under that name (read first if it exists).</summary>
        public ZipFile(string zipFileName) : base(zipFileName) { }
    }
}
