using System.Collections;

namespace Bellatec.TA.BusinessLayer.Collection
{
	/// <summary>
	/// Summary description for ManufacturerCollection.
	/// </summary>
	public class ManufacturerCollection : ArrayList
	{
		/// <summary>
		/// Untyped list of Manufacturer; callers must cast.
		/// </summary>
		public ManufacturerCollection() : base()
		{
		}
	}
}
