using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for InspectionDetailCollection.
	/// </summary>
	public class InspectionDetailCollection : ArrayList
	{
		/// <summary>
		/// Untyped list, so any object can be added and readers must cast each item back to
		/// InspectionDetail.
		/// </summary>
		public InspectionDetailCollection() : base()
		{
		}
	}
}
