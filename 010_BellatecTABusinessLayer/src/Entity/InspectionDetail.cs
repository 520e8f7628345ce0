/*
 * Holds the text fields of one inspection detail row: number, status, description, comments,
 * repair recommendation and tech tip, each copied by InspectionManager from a matching column. The
 * class is internal, so code outside this assembly gets detail collections only as plain lists of
 * objects it cannot read through this type.
 */
namespace Bellatec.TA.BusinessLayer.Entity
{
	/// <summary>
	/// Summary description for InspectionDetail.
	/// </summary>
	internal class InspectionDetail
	{
		private string detailID;
		private string status;
		private string description;
		private string comments;
		private string repairRecommendation;
		private string techTip;

		#region Properties
		public string DetailID
		{
			set 
			{
				detailID = value;
			}
			get 
			{
				return detailID;
			}
		}
		public string Status
		{
			set 
			{
				status = value;
			}
			get 
			{
				return status;
			}
		}
		public string Description
		{
			set 
			{
				description = value;
			}
			get 
			{
				return description;
			}
		}
		public string Comments
		{
			set 
			{
				comments = value;
			}
			get 
			{
				return comments;
			}
		}
		public string RepairRecommendation
		{
			set 
			{
				repairRecommendation = value;
			}
			get 
			{
				return repairRecommendation;
			}
		}
		public string TechTip
		{
			set 
			{
				techTip = value;
			}
			get 
			{
				return techTip;
			}
		}

		#endregion

	}
}
