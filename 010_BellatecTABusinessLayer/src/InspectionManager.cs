/*
 * Serves inspection, product and manufacturer lookups filtered by manufacturer, serial-number
 * prefix and range, passing each filter to a data-layer object. The collection methods read the
 * first table of the returned DataSet and copy named columns into entity properties through
 * ToString; FetchInspection nests this four levels deep, with a new query for each inspection row,
 * segment and category. The DS methods hand the DAO's DataSet back unchanged. No method lets an
 * exception escape: each catches it, logs the method name and message through
 * ExceptionWriter.WriteToLog, and returns what it had, which is a possibly partial collection, a
 * null DataSet or an empty string.
 */
using System;
using System.Data;
using System.Reflection;

using Bellatec.TA.BusinessLayer.Entity;
using Bellatec.TA.BusinessLayer.Collection;
using Bellatec.TA.DataLayer;
using Bellatec.TA.ExecptionManagement;

namespace Bellatec.TA.BusinessLayer
{
	/// <summary>
	/// Summary description for InspectionManager.
	/// </summary>
	public class InspectionManager
	{
		/// <summary>
		/// One DAO of each kind is created per manager instance and reused by every method that
		/// needs it.
		/// </summary>
		private InspectionDAO		inspectionDAO		= new InspectionDAO();
		private InspectionSegmentDAO	inspectionSEGDAO	= new InspectionSegmentDAO();
		private InspectionCategoryDAO	inspectionCTGDAO	= new InspectionCategoryDAO();
		private InspectionDetailDAO		inspectionDTLDAO	= new InspectionDetailDAO();
		private ProductDAO				productDAO			= new ProductDAO();
		private ManufacturerDAO			manufacturerDAO		= new ManufacturerDAO();

		private ExceptionWriter exceptionWriter = new ExceptionWriter();
		
		/// <summary>
		/// Builds an Inspection, InspectionSegment, InspectionCategory, InspectionDetail tree.
		/// strUnit reaches only the category query; the detail query narrows by segment and
		/// category names instead. A database null comes back as DBNull, whose ToString gives an
		/// empty string, so such properties hold an empty string rather than null.
		/// </summary>
		public InspectionCollection FetchInspection(string manufacturer, string SNPrefix, int SNRange, string strUnit)
		{
			InspectionCollection inspectionCol = new InspectionCollection();

			try 
			{
				// Any exception inside these loops, such as from a null DataSet, a DataSet with no
				// tables or a missing column name, stops all further work and goes to the catch
				// below.
				DataSet dsInspectionRecords = inspectionDAO.FetchInspection(manufacturer, SNPrefix, SNRange);

				foreach (DataRow drInspection in dsInspectionRecords.Tables[0].Rows) 
				{
					Inspection inspection = new Inspection();

					// InspectionName takes the product number column, not a name column.
					inspection.InspectionName = drInspection["PRODUCT_NO"].ToString();
					inspection.ProductDesc = drInspection["PRODUCT_DESC"].ToString();
					inspection.SalesModel = drInspection["SALES_MODEL"].ToString();
					inspection.Prefix = drInspection["PREFIX"].ToString();
					inspection.BegRange = drInspection["BEGIN_RANGE"].ToString();
					inspection.EndRange = drInspection["END_RANGE"].ToString();
					inspection.Manufacturer = drInspection["MANUFACTURER"].ToString();

					// This query uses only the method's arguments and nothing from drInspection,
					// so each inspection row gets its own freshly queried copy of the same segment
					// list. For example, 2 inspection rows, each with 3 segments of 4 categories,
					// make 1 + 2 × (1 + 3 + 3 × 4) = 33 DAO calls.
					DataSet dsInspectionSegmentRecords = inspectionSEGDAO.FetchInspectionSegment(manufacturer, SNPrefix, SNRange);

					InspectionSegmentCollection inspectionSegmentCol = new InspectionSegmentCollection();

					foreach (DataRow drInspectionSegment in dsInspectionSegmentRecords.Tables[0].Rows) 
					{
						InspectionSegment inspectionSegment = new InspectionSegment();

						inspectionSegment.SegmentName = drInspectionSegment["SEGMENT_NAME"].ToString();
						inspectionSegment.SegmentID = drInspectionSegment["SEGMENT_NO"].ToString();
						inspectionSegment.InspectionsID = drInspectionSegment["INSPECTIONS_ID"].ToString();

						// Categories are looked up by the segment's name string, not by
						// SEGMENT_NO, and are also filtered by strUnit.
						DataSet dsInspectionCategoryRecords = inspectionCTGDAO.FetchInspectionCategory(manufacturer, SNPrefix, SNRange, 
							drInspectionSegment["SEGMENT_NAME"].ToString(), strUnit);

						InspectionCategoryCollection inspectionCategoryCol = new InspectionCategoryCollection();

						foreach (DataRow drInspectionCategory in dsInspectionCategoryRecords.Tables[0].Rows)
						{
							InspectionCategory inspectionCategory = new InspectionCategory();

							inspectionCategory.Category = drInspectionCategory["CATEGORY_NAME"].ToString();
							inspectionCategory.CategoryID = drInspectionCategory["CATEGORY_NO"].ToString();

							// Details are keyed by the segment and category name strings read back
							// from the rows above.
							DataSet dsInspectionDetailRecords = inspectionDTLDAO.FetchInspectionDetails(manufacturer, SNPrefix, SNRange, 
								drInspectionSegment["SEGMENT_NAME"].ToString(), drInspectionCategory["CATEGORY_NAME"].ToString());

							InspectionDetailCollection inspectionDetailCol = new InspectionDetailCollection();

							foreach (DataRow drInspectionDetail in dsInspectionDetailRecords.Tables[0].Rows)
							{
								InspectionDetail inspectionDetail = new InspectionDetail();

								inspectionDetail.DetailID = drInspectionDetail["DETAIL_NO"].ToString();
								inspectionDetail.Status = drInspectionDetail["STATUS"].ToString();
								inspectionDetail.Description = drInspectionDetail["DESCRIPTION"].ToString();
								inspectionDetail.Comments = drInspectionDetail["COMMENTS"].ToString();
								inspectionDetail.RepairRecommendation = drInspectionDetail["REPAIRRECOMMENDATION"].ToString();
								inspectionDetail.TechTip = drInspectionDetail["TECHTIP"].ToString();

								// The collections are ArrayLists of object, so readers must cast
								// each element back to its entity type.
								inspectionDetailCol.Add(inspectionDetail);
							}

							inspectionCategory.InspectionDetailCol = inspectionDetailCol;
							inspectionCategoryCol.Add(inspectionCategory);
						}

						inspectionSegment.InspectionCategoryCol = inspectionCategoryCol;
						inspectionSegmentCol.Add(inspectionSegment);
					}

					inspection.InspectionSegmentCol = inspectionSegmentCol;

					// An inspection is added only after its whole subtree is built. If a later
					// query fails, the result keeps the earlier complete inspections and drops the
					// one in progress.
					inspectionCol.Add(inspection);
				}

			} 
			catch(Exception ex) 
			{
				// Every method logs with the same two numeric arguments, so only the method name
				// tells the entries apart. The caller still gets the collection as it stood, which
				// may be empty.
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return inspectionCol;
		}

		/// <summary>
		/// Returns the segment level of FetchInspection on its own: the same query and columns, but
		/// InspectionCategoryCol stays null on each segment.
		/// </summary>
		public InspectionSegmentCollection FetchInspectionSegment(string manufacturer, string SNPrefix, int SNRange)
		{
			InspectionSegmentCollection inspectionSegmentCol = new InspectionSegmentCollection();

			try 
			{
				DataSet dsInspectionSegmentRecords = inspectionSEGDAO.FetchInspectionSegment(manufacturer, SNPrefix, SNRange);

				foreach (DataRow drInspectionSegment in dsInspectionSegmentRecords.Tables[0].Rows) 
				{
					InspectionSegment inspectionSegment = new InspectionSegment();

					inspectionSegment.SegmentName = drInspectionSegment["SEGMENT_NAME"].ToString();
					inspectionSegment.SegmentID = drInspectionSegment["SEGMENT_NO"].ToString();
					inspectionSegment.InspectionsID = drInspectionSegment["INSPECTIONS_ID"].ToString();

					inspectionSegmentCol.Add(inspectionSegment);
				}
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return inspectionSegmentCol;
		}

		/// <summary>
		/// Returns the categories for one segment name and unit without their details, so
		/// InspectionDetailCol stays null on each.
		/// </summary>
		public InspectionCategoryCollection FetchInspectionCategory(string manufacturer, string SNPrefix, int SNRange, string segmentName, string strUnit)
		{
			InspectionCategoryCollection inspectionCategoryCol = new InspectionCategoryCollection();

			try 
			{
				DataSet dsInspectionCategoryRecords = inspectionCTGDAO.FetchInspectionCategory(manufacturer, SNPrefix, SNRange, 
					segmentName, strUnit);

				foreach (DataRow drInspectionCategory in dsInspectionCategoryRecords.Tables[0].Rows)
				{
					InspectionCategory inspectionCategory = new InspectionCategory();

					inspectionCategory.Category = drInspectionCategory["CATEGORY_NAME"].ToString();
					inspectionCategory.CategoryID = drInspectionCategory["CATEGORY_NO"].ToString();

					inspectionCategoryCol.Add(inspectionCategory);
				}
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return inspectionCategoryCol;
		}

		/// <summary>
		/// Returns the detail rows for one segment and category name. Unlike the category query,
		/// strUnit plays no part here.
		/// </summary>
		public InspectionDetailCollection FetchInspectionDetail(string manufacturer, string SNPrefix, int SNRange, string segmentName, string categoryName)
		{
			InspectionDetailCollection inspectionCol = new InspectionDetailCollection();

			try 
			{
				DataSet dsInspectionRecords = inspectionDTLDAO.FetchInspectionDetails(manufacturer, SNPrefix, SNRange, segmentName, categoryName);

				foreach (DataRow drInspectionDetail in dsInspectionRecords.Tables[0].Rows)
				{
					InspectionDetail inspectionDetail = new InspectionDetail();

					inspectionDetail.DetailID = drInspectionDetail["DETAIL_NO"].ToString();
					inspectionDetail.Status = drInspectionDetail["STATUS"].ToString();
					inspectionDetail.Description = drInspectionDetail["DESCRIPTION"].ToString();
					inspectionDetail.Comments = drInspectionDetail["COMMENTS"].ToString();
					inspectionDetail.RepairRecommendation = drInspectionDetail["REPAIRRECOMMENDATION"].ToString();
					inspectionDetail.TechTip = drInspectionDetail["TECHTIP"].ToString();

					inspectionCol.Add(inspectionDetail);
				}
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return inspectionCol;
		}

		/// <summary>
		/// The data layer returns only PRODUCT_DESC, so it serves as both name and ID.
		/// </summary>
		public ProductCollection FetchProductList(string manufacturer, string SNPrefix, int SNRange)
		{
			ProductCollection productCol = new ProductCollection();

			try 
			{
				DataSet dsProductRecords = productDAO.FetchProductList(manufacturer, SNPrefix, SNRange);

				foreach (DataRow drProduct in dsProductRecords.Tables[0].Rows)
				{
					Product product = new Product();

					// Rows with the same PRODUCT_DESC give separate Product objects with equal
					// names and IDs; no duplicates are removed.
					product.ProductName = drProduct["PRODUCT_DESC"].ToString();
					product.ProductID = drProduct["PRODUCT_DESC"].ToString();

					productCol.Add(product);
				}
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return productCol;
		}

		/// <summary>
		/// Lists the manufacturers for a serial prefix and range. The MANUFACTURER text serves as
		/// both name and ID, and duplicate rows are kept.
		/// </summary>
		public ManufacturerCollection FetchManufacturer(string SNPrefix, int SNRange)
		{
			ManufacturerCollection manufacturerCol = new ManufacturerCollection();

			try 
			{
				DataSet dsManufacturerRecords = manufacturerDAO.FetchManufacturer(SNPrefix, SNRange);

				foreach (DataRow drManufacturer in dsManufacturerRecords.Tables[0].Rows)
				{
					Manufacturer manufacturer = new Manufacturer();

					manufacturer.ManufacturerName = drManufacturer["MANUFACTURER"].ToString();
					manufacturer.ManufacturerID = drManufacturer["MANUFACTURER"].ToString();

					manufacturerCol.Add(manufacturer);
				}
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return manufacturerCol;
		}

		/// <summary>
		/// Unlike FetchInspection, this calls FetchAllInspectionInfo and returns its DataSet whole.
		/// Each DS method starts from null, so a failed call returns null and callers must check
		/// for it before reading Tables.
		/// </summary>
		public DataSet FetchInspectionDS(string manufacturer, string SNPrefix, int SNRange)
		{
			DataSet dsInspectionRecords = null;

			try 
			{
				dsInspectionRecords = inspectionDAO.FetchAllInspectionInfo(manufacturer, SNPrefix, SNRange);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionRecords;
		}

		/// <summary>
		/// Makes the same DAO call as FetchInspectionSegment but returns the rows unmapped.
		/// </summary>
		public DataSet FetchInspectionSegmentDS(string manufacturer, string SNPrefix, int SNRange)
		{
			DataSet dsInspectionSegmentRecords = null;

			try 
			{
				dsInspectionSegmentRecords = inspectionSEGDAO.FetchInspectionSegment(manufacturer, SNPrefix, SNRange);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);
			}

			return dsInspectionSegmentRecords;
		}

		/// <summary>
		/// Unmapped form of FetchInspectionCategory, with the same segment name and unit filters.
		/// </summary>
		public DataSet FetchInspectionCategoryDS(string manufacturer, string SNPrefix, int SNRange, string segmentName, string strUnit)
		{
			DataSet dsInspectionCategoryRecords = null;

			try 
			{
				dsInspectionCategoryRecords = inspectionCTGDAO.FetchInspectionCategory(manufacturer, SNPrefix, SNRange, 
					segmentName, strUnit);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionCategoryRecords;
		}

		/// <summary>
		/// Queries the detail DAO with a segment name and unit, the filters the category query
		/// takes, rather than with a category name.
		/// </summary>
		public DataSet FetchPartsDS(string manufacturer, string SNPrefix, int SNRange, string segmentName, string strUnit)
		{
			DataSet dsInspectionDetailRecords = null;

			try 
			{
				dsInspectionDetailRecords = inspectionDTLDAO.FetchParts(manufacturer, SNPrefix, SNRange, 
					segmentName, strUnit);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionDetailRecords;
		}

		/// <summary>
		/// Unmapped form of FetchInspectionDetail; returns null on failure.
		/// </summary>
		public DataSet FetchInspectionDetailDS(string manufacturer, string SNPrefix, int SNRange, string segmentName, string categoryName)
		{
			DataSet dsInspectionDetailRecords = null;

			try 
			{
				dsInspectionDetailRecords = inspectionDTLDAO.FetchInspectionDetails(manufacturer, SNPrefix, SNRange, 
					segmentName, categoryName);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionDetailRecords;
		}

		/// <summary>
		/// Narrowed by segment name only, with no category or unit filter.
		/// </summary>
		public DataSet FetchInspections(string manufacturer, string SNPrefix, int SNRange, string segmentName)
		{
			DataSet dsInspectionDetailRecords = null;

			try 
			{
				dsInspectionDetailRecords = inspectionDTLDAO.FetchInspections(manufacturer, SNPrefix, SNRange,  segmentName);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionDetailRecords;
		}

		/// <summary>
		/// Looks up by a single detail number, with no manufacturer or serial filter.
		/// </summary>
		public DataSet FetchPartDetailDS(string strDetailNo)
		{
			DataSet dsInspectionDetailRecords = null;

			try 
			{
				dsInspectionDetailRecords = inspectionDTLDAO.FetchPartDetails(strDetailNo);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsInspectionDetailRecords;
		}

		public DataSet FetchProductListDS(string manufacturer, string SNPrefix, int SNRange)
		{
			DataSet dsProductRecords = null;

			try 
			{
				dsProductRecords = productDAO.FetchProductList(manufacturer, SNPrefix, SNRange);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsProductRecords;
		}
		
		/// <summary>
		/// The only product query here that takes no manufacturer or serial filter.
		/// </summary>
		public DataSet FetchAllProductListDS()
		{
			DataSet dsProductRecords = null;

			try 
			{
				dsProductRecords = productDAO.FetchAllProductList();
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsProductRecords;
		}
		
		/// <summary>
		/// Starts from an empty string, so on failure the caller gets an empty string rather than
		/// an exception.
		/// </summary>
		public string FetchProductFamilyForSerialNo(string strSerialNo)
		{
			string strProductFamily = "";

			try 
			{
				strProductFamily = productDAO.FetchProductFamilyForSerialNo(strSerialNo);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return strProductFamily;
		}

		/// <summary>
		/// Unmapped form of FetchManufacturer; returns null on failure.
		/// </summary>
		public DataSet FetchManufacturerDS(string SNPrefix, int SNRange)
		{
			DataSet dsManufacturerRecords = null;

			try 
			{
				dsManufacturerRecords = manufacturerDAO.FetchManufacturer(SNPrefix, SNRange);
			} 
			catch(Exception ex) 
			{
				ExceptionWriter.WriteToLog(
					1, 
					3002, 
					MethodBase.GetCurrentMethod().Name, 
					ex.Message);

			}

			return dsManufacturerRecords;
		}
	}
}
