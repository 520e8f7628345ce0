/*
 * Tests run the CBT business layer's settings, mode managers, archive expansion and logging
 * against the settings files and data under the machine's common application data folder.
 * CBTProperties is static, so the constructor reloads the common settings and clears the ET
 * integration fields before each test, and tests that write a settings file restore its saved text
 * in a finally block. CBTModeFactory.GetModeManager is called after CurrentExecutionMode is set,
 * and its result follows that mode. Returned paths pass through Local before they are compared
 * with the expected paths.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using Bellatec.CBT.BusinessLayer;
using Bellatec.CBT.Common;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.ExceptionManagement;
using Xunit;

// The jobs share CBTProperties (static) and the machine's settings files: run one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace CBT.Tests
{
    /// <summary>The CBT business layer's jobs, called as the CBT program calls them, on the data stubs/setup.sh leaves.</summary>
    public class CBTJobsTests
    {
        /// <summary>
        /// Every expected path is built from this folder, so the assertions hold wherever the
        /// platform puts common application data.
        /// </summary>
        private static readonly string CommonData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
        /// <summary>
        /// LoadSettings_FillsPropertiesFromBothFiles expects both the DVD and the network app files
        /// paths to be this one folder.
        /// </summary>
        private static readonly string AppFiles = CommonData + "/Bellatec/appfiles";
        private static readonly string Disc = CommonData + "/Bellatec/SIS/DVD";
        private static readonly string STWSettingsFile = CommonData + "/Bellatec/STW/STWSettings.xml";
        private static readonly string CBTSettingsFile = CommonData + "/Bellatec/CBT/CBTSettings.xml";

        /// <summary>
        /// xUnit builds a new instance for each test, so this runs before each one. It undoes what
        /// earlier tests left in the static properties, such as network mode or ET integration
        /// turned on. Reloading the settings puts CurrentExecutionMode back to dvd.
        /// </summary>
        public CBTJobsTests()
        {
            new SettingsManager().LoadCommonSettings();
            CBTProperties.IsCATETIntegration = false;
            CBTProperties.ETCode = string.Empty;
        }

        /// <summary>
        /// Converts backslashes to slashes so returned paths can be compared with the slash-built
        /// constants. For example, "a\b" becomes "a/b". Code page values are not passed through
        /// here, so they keep "codes\110-3.html".
        /// </summary>
        private static string Local(string path)
        {
            return path.Replace('\\', '/');
        }

        [Fact]
        public void LoadSettings_FillsPropertiesFromBothFiles()
        {
            Assert.Equal(CBTMode.dvd, CBTProperties.CurrentExecutionMode);
            Assert.Equal(AppFiles, CBTProperties.SISDVDAppFilesUNCPath);
            Assert.Equal(AppFiles, CBTProperties.SISNetworkAppFilesUNCPath);
            Assert.Equal(CommonData + "/Bellatec/SIS/Network", CBTProperties.CBTNetworkDataUNCPath);
            Assert.NotEqual(string.Empty, CBTProperties.CBTWebURL);
            Assert.NotEqual(string.Empty, CBTProperties.SISNetworkURL);
        }

        [Fact]
        public void SaveSettings_WritesModeAndETInstanceAndAppliesThem()
        {
            // Both files are read before anything is written, so the finally block can put them
            // back for the tests that follow.
            string stw = File.ReadAllText(STWSettingsFile), cbt = File.ReadAllText(CBTSettingsFile);
            try
            {
                SettingsManager settings = new SettingsManager();
                Dictionary<CBTSettings, string> dict = CBTDAO.GetSettings();
                dict[CBTSettings.GlobalDataPref] = CBTMode.network.ToString();
                // The mode is asserted right after the write with no reload, so
                // WriteCommonSettings also applies the mode it writes.
                settings.WriteCommonSettings(dict);
                Assert.Equal(CBTMode.network, CBTProperties.CurrentExecutionMode);
                settings.WriteETInstanceSettings(new Dictionary<CBTSettings, string> { { CBTSettings.ETInstalLocation, "/opt/ET" }, { CBTSettings.ETFDLocation, "/media/fd" } });

                // Clearing the mode to none first shows that network comes back from the file and
                // was not just left in the static property.
                CBTProperties.CurrentExecutionMode = CBTMode.none;
                settings.LoadCommonSettings();
                Assert.Equal(CBTMode.network, CBTProperties.CurrentExecutionMode);
                Assert.Equal("/opt/ET", CBTDAO.GetSettings()[CBTSettings.ETInstalLocation]);
            }
            finally
            {
                File.WriteAllText(STWSettingsFile, stw);
                File.WriteAllText(CBTSettingsFile, cbt);
            }
        }

        [Fact]
        public void LoadSettings_SISWebAddressIsTheOneSTWSettingsHolds()
        {
            string stw = File.ReadAllText(STWSettingsFile);
            try
            {
                // A new GUID each run means a match can only come from this write, not from an
                // earlier value.
                string url = "https://sis-" + Guid.NewGuid().ToString("N") + ".example";
                // Only the value of the SISWebPath attribute is replaced. The pattern [^"]* stops
                // at its closing quote, so the rest of the file is kept.
                File.WriteAllText(STWSettingsFile, Regex.Replace(stw, "key=\"SISWebPath\" value=\"[^\"]*\"", "key=\"SISWebPath\" value=\"" + url + "\""));
                new SettingsManager().LoadCommonSettings();
                Assert.Equal(url, CBTCommon.GetSISWebURL());
            }
            finally
            {
                File.WriteAllText(STWSettingsFile, stw);
            }
        }

        [Fact]
        public void ModeManager_FollowsExecutionMode()
        {
            // The constructor loaded dvd mode, so the factory gives the DVD manager until the mode
            // is changed.
            Assert.Equal("DVDManager", CBTModeFactory.GetModeManager().GetType().Name);
            CBTProperties.CurrentExecutionMode = CBTMode.network;
            CBTModeManager network = CBTModeFactory.GetModeManager();
            Assert.Equal("NetworkManager", network.GetType().Name);
            // In network mode the dataset page is found under the network data path, inside the
            // SISDVD01 folder.
            Assert.Equal(CBTProperties.CBTNetworkDataUNCPath + "/SISDVD01/cbt/datasets/DS1001/index.html?CBTEXE=Y", Local(network.ProcessSNP("ABC")));
        }

        [Fact]
        public void HomePage_IsPickListIndexUnderAppFiles()
        {
            Assert.Equal(AppFiles + "/cbt/cbtdata/picklist/index.html?CBTEXE=Y", Local(CBTModeFactory.GetModeManager().GetCBTHomePagePath()));
        }

        [Fact]
        public void ProcessSNP_PrefixSerialSplitUncoveredAndEmpty()
        {
            CBTModeManager manager = CBTModeFactory.GetModeManager();
            // "ABC" and "ABC01234" give the same DS1001 page. "XYZ" alone gives its pick-list
            // page, "XYZ60000" gives DS2002, "QQQ" throws CBTMsgException, and null gives the home
            // page.
            string page = Disc + "/cbt/datasets/DS1001/index.html?CBTEXE=Y";
            Assert.Equal(page, Local(manager.ProcessSNP("ABC")));
            Assert.Equal(page, Local(manager.ProcessSNP("ABC01234")));
            Assert.Equal(AppFiles + "/cbt/cbtdata/picklist/TRUCK-XYZ.html?CBTEXE=Y", Local(manager.ProcessSNP("XYZ")));
            Assert.Equal(Disc + "/cbt/datasets/DS2002/index.html?CBTEXE=Y", Local(CBTModeFactory.GetModeManager().ProcessSNP("XYZ60000")));
            Assert.Throws<CBTMsgException>(() => manager.ProcessSNP("QQQ"));
            Assert.Equal(manager.GetCBTHomePagePath(), manager.ProcessSNP(null));
        }

        [Fact]
        public void ProcessSNP_DiscNotInserted_ThrowsWithDetails()
        {
            // With ET integration on, DEF's dataset DS3001 sits on a disc that is not inserted.
            // The exception's data carries the disc label, tag file, search locations, relative
            // page and code page. Here code "0110-03" gives "codes\110-3.html".
            CBTProperties.IsCATETIntegration = true;
            CBTProperties.ETCode = "0110-03";
            DVDNotFoundException ex = Assert.Throws<DVDNotFoundException>(() => CBTModeFactory.GetModeManager().ProcessSNP("DEF"));
            DVDNotFoundExceptionData data = (DVDNotFoundExceptionData)ex.Data[CBTConstants.DVDNotFoundExceptionData];
            Assert.Equal("SISDVD02-105", data.DVDLabelDesc);
            Assert.Equal("SISDVD02105.tag", data.TagFileName);
            Assert.Equal(new[] { Disc }, data.SISDataLocations);
            Assert.Equal("cbt/datasets/DS3001/index.html?CBTEXE=Y", Local(data.DVDRelativePath));
            Assert.Equal("codes\\110-3.html", data.CodePage);

            // A code page link on a dataset page, the dataset named by the page: its code page goes with the exception.
            ex = Assert.Throws<DVDNotFoundException>(() => CBTModeFactory.GetModeManager().ProcessCATETIntegrationForDS("DEF", "DS3001", "0110-03"));
            Assert.Equal("codes\\110-3.html", ((DVDNotFoundExceptionData)ex.Data[CBTConstants.DVDNotFoundExceptionData]).CodePage);
        }

        [Fact]
        public void ProcessCBTLink_DatasetOrHome()
        {
            CBTModeManager manager = CBTModeFactory.GetModeManager();
            // A serial prefix leads to the dataset's page, while an empty prefix falls back to the
            // home page.
            Assert.Equal(Disc + "/cbt/datasets/DS2001/index.html?CBTEXE=Y", Local(manager.ProcessCBTLink("DS2001", "XYZ", "overview.html")));
            Assert.Equal(manager.GetCBTHomePagePath(), manager.ProcessCBTLink("DS2001", "", "overview.html"));
        }

        [Fact]
        public void ProcessSISLink_DiscGivesSisExeAndUrlArgument_NetworkGivesUrl()
        {
            // In disc mode the result is sis.exe plus an argument that holds only the URL's path
            // after " /SIS_URL=". In network mode it is one entry: the network URL joined with
            // that path.
            List<string> disc = CBTModeFactory.GetModeManager().ProcessSISLink("http://localhost/sisweb/sisweb/techdoc/page.jsp");
            Assert.Equal(new[] { CommonData + "/Bellatec/SIS/bin/sis.exe", " /SIS_URL=/sisweb/sisweb/techdoc/page.jsp" }, disc);
            CBTProperties.CurrentExecutionMode = CBTMode.network;
            List<string> network = CBTModeFactory.GetModeManager().ProcessSISLink("http://localhost/sisweb/sisweb/techdoc/page.jsp");
            Assert.Equal(new[] { CBTProperties.SISNetworkURL + "/sisweb/sisweb/techdoc/page.jsp" }, network);
        }

        [Fact]
        public void ETIntegration_SynopsisAndCodePage_SplitGetsSynopsisOnly()
        {
            CBTProperties.IsCATETIntegration = true;
            CBTProperties.ETCode = "0110-03";
            // An ET link gives the dataset page and the code page. For the split prefix XYZ it
            // gives the pick-list page with &CATET=Y added and no code page. An unknown code for
            // DS2001 throws.
            Dictionary<ETCBTNavigData, string> links = CBTModeFactory.GetModeManager().ProcessCATETIntegration("ABC01234", "0110-03");
            Assert.Equal(Disc + "/cbt/datasets/DS1001/index.html?CBTEXE=Y", Local(links[ETCBTNavigData.NavigPath]));
            Assert.Equal("codes\\110-3.html", links[ETCBTNavigData.CodePage]);

            Dictionary<ETCBTNavigData, string> split = CBTModeFactory.GetModeManager().ProcessCATETIntegration("XYZ", "0110-03");
            Assert.EndsWith("TRUCK-XYZ.html?CBTEXE=Y&CATET=Y", split[ETCBTNavigData.NavigPath]);
            Assert.False(split.ContainsKey(ETCBTNavigData.CodePage));

            Assert.Throws<CBTMsgException>(() => CBTModeFactory.GetModeManager().ProcessCATETIntegrationForDS("XYZ", "DS2001", "0999-01"));
        }

        [Fact]
        public void HelpPage_IsInUnpackedCBTData()
        {
            Assert.Equal(AppFiles + "/cbt/cbtdata/help/CBT.htm", Local(CBTModeFactory.GetModeManager().GetHelpPage()));
        }

        [Fact]
        public void ExpandCBTData_RunsArchiveAndDeletesIt_RefusesWithoutSpace()
        {
            // A new temporary app files tree holds an old file, the archive copied from the test's
            // working folder, and a cbtdata.ini with its [spacereq] section.
            string appFiles = Path.Combine(Path.GetTempPath(), "cbt-appfiles-" + Guid.NewGuid().ToString("N"));
            string cbt = Path.Combine(appFiles, "cbt");
            Directory.CreateDirectory(Path.Combine(cbt, "cbtdata"));
            File.WriteAllText(Path.Combine(cbt, "cbtdata", "old.txt"), "old");
            File.Copy("cbtdata.exe", Path.Combine(cbt, "cbtdata.exe"));
            File.WriteAllText(Path.Combine(cbt, "cbtdata.ini"), "[spacereq]\n4096=1\n");
            // This points the DVD app files path at the temporary tree. The next test's
            // constructor reloads the real value.
            CBTProperties.SISDVDAppFilesUNCPath = appFiles;
            try
            {
                // Expansion replaces the contents of cbtdata, so old.txt is gone, and then deletes
                // the archive.
                new CBTDataExeManager().ExpandCBTDataExe(false);
                Assert.True(File.Exists(Path.Combine(cbt, "cbtdata", "help", "CBT.htm")));
                Assert.False(File.Exists(Path.Combine(cbt, "cbtdata", "old.txt")));
                Assert.False(File.Exists(Path.Combine(cbt, "cbtdata.exe")));

                // The first run deleted the archive, so it is copied again. The space value is set
                // to long.MaxValue, which no disk can meet, so expansion is refused with
                // InsufficientSpaceForExp.
                File.Copy("cbtdata.exe", Path.Combine(cbt, "cbtdata.exe"));
                File.WriteAllText(Path.Combine(cbt, "cbtdata.ini"), "[spacereq]\n4096=" + long.MaxValue + "\n");
                CBTMsgException ex = Assert.Throws<CBTMsgException>(() => new CBTDataExeManager().ExpandCBTDataExe(false));
                Assert.Equal(CBTMessages.InsufficientSpaceForExp, ex.Message);
            }
            finally
            {
                Directory.Delete(appFiles, true);
            }
        }

        [Fact]
        public void PurgeOlderLogs_DeletesOldMonthlyLogsOnly()
        {
            // The log folder comes from the registry value. A log named for a date two years back
            // must be purged, while a file outside the log naming is kept.
            string folder = CBTCommon.GetRegistryValue(CBTConstants.CBTLoggingRegistryPath, CBTConstants.Log_Location);
            string oldLog = Path.Combine(folder, CBTCommon.GetLogFileNameForTheDate(DateTime.Now.AddYears(-2)));
            string other = Path.Combine(folder, "notes-" + Guid.NewGuid().ToString("N") + ".txt");
            File.WriteAllText(oldLog, "old");
            File.WriteAllText(other, "kept");
            try
            {
                CBTCommon.PurgeOlderLogFiles();
                Assert.False(File.Exists(oldLog));
                Assert.True(File.Exists(other));
            }
            finally
            {
                // File.Delete does not throw for a missing file, so this cleanup works whether or
                // not the purge removed the old log.
                File.Delete(oldLog);
                File.Delete(other);
            }
        }

        [Fact]
        public void LogException_AppendsToMonthlyLogThatPurgeKeeps()
        {
            // The unique marker must still be in the current month's log after a purge, so the
            // purge keeps recent logs.
            string marker = "cbt-test " + Guid.NewGuid();
            new ExceptionLogger().LogException(new CBTMsgException(marker));
            CBTCommon.PurgeOlderLogFiles();
            string log = Path.Combine(CBTCommon.GetRegistryValue(CBTConstants.CBTLoggingRegistryPath, CBTConstants.Log_Location), CBTCommon.GetLogFileNameForTheDate(DateTime.Now));
            Assert.Contains(marker, File.ReadAllText(log));
        }
    }
}
