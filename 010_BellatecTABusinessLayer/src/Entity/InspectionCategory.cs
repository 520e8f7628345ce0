/*
 * Holds one category's name and number as strings, plus the detail rows under it.
 * InspectionManager fills them from CATEGORY_NAME and CATEGORY_NO.
 */
namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for InspectionCategory.
	/// </summary>
	using Bellatec.TA.BusinessLayer.Collection;

	public class InspectionCategory
	{
		private string category;
		private string categoryID;

		/// <summary>
		/// FetchInspectionCategory leaves this null; only FetchInspection assigns it.
		/// </summary>
		protected InspectionDetailCollection inspectionDetailCol;

		#region Properties
		public string Category
		{
			set 
			{
				category = value;
			}
			get 
			{
				return category;
			}
		}
		public string CategoryID
		{
			set 
			{
				categoryID = value;
			}
			get 
			{
				return categoryID;
			}
		}
		public InspectionDetailCollection InspectionDetailCol
		{
			set 
			{
				inspectionDetailCol = value;
			}
			get 
			{
				return inspectionDetailCol;
			}
		}


		#endregion

	}
}
