// Stand-in for the COM "Microsoft Scripting Runtime" (scrrun.dll) FileSystemObject and File,
// with only the members 016 SRUpload and 015 DBSUpload call, over System.IO.
using System.IO;

namespace Scripting
{
    public class FileSystemObject
    {
        /// <summary>Like the COM GetFile: throws when the file does not exist.</summary>
        public File GetFile(string FilePath)
        {
            if (!System.IO.File.Exists(FilePath))
                throw new FileNotFoundException("File not found", FilePath);
            return new File(FilePath);
        }

        public bool FileExists(string FileSpec)
        {
            return System.IO.File.Exists(FileSpec);
        }
    }

    public class File
    {
        private readonly FileInfo info;

        public File(string path)
        {
            info = new FileInfo(path);
        }

        public string Path { get { return info.FullName; } }

        public string Name { get { return info.Name; } }
    }
}
