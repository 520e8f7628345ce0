/*
 * Sets two properties of a ServiceReport and checks that each assignment raises PropertyChanged
 * with that property's name, in assignment order, and that the new value is kept.
 */
using System.Collections.Generic;
using Bellatec.SR.ServiceReportDataStructures;
using Xunit;

namespace ServiceReportDataStructures.Tests
{
    public class ServiceReportTests
    {
        [Fact]
        public void ChangingAFieldNotifiesListenersWithItsName()
        {
            var report = new ServiceReport("id1", "WO1", "SN1", "2026-01-01", "E1", "Customer", "a.stw");
            var changed = new List<string>();
            report.PropertyChanged += (s, e) => changed.Add(e.PropertyName);

            report.WorkorderNumber = "WO2";
            report.Customername = "Other";

            // The names are compared in order, so a missing, extra or reordered notification fails
            // the test.
            Assert.Equal(new[] { "WorkorderNumber", "Customername" }, changed);
            Assert.Equal("WO2", report.WorkorderNumber);
        }
    }
}
