using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for ProductCollection.
	/// </summary>
	public class ProductCollection : ArrayList
	{
		/// <summary>
		/// Untyped list of Product; callers must cast.
		/// </summary>
		public ProductCollection() : base()
		{
		}
	}
}
