/*
 * Holds one inspection's header values as strings, plus the segment collection beneath it.
 * InspectionManager.FetchInspection fills every property from a data row and then attaches a fully
 * built InspectionSegmentCollection.
 */
using Bellatec.TA.BusinessLayer.Collection;

namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for Inspection.
	/// </summary>
	public class Inspection
	{
		private string inspectionName;
		private string manufacturer;
		private string productDesc;
		private string salesModel;
		private string prefix;
		private string begRange;
		private string endRange;

		/// <summary>
		/// Null until assigned. Being protected, it lets subclasses reach the segment list
		/// directly.
		/// </summary>
		protected InspectionSegmentCollection inspectionSegmentCol;

		#region Properties
		/// <summary>
		/// FetchInspection stores the PRODUCT_NO column here.
		/// </summary>
		public string InspectionName
		{
			set 
			{
				inspectionName = value;
			}
			get 
			{
				return inspectionName;
			}
		}
		public InspectionSegmentCollection InspectionSegmentCol
		{
			set 
			{
				inspectionSegmentCol = value;
			}
			get 
			{
				return inspectionSegmentCol;
			}
		}
		public string ProductDesc
		{
			get 
			{
				return productDesc;
			}
			set 
			{
				productDesc = value;
			}
		}
		public string SalesModel
		{
			get 
			{
				return salesModel;
			}
			set 
			{
				salesModel = value;
			}
		}
		public string Prefix
		{
			get 
			{
				return prefix;
			}
			set 
			{
				prefix = value;
			}
		}
		/// <summary>
		/// BegRange and EndRange keep the BEGIN_RANGE and END_RANGE values as text, so comparing
		/// them compares strings, not numbers.
		/// </summary>
		public string BegRange
		{
			get 
			{
				return begRange;
			}
			set 
			{
				begRange = value;
			}
		}
		public string EndRange
		{
			get 
			{
				return endRange;
			}
			set 
			{
				endRange = value;
			}
		}
		public string Manufacturer
		{
			get 
			{
				return manufacturer;
			}
			set 
			{
				manufacturer = value;
			}
		}


		#endregion

	}
}
