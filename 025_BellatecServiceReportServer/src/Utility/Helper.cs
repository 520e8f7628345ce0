/*
 * Static helpers that get a file path's base name and format the running assembly's version for
 * display. GenerateDisplayVersion reads the product version from the executing assembly file's
 * version info, while GenerateDisplayBuildNumber reads the assembly's own version. The methods
 * share no state and can be called in any order.
 */
namespace Bellatec.ServiceReportServer.Utility
{
    using System;
    using System.Diagnostics;
    using System.Windows.Forms;
    using System.Text;
    using System.Reflection;
    using System.IO;

    /// <summary>
    /// Helper class
    /// </summary>
    public class Helper
    {
        #region Class Methods

        #region Public Methods

        /// <summary>
        /// Gets the file name (base name, withOUT extension) from a full file path
        /// </summary>
        /// <param name="fullFilePath">File path</param>
        /// <returns>File name</returns>
        public static string GetFileNameWithoutExtension(string fullFilePath)
        {
            String name = string.Empty;
            try
            {
                FileInfo fi = new FileInfo(fullFilePath);
                String fileName = fi.Name;
                String fileExtension = fi.Extension;
                // The extension's length is cut off the end of the name, so "report.txt" (10
                // chars) minus ".txt" (4) gives "report"; a name with no extension is returned
                // whole.
                name = fileName.Substring(0, fileName.Length - fileExtension.Length);
            }
            catch (Exception)
            {
            }
            // Any exception thrown while reading the path is swallowed, so the caller gets an
            // empty string.
            return name;
        }

        /// <summary>
        /// Method to generate version
        /// </summary>
        /// <returns>Version value</returns>
        public static string GenerateDisplayVersion()
        {
            StringBuilder version = new StringBuilder("", 5);
            string strVersionLetter;
            int iVersionYear = FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMajorPart;

            // A major part below 2000 is taken as a two-digit year, and 2000 is added to it.
            if (iVersionYear < 2000)
            {
                iVersionYear = iVersionYear + 2000;
            }

            string strYear = iVersionYear.ToString();
            version.Append(strYear);

            // The version info is read a second time; a minor part of 1 gives "A", and any other
            // value gives "B".
            if (System.Diagnostics.FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly().Location).ProductMinorPart == 1)
            {
                strVersionLetter = "A";
            }
            else
            {
                strVersionLetter = "B";
            }

            return version.Append(strVersionLetter).ToString();
        }

        /// <summary>
        /// Method to generate build number
        /// </summary>
        /// <returns>Build number value</returns>
        public static string GenerateDisplayBuildNumber()
        {
            var prgAssembly = Assembly.GetExecutingAssembly();
            var asmName = prgAssembly.GetName();
            // Returns all four parts: major.minor.build.revision.
            return asmName.Version.ToString();
        }
        #endregion Public Methods
        #endregion Class Methods
    }
}
