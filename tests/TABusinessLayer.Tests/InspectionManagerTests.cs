/*
 * Calls InspectionManager on known database content and checks both forms in which each lookup
 * comes: DataSet methods, whose first table Column reads one column at a time, and typed
 * collections of entity objects. Lookups take the maker, a serial prefix and a serial number, and
 * narrow from product family to segments, categories, details and parts. The last test reads the
 * log folder from the registry and looks for the entry that a failed lookup writes.
 */
using System;
using System.Data;
using System.IO;
using System.Linq;
using Bellatec.TA.BusinessLayer;
using Bellatec.TA.BusinessLayer.Collection;
using Bellatec.TA.BusinessLayer.Entity;
using Microsoft.Win32;
using Xunit;

namespace TABusinessLayer.Tests
{
    // The lookups of InspectionManager on the shipped TA database (011's TA.sql, created in the folder of
    // the install key's Database value, which the setup script writes), and the TA log.
    public class InspectionManagerTests
    {
        private const string Maker = "Bellatec Inc.";
        /// <summary>
        /// xUnit creates a new class instance for each test, so every test gets its own manager.
        /// </summary>
        private readonly InspectionManager manager = new InspectionManager();

        private static string[] Column(DataSet ds, string name)
        {
            // Each value comes back through ToString, so numeric keys are compared as text, such
            // as "3".
            return ds.Tables[0].Rows.Cast<DataRow>().Select(r => r[name].ToString()).ToArray();
        }

        [Fact]
        public void ProductFamiliesAreListedAllAndForASerialNumber()
        {
            // Sorted because the order of the full list is not what is checked.
            Assert.Equal(new[] { "Excavator", "Wheel Loader" }, Column(manager.FetchAllProductListDS(), "PRODUCT_DESC").OrderBy(s => s));
            Assert.Equal(new[] { "Excavator" }, Column(manager.FetchProductListDS(Maker, "2EX", 100), "PRODUCT_DESC"));
            // Outside every range of the prefix the family list is empty; an unknown prefix gives all families.
            Assert.Empty(Column(manager.FetchProductListDS(Maker, "2EX", 60000), "PRODUCT_DESC"));
            // ZZZ matches no prefix, so both families come back.
            Assert.Equal(2, manager.FetchProductListDS(Maker, "ZZZ", 1).Tables[0].Rows.Count);

            ProductCollection products = manager.FetchProductList(Maker, "1LW", 123);
            // Assert.Single returns the only element, which is cast here to read its name.
            Assert.Equal("Wheel Loader", ((Product)Assert.Single(products)).ProductName);
        }

        [Fact]
        public void FamilyOfASerialPrefix()
        {
            Assert.Equal("WL", manager.FetchProductFamilyForSerialNo("1LW"));
            // An unknown prefix gives null, not an empty string.
            Assert.Null(manager.FetchProductFamilyForSerialNo("ZZZ"));
        }

        [Fact]
        public void SegmentsOfGenericAndRangedProducts()
        {
            // 1LW has only the generic (no range) product row, 2EX a ranged one.
            Assert.Equal(new[] { "Daily", "PM" }, Column(manager.FetchInspectionSegmentDS(Maker, "1LW", 123), "SEGMENT_NAME"));
            InspectionSegmentCollection segments = manager.FetchInspectionSegment(Maker, "2EX", 100);
            // The ranged 2EX gives the same segment names as the generic 1LW.
            Assert.Equal(new[] { "Daily", "PM" }, segments.Cast<InspectionSegment>().Select(s => s.SegmentName));
            // Index 1 is PM, and its id is kept as a string.
            Assert.Equal("3", ((InspectionSegment)segments[1]).InspectionsID);
        }

        [Fact]
        public void AnUnknownPrefixHasNoProductAndNoSegments()
        {
            // Not the checklists of every product of the maker.
            Assert.Empty(manager.FetchInspection(Maker, "ZZZ", 1, ""));
            // The same rule holds for segments: nothing comes back for an unknown prefix.
            Assert.Empty(Column(manager.FetchInspectionSegmentDS(Maker, "ZZZ", 1), "SEGMENT_NAME"));
        }

        [Fact]
        public void CategoriesOfASegmentFollowTheUnitForPM()
        {
            // For Daily the unit argument is empty, and both categories come back.
            Assert.Equal(new[] { "Engine", "Hydraulics" }, Column(manager.FetchInspectionCategoryDS(Maker, "1LW", 123, "Daily", ""), "CATEGORY_NAME"));
            // For PM the unit chooses the category: Metric gives category number 4, while US,
            // below, gives id 3.
            Assert.Equal(new[] { "4" }, Column(manager.FetchInspectionCategoryDS(Maker, "1LW", 123, "PM", "Metric"), "CATEGORY_NO"));
            InspectionCategoryCollection categories = manager.FetchInspectionCategory(Maker, "1LW", 123, "PM", "US");
            Assert.Equal("3", ((InspectionCategory)Assert.Single(categories)).CategoryID);
        }

        [Fact]
        public void DetailsOfASegmentAndOfACategory()
        {
            // PM details are ordered by the tech tip text after its first '|' (Jet's Right/Len/Instr).
            DataSet pm = manager.FetchInspections(Maker, "1LW", 123, "PM");
            Assert.Equal(new[] { "4", "6", "5" }, Column(pm, "DETAIL_NO"));
            Assert.Equal("Every 250 Service Hours", pm.Tables[0].Rows[0]["MDL_CATEGORY_NAME"]);
            Assert.Equal(new[] { "Engine oil level", "Coolant level" },
                Column(manager.FetchInspectionDetailDS(Maker, "1LW", 123, "Daily", "Engine"), "DESCRIPTION"));
            // The typed form has one entry per DataSet row, which makes two for Daily/Engine.
            Assert.Equal(2, manager.FetchInspectionDetail(Maker, "1LW", 123, "Daily", "Engine").Count);
        }

        [Fact]
        public void PartsOfASegmentAndOfADetail()
        {
            DataSet parts = manager.FetchPartsDS(Maker, "1LW", 123, "PM", "US");
            // The parts of the PM segment for US units, each tied to its detail through
            // MDL_INSPECTION_DTL_NO.
            Assert.Equal(new[] { "1R-0750", "1R-0716" }, Column(parts, "MDL_PART_NO"));
            Assert.Equal(new[] { "4", "5" }, Column(parts, "MDL_INSPECTION_DTL_NO"));
            // A part detail is looked up by its string key alone, without the maker or serial
            // number.
            Assert.Equal(new[] { "Fuel filter" }, Column(manager.FetchPartDetailDS("8"), "MDL_PART_DESC"));
        }

        [Fact]
        public void WholeTreeOfAProduct()
        {
            // One Inspection per product, which holds its segments, their categories and the
            // details as nested collections.
            Inspection inspection = (Inspection)Assert.Single(manager.FetchInspection(Maker, "2EX", 100, "US"));
            Assert.Equal("Excavator", inspection.ProductDesc);
            // Index 1 is PM, since the segments come in the order Daily, PM.
            InspectionSegment pm = (InspectionSegment)inspection.InspectionSegmentCol[1];
            InspectionCategory category = (InspectionCategory)Assert.Single(pm.InspectionCategoryCol);
            Assert.Equal("Every 500 Service Hours", category.Category);
            Assert.Single(category.InspectionDetailCol);

            Assert.Equal(new[] { "Track tension", "Replace fuel filter" }, Column(manager.FetchInspectionDS(Maker, "2EX", 100), "DESCRIPTION"));
        }

        [Fact]
        public void ManufacturersOfAPrefix()
        {
            Assert.Equal(new[] { Maker }, Column(manager.FetchManufacturerDS("2EX", 100), "MANUFACTURER"));
            Manufacturer maker = (Manufacturer)Assert.Single(manager.FetchManufacturer("2EX", 100));
            Assert.Equal(Maker, maker.ManufacturerName);
            // Outside the serial ranges of the prefix, no maker matches.
            Assert.Empty(manager.FetchManufacturer("2EX", 60000));
        }

        [Fact]
        public void AFailedLookupIsWrittenToTheTALog()
        {
            string logFolder;
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Bellatec Inc.\STW\APP_0D\General"))
                logFolder = (string)key.GetValue("Log_Location");
            // A key unique to this run, for which the lookup returns null instead of throwing.
            string marker = "x" + Guid.NewGuid().ToString("N");

            Assert.Null(manager.FetchPartDetailDS(marker));

            // There is one log file per day, named by the current date as four-digit year, month
            // and day.
            string log = Path.Combine(logFolder, "TALOG_" + DateTime.Now.ToString("yyyyMMdd") + ".log");
            // The newest line that names the method is the one checked.
            string line = File.ReadAllLines(log).Last(l => l.Contains("FetchPartDetailDS"));
            // That entry must carry this bracketed code.
            Assert.Contains("[1/3002]", line);
        }
    }
}
