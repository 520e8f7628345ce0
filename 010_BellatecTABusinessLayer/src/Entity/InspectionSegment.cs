/*
 * Holds one segment's name, number and INSPECTIONS_ID value as strings, plus its category
 * collection. InspectionManager fills them from SEGMENT_NAME, SEGMENT_NO and INSPECTIONS_ID.
 */
using Bellatec.TA.BusinessLayer.Collection;

namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for InspectionSegment.
	/// </summary>
	public class InspectionSegment
	{
		private string segmentName;
		private string segmentID;
		private string inspectionsID;

		/// <summary>
		/// Null unless FetchInspection built the segment; FetchInspectionSegment leaves it unset.
		/// </summary>
		protected InspectionCategoryCollection inspectionCategoryCol;

		#region Properties
		public string SegmentName
		{
			set 
			{
				segmentName = value;
			}
			get 
			{
				return segmentName;
			}
		}
		public string SegmentID
		{
			set 
			{
				segmentID = value;
			}
			get 
			{
				return segmentID;
			}
		}
		public string InspectionsID
		{
			set 
			{
				inspectionsID = value;
			}
			get 
			{
				return inspectionsID;
			}
		}
		public InspectionCategoryCollection InspectionCategoryCol
		{
			set 
			{
				inspectionCategoryCol = value;
			}
			get 
			{
				return inspectionCategoryCol;
			}
		}


		#endregion

	}
}
