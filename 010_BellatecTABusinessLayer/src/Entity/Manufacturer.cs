/*
 * Holds a manufacturer's name and ID. InspectionManager.FetchManufacturer sets both from the same
 * MANUFACTURER column, so they are equal for every manufacturer built there.
 */
namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for Manufacturer.
	/// </summary>
	public class Manufacturer
	{
		private string manufacturerName;
		private string manufacturerID; 

		#region Properties
		public string ManufacturerName
		{
			set 
			{
				manufacturerName = value;
			}
			get 
			{
				return manufacturerName;
			}
		}
		public string ManufacturerID
		{
			set 
			{
				manufacturerID = value;
			}
			get 
			{
				return manufacturerID;
			}
		}
		#endregion
	}
}
