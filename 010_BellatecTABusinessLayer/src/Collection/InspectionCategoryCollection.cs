using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for InspectionCategoryCollection.
	/// </summary>
	public class InspectionCategoryCollection : ArrayList
	{
		/// <summary>
		/// Untyped list of InspectionCategory; callers must cast.
		/// </summary>
		public InspectionCategoryCollection() : base()
		{
		}
	}
}
