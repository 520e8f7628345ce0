/*
 * Builds the table of tests shown for one inspection type and one system, reading from the shared
 * TACommon.dsTA dataset and keeping the result in the static dtTests. GetTests first looks up the
 * inspection's column metadata and the system's name, then picks a column layout. It then copies
 * rows from the "test" table in one of three ways, chosen by inspection type and by whether the
 * system is "Overall System Status". Every call replaces dtTests with a new table. Any failure is
 * logged, and null is returned.
 */
using System;
using System.Data;
using TechnicalAnalysis.Literals;

namespace TechnicalAnalysis
{
	/// <summary>
	/// Summary description for TAInspection.
	/// </summary>
	public class TAInspection
	{
		public TAInspection()
		{}
		
		#region Member Variables
		/// <summary>
		/// Table to store System Test Details 
		/// </summary>
		public static DataTable dtTests = null; 
		#endregion

		#region GetTests
		public DataTable GetTests(int intInspectionId, int intSystemId) 
		{ 
			// DRCol[0] and DRSys[0] are read without a length check, so an unknown inspection or
			// system id throws, and the method returns null through the catch.
			DataRow[] DRCol,DRColMeta;
			string strSystemName=null;
			DataRow[] DRSys;
			DataRow[] DRTest;

			try
			{
				TAInspection.dtTests = new DataTable("TATests");

				if(TACommon.dsTA!=null) 
				{ 
					DRCol=TACommon.dsTA.Tables["columns"].Select("Inspections_Id="+intInspectionId); 
					DRColMeta=TACommon.dsTA.Tables["column"].Select("columns_Id= '"+DRCol[0]["columns_Id"]+"'"); 
					DRSys = TACommon.dsTA.Tables["system"].Select("System_Id="+intSystemId); 
					strSystemName = DRSys[0]["name"].ToString(); 
				
					//Creates a datatable and creates columns for it
					if (strSystemName == "Overall System Status") 
					{ 
						TAInspection.dtTests.Columns.Add("status",typeof(string));
						TAInspection.dtTests.Columns.Add("description",typeof(string));
						TAInspection.dtTests.Columns.Add("comments",typeof(string));
						TAInspection.dtTests.Columns.Add("repairrecommendation",typeof(string));
					}
					else if(DRColMeta.Length==4) 
					{
						TAInspection.dtTests.Columns.Add("status",typeof(string));
						TAInspection.dtTests.Columns.Add("description",typeof(string));
						TAInspection.dtTests.Columns.Add("comments",typeof(string));
						TAInspection.dtTests.Columns.Add("repairrecommendation",typeof(string));
					}
					else
					{
						TAInspection.dtTests.Columns.Add("status",typeof(string));
						TAInspection.dtTests.Columns.Add("description",typeof(string));
						TAInspection.dtTests.Columns.Add("type",typeof(string));
						TAInspection.dtTests.Columns.Add("units",typeof(string));
						TAInspection.dtTests.Columns.Add("observation",typeof(decimal));
						TAInspection.dtTests.Columns.Add("specification",typeof(decimal));
						TAInspection.dtTests.Columns.Add("positivetolerance",typeof(decimal));
						TAInspection.dtTests.Columns.Add("negativetolerance",typeof(decimal));
						TAInspection.dtTests.Columns.Add("comments",typeof(string));
						TAInspection.dtTests.Columns.Add("repairrecommendation",typeof(string));
					}
					TAInspection.dtTests.Columns.Add("Id"); 
					// A repeated test_Id makes Rows.Add throw a constraint error, which ends in
					// the catch.
					TAInspection.dtTests.Columns["Id"].Unique=true; 
					DRTest=TACommon.dsTA.Tables["test"].Select("System_Id="+intSystemId); 

					// When the inspection type and system match none of the three branches, for
					// example Advanced with the overall system, the table keeps its columns but
					// gets no rows.
					if (((intInspectionId==(int) InspectionType.FirstTime) || (intInspectionId==(int) InspectionType.Active)) && strSystemName == "Overall System Status") 
					{ 
						foreach(DataRow dr in DRTest) 
						{ 
							DataRow drToAdd=TAInspection.dtTests.NewRow(); 
							drToAdd["status"]=dr["status"];
							drToAdd["description"]=dr["description"];
							drToAdd["comments"]=dr["comments"]; 
							drToAdd["repairrecommendation"] = dr["repairrecommendation"];
							drToAdd["Id"]=dr["test_Id"]; 
							TAInspection.dtTests.Rows.Add(drToAdd); 
						}
					} 
					else if((intInspectionId == (int) InspectionType.FirstTime || intInspectionId == (int) InspectionType.Advanced || intInspectionId == (int) InspectionType.Impactation) && strSystemName != "Overall System Status")  
					{ 
						foreach(DataRow dr in DRTest) 
						{ 
							DataRow drToAdd=TAInspection.dtTests.NewRow(); 
							drToAdd["status"]=dr["status"]; 
							drToAdd["description"]=dr["description"]; 
							drToAdd["comments"]=dr["comments"]; 
							drToAdd["repairrecommendation"] = dr["repairrecommendation"];
							drToAdd["Id"]=dr["test_Id"]; 
							TAInspection.dtTests.Rows.Add(drToAdd); 
						}
					} 
					else if(intInspectionId == (int) InspectionType.Active && strSystemName != "Overall System Status") 
					{ 
						foreach(DataRow dr in DRTest) 
						{ 
							DataRow drToAdd=TAInspection.dtTests.NewRow(); 
							drToAdd["status"]=dr["status"];
							drToAdd["description"]=dr["description"];
							drToAdd["units"]=dr["units"];
							drToAdd["type"]=dr["type"];
							// A DBNull source value also prints as an empty string, so missing
							// values are replaced by Constants.ZEROSTRING as well. This matters
							// because an empty string cannot be stored in a decimal column.
							if(dr["observation"].ToString().Equals(string.Empty))
							{
								drToAdd["observation"]=TechnicalAnalysis.Literals.Constants.ZEROSTRING;
							}
							else
							{
								drToAdd["observation"]=dr["observation"];
							}
						
							if(dr["specification"].ToString().Equals(string.Empty))
							{
								drToAdd["specification"]=TechnicalAnalysis.Literals.Constants.ZEROSTRING;
							}
							else
							{
								drToAdd["specification"]=dr["specification"];
							}
						
							if(dr["positivetolerance"].ToString().Equals(string.Empty))
							{
								drToAdd["positivetolerance"]=TechnicalAnalysis.Literals.Constants.ZEROSTRING;
							}
							else
							{
								drToAdd["positivetolerance"]=dr["positivetolerance"];
							}

							if(dr["negativetolerance"].ToString().Equals(string.Empty))
							{
								drToAdd["negativetolerance"]=TechnicalAnalysis.Literals.Constants.ZEROSTRING;
							}
							else
							{
								drToAdd["negativetolerance"]=dr["negativetolerance"];
							}
										
							drToAdd["comments"]=dr["comments"]; 
							drToAdd["repairrecommendation"]=dr["repairrecommendation"];
							drToAdd["Id"]=dr["test_Id"];
							TAInspection.dtTests.Rows.Add(drToAdd); 
						} 
					} 
				} 
				// When TACommon.dsTA is null, no Id column was ever added, so this step throws and
				// the method returns null from the catch.
				TAInspection.dtTests.DefaultView.AllowDelete = false; 
				// Hidden mapping keeps the Id key out of XML written from this table.
				TAInspection.dtTests.Columns["Id"].ColumnMapping = MappingType.Hidden; 
				// AcceptChanges marks the loaded rows Unchanged, so only edits made afterwards
				// count as changes.
				TAInspection.dtTests.AcceptChanges(); 
				return TAInspection.dtTests; 
			}
			catch(Exception e)
			{
				// Callers get null on failure and must check for it before binding the table.
				ExceptionWriter.WriteToLog(1002, 3006, "GetTests", e.Message);

				return null;
			}
        } 
  
		
		#endregion
	}
}
