/*
 * Holds one selectable log set: a display name, the folder to watch and the file pattern to match.
 * All three are fixed at construction and read-only afterwards.
 */
namespace LogViewer
{
    public class LogSet
    {
        private string displayName;
        private string logPath;
        private string fileFilter;

        public LogSet(string strDisplayName, string strLogPath, string strFileFilter)
        {
            this.displayName = strDisplayName;
            this.logPath = strLogPath;
            this.fileFilter = strFileFilter;
        }

        public string DisplayName
        {
            get { return this.displayName; }
        }

        public string LogPath
        {
            get { return this.logPath; }
        }

        public string FileFilter
        {
            get { return this.fileFilter; }
        }

        /// <summary>
        /// Combines all three values; the combo box shows DisplayName instead, because its
        /// DisplayMember is set.
        /// </summary>
        public override string ToString()
        {
            return this.DisplayName + " - " + this.LogPath + " - " + this.FileFilter;
        }
    }
}
