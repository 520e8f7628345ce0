/*
 * Drives the CBT business layer from a console through Job. Job runs each step and prints its name
 * with either the result or the exception's type and message, and it logs every failure instead of
 * stopping. Settings are loaded before any mode manager is requested. One manager from
 * CBTModeFactory serves most page steps, while some steps ask the factory again. The last two jobs
 * switch the stored data preference to network, exercise a manager obtained after that write, and
 * then write back the settings read beforehand.
 */
using System;
using System.Collections.Generic;
using Bellatec.CBT.BusinessLayer;
using Bellatec.CBT.Common;
using Bellatec.CBT.DataLayer;
using Bellatec.CBT.ExceptionManagement;

namespace Bellatec.CBT.Example
{
    /// <summary>
    /// Calls the CBT business layer's jobs in the order the CBT program does: start-up (settings,
    /// CBT data from the disc), then the pages it navigates to. Usage: CBTExample [SNP] [ET code].
    /// Errors (e.g. the disc of prefix DEF not inserted) are shown and written to the monthly CBT log.
    /// </summary>
    internal static class Program
    {
        private static void Main(string[] args)
        {
            // With no arguments the SNP ABC01234 and code 0110-03 are used; a code can only be
            // given after an SNP.
            string snp = args.Length > 0 ? args[0] : "ABC01234";
            string code = args.Length > 1 ? args[1] : "0110-03";
            SettingsManager settings = new SettingsManager();

            Job("Purge old logs", () => { CBTCommon.PurgeOlderLogFiles(); return "done"; });
            Job("Load settings", () => { settings.LoadCommonSettings(); return CBTCommon.GetCurrentExecutionMode(); });
            Job("SIS web address", () => CBTCommon.GetSISWebURL());
            Job("Unpack CBT data", () => { new CBTDataExeManager().ExpandCBTDataExe(false); return CBTCommon.GetSISDVDAppFilesUNCPath() + @"\cbt\cbtdata"; });

            CBTModeManager manager = CBTModeFactory.GetModeManager();
            Job("Mode manager", () => manager.GetType().Name);
            Job("Home page", () => manager.GetCBTHomePagePath());
            Job("SNP " + snp, () => manager.ProcessSNP(snp));
            Job("SNP XYZ (split)", () => CBTModeFactory.GetModeManager().ProcessSNP("XYZ"));
            Job("SNP DEF (disc not inserted)", () => CBTModeFactory.GetModeManager().ProcessSNP("DEF"));
            // The first three characters of the SNP go to the link. An SNP shorter than three
            // characters makes Substring throw, which Job reports like any other failure.
            Job("Data-synopsis link", () => manager.ProcessCBTLink("DS1001", snp.Substring(0, 3), "index.html"));
            Job("SIS link", () => string.Join(" ", manager.ProcessSISLink("http://localhost/sisweb/sisweb/techdoc/techdoc_print_page.jsp")));

            // These properties are set before the ET integration call and stay set for every job
            // after it.
            CBTProperties.IsCATETIntegration = true;
            CBTProperties.ETSNPrefix = snp;
            CBTProperties.ETCode = code;
            Job("ET integration " + snp + " " + code, () => Show(CBTModeFactory.GetModeManager().ProcessCATETIntegration(snp, code)));
            Job("Help page", () => manager.GetHelpPage());

            Job("Save ET instance settings", () =>
            {
                Dictionary<CBTSettings, string> et = new Dictionary<CBTSettings, string>();
                et[CBTSettings.ETInstalLocation] = "/opt/ET";
                et[CBTSettings.ETFDLocation] = string.Empty;
                settings.WriteETInstanceSettings(et);
                return "saved";
            });
            // saved is read outside any Job, so a failure here ends Main. The network job works on
            // a copy, so the later restore writes the values as read.
            Dictionary<CBTSettings, string> saved = CBTDAO.GetSettings();
            Job("Save settings: network mode", () =>
            {
                Dictionary<CBTSettings, string> network = new Dictionary<CBTSettings, string>(saved);
                network[CBTSettings.GlobalDataPref] = CBTMode.network.ToString();
                settings.WriteCommonSettings(network);
                CBTModeManager networkManager = CBTModeFactory.GetModeManager();
                return networkManager.GetType().Name + ": " + networkManager.ProcessSNP(snp) + " | "
                    + string.Join(" ", networkManager.ProcessSISLink("http://localhost/sisweb/sisweb/techdoc/techdoc_print_page.jsp"));
            });
            // The job name indexes saved before Job runs, so a missing GlobalDataPref key throws
            // outside Job's catch.
            Job("Save settings: back to " + saved[CBTSettings.GlobalDataPref], () => { settings.WriteCommonSettings(saved); return CBTCommon.GetCurrentExecutionMode(); });
        }

        private static void Job(string name, Func<object> job)
        {
            try
            {
                Console.WriteLine(name + ": " + job());
            }
            catch (Exception ex)
            {
                Console.WriteLine(name + ": " + ex.GetType().Name + ": " + ex.Message);
                // Exception.Data is never null, so the lookup is always safe to make; only
                // exceptions carrying DVDNotFoundExceptionData under that key get the extra line.
                DVDNotFoundExceptionData data = ex.Data[CBTConstants.DVDNotFoundExceptionData] as DVDNotFoundExceptionData;
                if (data != null)
                {
                    // Newlines in the formatted message become spaces, so each failure's details
                    // stay on one indented line.
                    Console.WriteLine("  " + string.Format(CBTMessages.DVDNotFound, data.DVDLabelDesc, string.Join(", ", data.SISDataLocations))
                        .Replace("\n", " ") + " (tag " + data.TagFileName + ", page " + data.DVDRelativePath + ", code page " + data.CodePage + ")");
                }
                // Every caught failure is logged after its console lines are written.
                new ExceptionLogger().LogException(ex);
            }
        }

        /// <summary>
        /// Joins each pair as Key=Value with comma separators, so two links give A=x, B=y and an
        /// empty dictionary gives an empty string.
        /// </summary>
        private static string Show(Dictionary<ETCBTNavigData, string> links)
        {
            List<string> parts = new List<string>();
            foreach (KeyValuePair<ETCBTNavigData, string> link in links)
            {
                parts.Add(link.Key + "=" + link.Value);
            }
            return string.Join(", ", parts);
        }
    }
}
