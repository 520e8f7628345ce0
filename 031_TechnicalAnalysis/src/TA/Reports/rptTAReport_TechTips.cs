/*
 * Wraps the Crystal Reports layout embedded as "rptTAReport_TechTips.rpt" in a typed ReportClass
 * whose properties reach its first five sections by position. It also adds a designer component
 * that builds new copies of that report. The component gives fixed answers to the ICachedReport
 * questions, and its setters throw away any value assigned to them.
 */
using System;
using System.ComponentModel;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.ReportSource;
using CrystalDecisions.Shared;

namespace TA.Reports
{
    public class rptTAReport_TechTips : ReportClass
    {
        public rptTAReport_TechTips()
        {
        }

        /// <summary>
        /// The ReportClass base finds the embedded layout by this name, so it must match the .rpt
        /// resource. The empty setter means assigning another name has no effect.
        /// </summary>
        public override string ResourceName
        {
            get
            {
                return "rptTAReport_TechTips.rpt";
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
                // Each section property indexes ReportDefinition.Sections by position, so Section1
                // to Section5 map to indexes 0 to 4. The layout needs at least five sections, or
                // reading a missing one throws.
                return this.ReportDefinition.Sections[0];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section2
        {
            get
            {
                return this.ReportDefinition.Sections[1];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section3
        {
            get
            {
                return this.ReportDefinition.Sections[2];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section4
        {
            get
            {
                return this.ReportDefinition.Sections[3];
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public Section Section5
        {
            get
            {
                return this.ReportDefinition.Sections[4];
            }
        }
    }

    [System.Drawing.ToolboxBitmapAttribute(typeof(ExportOptions), "report.bmp")]
    public class CachedrptTAReport_TechTips : Component, ICachedReport
    {
        public CachedrptTAReport_TechTips()
        {
        }

        [Browsable(false)]
        [DesignerSerializationVisibilityAttribute(DesignerSerializationVisibility.Hidden)]
        public virtual bool IsCacheable
        {
            get
            {
                // Always true, and the setter drops the value, so the report is always offered as
                // cacheable.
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
        /// Builds a new report on every call instead of reusing one. Copying this component's Site
        /// places the report in the same designer container as the component.
        /// </summary>
        public virtual ReportDocument CreateReport()
        {
            rptTAReport_TechTips rpt = new rptTAReport_TechTips();
            rpt.Site = this.Site;
            return rpt;
        }

        public virtual string GetCustomizedCacheKey(RequestContext request)
        {
            // Returns null on every call, so the request passed in has no effect on the key.
            string key = null;
            return key;
        }
    }
}
