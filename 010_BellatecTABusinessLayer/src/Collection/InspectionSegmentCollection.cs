using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for InspectionSegmentCollection.
	/// </summary>
	public class InspectionSegmentCollection : ArrayList
	{
		/// <summary>
		/// Untyped list of InspectionSegment; callers must cast.
		/// </summary>
		public InspectionSegmentCollection() : base()
		{
		}
	}
}
