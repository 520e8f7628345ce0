/*
 * Provides the cached-report wrapper for the rptTA_ActionColumn Crystal report. CreateReport
 * builds a new report and gives it this component's Site. The fixed properties report the wrapper
 * as cacheable, not sharing database logon info, and using the default cache timeout.
 */
using System;
using System.Drawing;
using CrystalDecisions;
using CrystalDecisions.CrystalReports.Engine;
using CrystalDecisions.ReportSource;
using CrystalDecisions.Shared;
using CrystalDecisions.Windows.Forms;
using System.ComponentModel;

namespace TA.Reports
{
	/// <summary>
	/// Summary description for CachedrptTA_ActionColumn.
	/// </summary>
	[ToolboxBitmap(typeof(ExportOptions), "report.bmp")]
	public class CachedrptTA_ActionColumn : Component, ICachedReport
	{
		public CachedrptTA_ActionColumn()
		{
		}

		/// <summary>
		/// All three property setters here discard the assigned value, so the getters' constants
		/// hold whatever a designer or caller assigns.
		/// </summary>
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool IsCacheable
		{
			get
			{
				return true;
			}
            set
            {
                // do nothing
            }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual bool ShareDBLogonInfo
		{
			get
			{
				return false;
			}
            set
            {
                // do nothing
            }
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual TimeSpan CacheTimeOut
		{
			get
			{
				return CachedReportConstants.DEFAULT_TIMEOUT;
			}
            set
            {
                // do nothing
            }
		}

		public virtual ReportDocument CreateReport()
		{
			rptTA_ActionColumn report = new rptTA_ActionColumn();
			report.Site = this.Site;
			return report;
		}

		/// <summary>
		/// Always returns null, and the request argument is never read.
		/// </summary>
		public virtual string GetCustomizedCacheKey(RequestContext request)
		{
			String key = null;
			return key;
		}
	}
}
