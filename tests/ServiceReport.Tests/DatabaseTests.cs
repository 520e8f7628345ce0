using System;
using System.IO;
using System.Linq;
using Bellatec.ServiceReport.Data;
using Xunit;

namespace ServiceReport.Tests
{
    /// <summary>The report database (SQLite in place of ServiceReport.mdb).</summary>
    public class DatabaseTests
    {
        /// <summary>
        /// Made whole or not at all: opening a database that is not there leaves no empty file behind, and
        /// a creation is built aside and moved into place.
        /// </summary>
        [Fact]
        public void ReportDatabase_IsCreatedWholeAndNeverOpenedEmpty()
        {
            string dir = Path.Combine(Path.GetTempPath(), "sr-db-" + Guid.NewGuid().ToString("N"));
            string db = Path.Combine(dir, "ServiceReport.mdb");
            Directory.CreateDirectory(dir);
            try
            {
                Assert.ThrowsAny<Exception>(() => new DataAccess(db, "SELECT * FROM WorkOrder", ""));
                Assert.False(File.Exists(db));
                DataAccess.CreateDatabase(db);
                Assert.Equal(new[] { "ServiceReport.mdb" }, Directory.GetFiles(dir).Select(Path.GetFileName).ToArray());
                new DataAccess(db, "SELECT * FROM WorkOrder", "").Retrieve();
            }
            finally
            {
                Directory.Delete(dir, true);
            }
        }
    }
}
