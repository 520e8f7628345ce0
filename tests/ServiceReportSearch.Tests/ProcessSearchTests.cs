/*
 * Runs ProcessSearch.bgWorker_DoWork on a BackgroundWorker over a temporary tree of report files
 * and checks which file names come back. NewTree builds the tree, and Criteria gives criteria that
 * exclude everything but STW files by type and nothing by date or field. The test narrows one
 * field at a time on that same object, and Search waits for the final progress report and returns
 * the matched names sorted.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Linq;
using System.Threading;
using Bellatec.ServiceReportSearch;
using Xunit;

namespace ServiceReportSearch.Tests
{
    public class ProcessSearchTests
    {
        static string NewTree()
        {
            // A new folder per call, named with a GUID in its 'N' form (no hyphens), so trees from
            // different calls never collide.
            string root = Path.Combine(Path.GetTempPath(), "srsearch_" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(root, "sub"));
            File.WriteAllText(Path.Combine(root, "a.stw"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-1234</WORKORDER><CUSTOMER>Acme</CUSTOMER></REPHEADER></STWSERVICEREPORT>");
            File.WriteAllText(Path.Combine(root, "sub", "b.stw"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-9999</WORKORDER><CUSTOMER>Acme</CUSTOMER></REPHEADER></STWSERVICEREPORT>");
            File.WriteAllText(Path.Combine(root, "sub", "c.xml"), "<STWSERVICEREPORT><REPHEADER><WORKORDER>WO-1234</WORKORDER></REPHEADER></STWSERVICEREPORT>");
            // This file is not XML, yet the results still arrive, so the search passes over such a
            // file.
            File.WriteAllText(Path.Combine(root, "broken.stw"), "not xml");
            return root;
        }

        internal static SearchCriteria Criteria(string path)
        {
            return new SearchCriteria
            {
                Path = path, StartDate = DateTime.MinValue, EndDate = DateTime.MaxValue,
                DealerCode = "", WorkOrder = "", EmployeeId = "", SerialNumber = "", Model = "", Customer = "", EquipmentLocation = "",
                FileTypeSTW = true, FileTypeXML = false
            };
        }

        // Runs the search as the search window does: ProcessSearch.bgWorker_DoWork on a BackgroundWorker,
        // the results arriving with the 100 % progress report.
        static string[] Search(SearchCriteria criteria)
        {
            var worker = new BackgroundWorker { WorkerReportsProgress = true, WorkerSupportsCancellation = true };
            var search = new ProcessSearch();
            ArrayList final = null;
            worker.DoWork += search.bgWorker_DoWork;
            // final stays null until the 100 % report arrives, and its list is copied into a new
            // ArrayList before the test reads it.
            worker.ProgressChanged += (s, e) => { if (e.ProgressPercentage == 100) final = new ArrayList((ArrayList)e.UserState); };
            worker.RunWorkerAsync(criteria);
            Assert.True(SpinWait.SpinUntil(() => final != null, 30000));
            // Sorted by name so the check does not depend on the order in which the tree is
            // walked.
            return final.Cast<SearchResult>().Select(r => r.FileName).OrderBy(n => n).ToArray();
        }

        [Fact]
        public void FindsTheReportsWhoseHeaderMatchesInTheWholeTree()
        {
            var criteria = Criteria(NewTree());
            // Matching works on any part of the value and ignores case: "wo-12" finds WO-1234 in
            // a.stw, while c.xml is left out because XML files are off.
            criteria.WorkOrder = "wo-12";
            Assert.Equal(new[] { "a.stw" }, Search(criteria));

            criteria.WorkOrder = "";
            criteria.Customer = "ACME";
            // b.stw lies in sub, so the whole tree is searched, not only the top folder.
            Assert.Equal(new[] { "a.stw", "b.stw" }, Search(criteria));

            // The field's tag name is not its value.
            criteria.Customer = "CUSTOMER";
            Assert.Empty(Search(criteria));

            // With XML on, "1234" finds a.stw and sub/c.xml but not b.stw, whose work order is
            // WO-9999.
            criteria.FileTypeXML = true;
            criteria.Customer = "";
            criteria.WorkOrder = "1234";
            Assert.Equal(new[] { "a.stw", "c.xml" }, Search(criteria));
        }
    }
}
