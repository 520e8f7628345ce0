using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for InspectionCollection.
	/// </summary>
	public class InspectionCollection : ArrayList
	{
		/// <summary>
		/// Untyped list of Inspection; callers must cast.
		/// </summary>
		public InspectionCollection() : base()
		{
		}
	}
}
