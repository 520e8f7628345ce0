/*
 * Wraps the Crystal Reports layout embedded as "rptTA_InspHeader.rpt" in a typed ReportClass with
 * properties for its first eight sections. It also adds a designer component that creates new
 * instances of it. The component reports fixed cache settings: cacheable, no shared database
 * logon, the library's default timeout and a null custom key. Its setters ignore any value
 * assigned.
 */
using System;
using System.ComponentModel;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.ReportSource;
using CrystalDecisions.Shared;

namespace TA.Reports
{
    public class rptTA_InspHeader : ReportClass
    {
        public rptTA_InspHeader()
        {
        }

        /// <summary>
        /// The base class loads the layout by this name, so renaming the .rpt resource without
        /// changing this string breaks loading. Assigning to the property does nothing.
        /// </summary>
        public override string ResourceName
        {
            get
            {
                return "rptTA_InspHeader.rpt";
            }
            set
            {
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section1
        {
            get
            {
                return this.ReportDefinition.Sections[0];
            }
        }

        /// <summary>
        /// The page header properties are not numbered in index order. PageHeaderSection3, 4 and 5
        /// sit at indexes 1 to 3, and PageHeaderSection2 sits at index 4, so go by the index, not
        /// the name, when reaching a section.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section PageHeaderSection3
        {
            get
            {
                return this.ReportDefinition.Sections[1];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section PageHeaderSection4
        {
            get
            {
                return this.ReportDefinition.Sections[2];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section PageHeaderSection5
        {
            get
            {
                return this.ReportDefinition.Sections[3];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section PageHeaderSection2
        {
            get
            {
                return this.ReportDefinition.Sections[4];
            }
        }

        /// <summary>
        /// Section3, Section4 and Section5 follow at indexes 5 to 7. All eight properties need the
        /// layout to hold at least eight sections, or reading a missing one throws.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section3
        {
            get
            {
                return this.ReportDefinition.Sections[5];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section4
        {
            get
            {
                return this.ReportDefinition.Sections[6];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section5
        {
            get
            {
                return this.ReportDefinition.Sections[7];
            }
        }
    }

    [System.Drawing.ToolboxBitmapAttribute(typeof(ExportOptions), "report.bmp")]
    public class CachedrptTA_InspHeader : Component, ICachedReport
    {
        public CachedrptTA_InspHeader()
        {
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool IsCacheable
        {
            get
            {
                return true;
            }
            set
            {
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool ShareDBLogonInfo
        {
            get
            {
                // Always false whatever is assigned, so this report does not share database logon
                // details with other reports.
                return false;
            }
            set
            {
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual TimeSpan CacheTimeOut
        {
            get
            {
                return CachedReportConstants.DEFAULT_TIMEOUT;
            }
            set
            {
            }
        }

        /// <summary>
        /// Each call constructs a separate report, and the Site copy puts it in the same container
        /// as this component.
        /// </summary>
        public virtual ReportDocument CreateReport()
        {
            rptTA_InspHeader rpt = new rptTA_InspHeader();
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(RequestContext request)
        {
            // The key is always null, so the request passed in has no bearing on the result.
            string key = null;
            return key;
        }
    }
}
