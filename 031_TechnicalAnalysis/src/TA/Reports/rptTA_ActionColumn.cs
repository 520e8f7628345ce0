/*
 * Binds a Crystal Reports class to the embedded definition named by ResourceName and exposes the
 * first five sections of that definition by position. The Section properties index
 * ReportDefinition.Sections directly, so they rely on the definition having been loaded from that
 * resource.
 */
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.Shared;
using System.ComponentModel;

namespace TA.Reports
{
	public class rptTA_ActionColumn : ReportClass
	{
		public rptTA_ActionColumn()
		{
		}

        /// <summary>
        /// Assignments are ignored, so the resource name stays fixed at runtime.
        /// </summary>
        public override string ResourceName
        {
            get
            {
                return "rptTA_ActionColumn.rpt";
            }
            set
            {
                // do nothing
            }
        }

        /// <summary>
        /// Section1 through Section5 map to Sections[0] through Sections[4] purely by position, so
        /// reordering sections in the .rpt changes what each property returns.
        /// </summary>
        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section1
        {
            get
            {
                return this.ReportDefinition.Sections[0];
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section2
        {
            get
            {
                return this.ReportDefinition.Sections[1];
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section3
        {
            get
            {
                return this.ReportDefinition.Sections[2];
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section4
        {
            get
            {
                return this.ReportDefinition.Sections[3];
            }
        }

        [Browsable(false),
        DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public Section Section5
        {
            get
            {
                return this.ReportDefinition.Sections[4];
            }
        }
	}
}
