using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using Bellatec.ServiceReport.BusinessLayer;
using Bellatec.ServiceReport.Utility;

namespace Bellatec.ServiceReport.UserControls
{
	/// <summary>
	/// Banner at the top of the report: title, dealer, model, serial number and work order. The
	/// dealer and company logos are named in the Themes\debrand.ini file (DealerLogo=, CompanyLogo=)
	/// and kept in Themes\Logos.
	/// </summary>
	public class ReportHeadingUC : UserControl
	{
		private readonly Label lblTitle = new Label();
		private readonly Label lblDealer = new Label();
		private readonly Label lblModel = new Label();
		private readonly Label lblSerial = new Label();
		private readonly Label lblWorkOrder = new Label();
		private ReportHeader mRepHeader;

		public ReportHeadingUC()
		{
			lblTitle.Font = new Font("Arial", 14F, FontStyle.Bold);
			lblTitle.SetBounds(8, 4, 400, 26);
			lblDealer.SetBounds(8, 32, 400, 18);
			lblModel.SetBounds(8, 54, 220, 18);
			lblSerial.SetBounds(232, 54, 220, 18);
			lblWorkOrder.SetBounds(456, 54, 220, 18);
			this.Controls.AddRange(new Control[] { lblTitle, lblDealer, lblModel, lblSerial, lblWorkOrder });
		}

		internal ReportHeader RepHeader
		{
			get { return mRepHeader; }
			set { mRepHeader = value; }
		}

		public string ReportTitle { get { return lblTitle.Text; } set { lblTitle.Text = value; } }
		public string DealerName { get { return lblDealer.Text; } set { lblDealer.Text = value; } }
		public string ModelNumber { get { return lblModel.Text; } set { lblModel.Text = value; } }
		public string SerialNumber { get { return lblSerial.Text; } set { lblSerial.Text = value; } }
		public string WorkOrder { get { return lblWorkOrder.Text; } set { lblWorkOrder.Text = value; } }

		public string DealerLogoFile { get { return GetLogoFile("DealerLogo"); } }
		public string CompanyLogoFile { get { return GetLogoFile("CompanyLogo"); } }

		// The logo file named under the key in debrand.ini, or "" when there is none.
		private static string GetLogoFile(string key)
		{
			try
			{
				foreach (string line in File.ReadAllLines(RegHelper.GetSTWConfigIniPath()))
				{
					string[] parts = line.Split(new char[] { '=' }, 2);
					if (parts.Length == 2 && parts[0].Trim().Equals(key, StringComparison.OrdinalIgnoreCase) && parts[1].Trim().Length > 0)
					{
						return RegHelper.GetLogosFolder() + parts[1].Trim();
					}
				}
			}
			catch (Exception)
			{
			}
			return String.Empty;
		}
	}
}
