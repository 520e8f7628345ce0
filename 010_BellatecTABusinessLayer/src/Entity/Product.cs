/*
 * Holds a product's name and ID. InspectionManager.FetchProductList copies PRODUCT_DESC into both,
 * so they match for products built there.
 */
namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for Product.
	/// </summary>
	public class Product
	{
		private string productName;
		private string productID;

		#region Properties
		public string ProductName
		{
			set 
			{
				productName = value;
			}
			get 
			{
				return productName;
			}
		}
		public string ProductID
		{
			set 
			{
				productID = value;
			}
			get 
			{
				return productID;
			}
		}
		#endregion
	}
}
