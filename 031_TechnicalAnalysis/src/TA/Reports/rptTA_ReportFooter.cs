using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;

namespace TA.Reports
{
    /// <summary>
    /// Summary description for rptTA_ReportFooter.
    /// </summary>
    public class rptTa_ReportFooter : ReportClass
    {
        /// <summary>
        /// Section1 to Section5 read ReportDefinition.Sections by position 0 to 4. They must follow
        /// the section order in the embedded .rpt file, or a missing index throws.
        /// </summary>
        public rptTa_ReportFooter() { }

        // A resource name is only required when the report is embedded.
        public override string ResourceName { get { return @"rptTa_ReportFooter.rpt"; } set { /* do nothing */ } }

        // Report Sections
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CrystalDecisions.CrystalReports.Engine.Section Section1 { get { return ReportDefinition.Sections[0]; } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CrystalDecisions.CrystalReports.Engine.Section Section2 { get { return ReportDefinition.Sections[1]; } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CrystalDecisions.CrystalReports.Engine.Section Section3 { get { return ReportDefinition.Sections[2]; } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CrystalDecisions.CrystalReports.Engine.Section Section4 { get { return ReportDefinition.Sections[3]; } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CrystalDecisions.CrystalReports.Engine.Section Section5 { get { return ReportDefinition.Sections[4]; } }
    }

    [ToolboxBitmapAttribute(typeof(CrystalDecisions.Shared.ExportOptions), "report.bmp")]
    public class CachedrptTa_ReportFooter : System.ComponentModel.Component, CrystalDecisions.ReportSource.ICachedReport
    {
        public CachedrptTa_ReportFooter() { }

        /// <summary>
        /// The cache settings are fixed. The setters of IsCacheable, ShareDBLogonInfo and
        /// CacheTimeOut ignore the value assigned.
        /// </summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool IsCacheable { get { return true; } set { } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShareDBLogonInfo { get { return false; } set { } }
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual System.TimeSpan CacheTimeOut { get { return CrystalDecisions.ReportSource.CachedReportConstants.DEFAULT_TIMEOUT; } set { } }

        //
        // Summary:
        //     Create a new instance of the custom report-document instead of the default
        //     CrystalDecisions.CrystalReports.Engine.ReportDocument
        //
        // Returns:
        //     Return the custom report-document
        public virtual ReportDocument CreateReport()
        {
            rptTa_ReportFooter report = new rptTa_ReportFooter();
            // The new report takes this component's Site, so it belongs to the same container as
            // the cached component.
            report.Site = this.Site;
            return report;
        }

        //
        // Summary:
        //     Specify the custom request-context with information about the web application
        //     in which the Crystal Report report-source is used. The value returned by this
        //     method is used as the value for the key parameter.
        //
        // Parameters:
        //   request:
        //     Request-context instance created by Crystal Reports
        //
        // Returns:
        //     Return the key for the custom cache
        public virtual string GetCustomizedCacheKey(RequestContext request)
        {
            // This always returns null, so no request-specific cache key is supplied.
            string key = null;
            return key;
        }
    }
}
