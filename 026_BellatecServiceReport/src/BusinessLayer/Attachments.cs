/*
 * Keeps the attachment rows of one work order in a DataTable, loaded by a query filtered on WOID,
 * while each file's bytes sit as a blob in the AttachmentObjects table, linked by AttachmentOID.
 * SetData replaces the rows from an incoming table of base64 file data, storing each blob first.
 * GetXML goes the other way, reading every blob back into a base64 FILEDATA node and writing image
 * files to a temporary folder. SaveToDB stamps WorkOrderID onto the rows, pushes the changes and
 * reloads. Row-change handlers mark the object dirty and are detached during bulk loads, and most
 * methods log errors instead of throwing.
 */
using System;
using System.Data;
using System.IO;
using System.Reflection;
using System.Text;
using System.Xml;

using Bellatec.ServiceReport;							//my database helpers
using Bellatec.ServiceReport.Utility;					//my Utility class
using Bellatec.ServiceReport.Data;						//namespace for data access layer class

namespace Bellatec.ServiceReport.BusinessLayer
{
	internal class Attachments : BusinessBase
	{
		// Text for the SELECT query
		const string QUERY = "SELECT ID, WOID, Filename, FileSize, ModifiedTime, Description, Title, AttachmentOID From Attachments WHERE WOID = ";

		//string constants
		const string ATTACHMENT_RECORD_ERR = "The Attachment record has some errors";

		//DataTable and Access objects for the database access
		private DataTable						mDataTable = null;
		private Bellatec.ServiceReport.Data.DataAccess		mDataAccess;

		//get the DBlocation from the registry for all methods to use
		private string strDBLoc = RegHelper.GetDBLocation();
		/// <summary>
		/// Both filters the load query and is stamped onto rows by SaveToDB; setting it does not
		/// reload, so RetrieveFromDB must be called afterwards.
		/// </summary>
		private int mintWorkOrderID = 0;

		//member to hold the path for the attachment preview html
		private string strPreviewHTMLPath = "";

		/// <summary>
		/// Reset to false at the start of GetXML, SetData and SaveToDB, and set true only when they
		/// reach their end without an exception.
		/// </summary>
		private bool fileOperationSucceeded = false;

		public Attachments()
		{
			mintWorkOrderID = 0;
			// Runs with work order ID 0, so a real work order is loaded only after WorkOrderID is
			// set and RetrieveFromDB is called again.
			RetrieveFromDB();
			//get temp preview attachment file
			strPreviewHTMLPath = RegHelper.GetTemporaryHTMLFolder() + "Attachment.html";
		}

		~Attachments()
		{
		}

		#region Properties

		public int WorkOrderID
		{
			get
			{
				return this.mintWorkOrderID;
			}
			set
			{
				this.mintWorkOrderID = value;
			}
		}

		/// <summary>
		/// RetrieveFromDB replaces this table object, so a reference held before SaveToDB no longer
		/// reflects the reloaded data.
		/// </summary>
		public DataTable AttachmentTable
		{
			get
			{
				return mDataTable;
			}
		}

		public string PreviewHTMLFilePath
		{
			get
			{
				return this.strPreviewHTMLPath;
			}
		}

		public bool FileOperationSucceeded
		{
			get
			{
				return this.fileOperationSucceeded;
			}
			set
			{
				this.fileOperationSucceeded = value;
			}
		}

		#endregion

		#region Setter metods
		//Custom function	GetXML
		//Write the attachment information in XML format
		//Add the FILEDATA node which contains the file data as base64 text
		//
		public string GetXML(bool forPrint)
		{
			fileOperationSucceeded = false;

			int iImageCount = 0;
			try
			{
				XmlDocument docXML = new XmlDocument();		//to hold xml data
				XMLHelper.AddDocumentElement2XmlDoc(ref docXML, "ATTACHMENTS");
				// Deleted rows are skipped because their column values can no longer be read.
				foreach (DataRow dRow in mDataTable.Rows)
				{
					if (dRow.RowState != DataRowState.Deleted)
					{
						XmlElement xmlElem1 = XMLHelper.AddElement2XmlDocumentElement(ref docXML, "ATTACHMENT");
						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "FILENAME", dRow["Filename"].ToString());
						// Takes the text after the last dot, so "report.v2.pdf" gives "pdf"; with
						// no dot, -1 + 1 = 0 and the whole filename becomes the extension.
						int startIndex = dRow["Filename"].ToString().LastIndexOf(".") + 1;
						string ext = dRow["Filename"].ToString().Substring(startIndex);
						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "EXTENSION", ext);
						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "SIZE", dRow["FileSize"].ToString());
						// The default date is written into the table itself, so exporting can fire
						// RowChanged and mark the object dirty.
						if (dRow["ModifiedTime"] == DBNull.Value)
						{
							dRow["ModifiedTime"] = DateTime.Today;
						}
						if (forPrint)
						{
							XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "TIMESTAMP", DBHelper.FormatDateTimeLocal(dRow["ModifiedTime"].ToString()));
						}
						else
						{
							XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "TIMESTAMP", DBHelper.FormatDateTime(dRow["ModifiedTime"].ToString()));
						}
						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "DESCRIPTION", dRow["Description"].ToString());
						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "TITLE", dRow["Title"].ToString());

						int nIndex = System.Convert.ToInt32(dRow["AttachmentOID"].ToString());
						byte[] bFileData;
						// A single unreadable blob aborts the whole export, and the catch returns
						// an empty string.
						if (!GetAttachmentFromDB(out bFileData, nIndex))
						{
							throw new Exception("Could not get attached file out of the database");
						}
						// InsertLineBreaks wraps the base64 text every 76 characters.
						string sFileData = System.Convert.ToBase64String(bFileData, Base64FormattingOptions.InsertLineBreaks);

						XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "FILEDATA", sFileData);

						// Only images advance iImageCount, so the image files are numbered 0, 1, 2
						// in image order. A failed save still adds IMGFILE with an empty path and
						// does not stop the export.
						if (this.IsImageType(ext))
						{
							string sImageFile = this.SaveImageToFile(nIndex, false, ext, iImageCount);
							iImageCount++;
							XMLHelper.AddChildElement2XmlElement(ref xmlElem1, "IMGFILE", sImageFile);
						}
					}
				}
				fileOperationSucceeded = true;
				return (docXML.InnerXml);
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
				return string.Empty;
			}
		}

		//Custom function	SetData
		//Parse the DataTable
		//for each given WO, we have multiple attachments...so input into DataTable
		//The file data of each attachment is stored in the database
		//Files named 'digitalimage' get their extension from the file data
		public void SetData(DataTable dtAttachments)
		{
			fileOperationSucceeded = false;

			//TURN OFF CALCULATION
			mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
			//
			for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
			{
				if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
				{
					mDataTable.Rows[i].Delete();
				}
			}
			try
			{
				foreach (DataRow dRow in dtAttachments.Rows)
				{
					if (dRow.RowState != DataRowState.Deleted)
					{
						byte[] FileData = System.Convert.FromBase64String(DBHelper.GetColumnValueAtRow(dRow, "FILEDATA", true, DBNull.Value).ToString());
						int nOID;
						// The blob is stored before its row exists. A blob whose row is never
						// saved stays unreferenced until CleanUpAttachmentObjectsTable removes it.
						if (!AddAttachmentToDB(FileData, out nOID))
						{
							throw new Exception("Could not add the attachment to the database");
						}
						int nSize = FileData.Length;

						DataRow NewRow = mDataTable.NewRow();
						//Filename
						NewRow["Filename"] = DBHelper.GetColumnValueAtRow(dRow, "FILENAME", true, DBNull.Value);
						//ModifiedTime
						NewRow["ModifiedTime"] = DateTime.Today;
						//Description
						NewRow["Description"] = DBHelper.GetColumnValueAtRow(dRow, "DESCRIPTION", true, DBNull.Value);
						//AttachmentOID
						NewRow["AttachmentOID"] = nOID;
						//Filesize
						NewRow["FileSize"] = DBHelper.GetColumnValueAtRow(dRow, "SIZE", true, DBNull.Value);
						//Title
						NewRow["Title"] = DBHelper.GetColumnValueAtRow(dRow, "TITLE", true, DBNull.Value);
						// An unparseable TIMESTAMP is only logged, and the row keeps today's date
						// instead of the whole import failing.
						try
						{
							//TimeStamp
							string sTimeStamp = DBHelper.GetColumnValueAtRow(dRow, "TIMESTAMP", true, DBNull.Value).ToString();
							if(sTimeStamp.Length > 0)
							{
								NewRow["ModifiedTime"] = DateTime.Parse( sTimeStamp );
							}
						}
						catch (Exception ex)
						{
							ExceptionWriter.WriteToDBLog(1020, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
						}
						string sFilename = NewRow["Filename"].ToString();
						// For these names, the size comes from the decoded byte count and the
						// extension is sniffed from the data. For example, "digitalimage3" holding
						// GIF bytes becomes "digitalimage3.gif".
						if (sFilename.StartsWith("digitalimage"))
						{
							NewRow["FileSize"] = nSize.ToString();
							string ext = this.GetImageFormatFromFileData(FileData);
							NewRow["Filename"] = sFilename + ext;
						}


						mDataTable.Rows.Add(NewRow);
					}
				}
				fileOperationSucceeded = true;
			}
			catch (Exception ex)
			{
				// Rows added before the failure stay in the table, and the earlier rows remain
				// marked deleted.
				ExceptionWriter.WriteToDBLog(1020, 3008, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
			//TURN ON CALCULATION
			mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
			mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
		}
		 
		//By looking at the leading bytes of the File data determine the extension of the image file
		private string GetImageFormatFromFileData(byte[] filedata)
		{
			// Needs more than 10 bytes. It recognises the BM and GIF headers and JFIF at offset 6;
			// anything else, including short data, falls back to ".jpg".
			if (filedata.Length > 10)
			{
				if (filedata[0] == 'B' && filedata[1] == 'M')
				{
					return ".bmp";
				}
				if (filedata[0] == 'G' && filedata[1] == 'I' && filedata[2] == 'F')
				{
					return ".gif";
				}
				if (filedata[6] == 'J' && filedata[7] == 'F' && filedata[8] == 'I' && filedata[9] == 'F')
				{
					return ".jpg";
				}
			}
			return ".jpg";
		}

		#endregion


		#region Data access methods

		//Refresh the data from the database, called from within the DLL, after a SaveToDB
		public void RetrieveFromDB()
		{
			try
			{
				string sQuery = this.CreateSelectQuery();
				// A new DataAccess is built each time, so the query uses whatever WorkOrderID
				// holds at this moment.
				mDataAccess = new DataAccess(strDBLoc, sQuery, "");
				mDataTable = mDataAccess.DataTable;
				mDataTable.TableName = "Attachments";
				//TURN OFF CALCULATION
				mDataTable.RowChanging -= new DataRowChangeEventHandler(mDataTable_RowChanging);
				mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);
				//
				mDataAccess.Retrieve();
				//TURN ON CALCULATION
				mDataTable.RowChanging += new DataRowChangeEventHandler(mDataTable_RowChanging);
				mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		//Save the data to the database
		public void SaveToDB()
		{
			fileOperationSucceeded = false;
			try
			{
				//First of all set the WOID
				foreach (DataRow dRow in mDataTable.Rows)
				{
					if (dRow.RowState != DataRowState.Deleted)
					{
						// Rows added by SetData, or loaded under another ID, are saved under the
						// current work order.
						dRow["WOID"] = mintWorkOrderID;
					}
				}
				mDataAccess.Update();
				fileOperationSucceeded = true;
				//refresh data
				RetrieveFromDB();
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		//Create the SELECT query
		public string CreateSelectQuery()
		{
			StringBuilder strBuilder = new StringBuilder("");

			strBuilder.Append(QUERY + this.mintWorkOrderID);

			return (strBuilder.ToString());
		}

		/// <summary>
		/// The path overloads move a blob between AttachmentObjects and a file on disk, while the
		/// byte-array overloads keep it in memory. All four go through mDataAccess.
		/// </summary>
		public bool AddAttachmentToDB(string filePath, out int ID)
		{
			return (mDataAccess.AddBlobRow(filePath, out ID, "AttachmentObjects"));
		}

		public bool AddAttachmentToDB(byte[] blobData, out int ID)
		{
			return (mDataAccess.AddBlobRow(blobData, out ID, "AttachmentObjects"));
		}

		public bool GetAttachmentFromDB(string filePath, int ID)
		{
			return (mDataAccess.GetBlobRow(filePath, ID, "AttachmentObjects"));
		}

		public bool GetAttachmentFromDB(out byte[] blobData, int ID)
		{
			return (mDataAccess.GetBlobRow(out blobData, ID, "AttachmentObjects"));
		}

		public void CleanUpAttachmentObjectsTable()
		{
			// The left join leaves Attachments columns null for blobs that no attachment row
			// references, and only those blobs are deleted.
			string strQuery = "DELETE AttachmentObjects.* FROM AttachmentObjects LEFT JOIN Attachments ON [AttachmentObjects].[ID]=[Attachments].[AttachmentOID] WHERE ((([Attachments].[AttachmentOID]) Is Null))";
			try
			{
				// Opens its own Jet OLE DB connection to the registry database location instead of
				// going through mDataAccess.
				string strConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;User ID=Admin;Mode=Share Deny None;Data Source="+ RegHelper.GetDBLocation();
				OleDbHelper.ExecuteNonQuery(strConnectionString, CommandType.Text, strQuery); 
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3002, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		#endregion


		#region Data events & methods

		private void mDataTable_RowChanging(object sender, DataRowChangeEventArgs e)
		{
			switch (e.Action)
			{
				case DataRowAction.Change:
				case DataRowAction.Add:
					// On add or change, a row already flagged with errors gets this class's error
					// text, and any other row has its errors cleared.
					if (e.Row.HasErrors)
					{
						e.Row.RowError = ATTACHMENT_RECORD_ERR;
					}
					else
					{
						e.Row.ClearErrors();
					}
					break;
				default:
					break;
			}
		}

		private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
		{
			//Dirty flag will be set by each of the business objects
			MarkDirty();
		}
		#endregion

		
		//methods used when previewing attachments

		#region methods for preview HTML
		public void ClearPreviewHTML()
		{
			// Truncates the preview file so the viewer shows nothing. Unlike the other methods, a
			// write failure here is not caught.
			System.Text.Encoding UTF8 = System.Text.Encoding.UTF8;
			using (StreamWriter outfile = new StreamWriter(this.strPreviewHTMLPath, false, UTF8))
			{
				outfile.Write("");
				outfile.Flush();
				outfile.Close();
			}
		}

		//on selection change in attachments list write the Preview HTML file path
		public void WritePreviewHTML(DataRowView drv, int width, int height)
		{
			try
			{
				if (mDataTable == null || drv == null)
				{
					return;
				}

				string strHTML = "";

				DataRow row = drv.Row;
				// For a deleted row, the preview file is left unchanged.
				if (row.RowState != DataRowState.Deleted)
				{
					int nIndex = System.Convert.ToInt32(row["AttachmentOID"].ToString());
					int startIndex = row["Filename"].ToString().LastIndexOf(".") + 1;
					string ext = row["Filename"].ToString().Substring(startIndex);
					string sImageFile = "";

					if (IsImageType(ext))
					{
						// The attachment OID serves as the file index, so each attachment has its
						// own preview file and selecting it again overwrites that file.
						sImageFile = this.SaveImageToFile(nIndex, true, ext, nIndex);
						if (sImageFile == "")
						{
							throw new Exception("Could not get attached file out of the database");
						}
						// Caps the image at 70 percent of the given width, so 500 gives 350 px.
						// The expression() rule is only evaluated by older Internet Explorer,
						// which ignores max-width.
						int nWidth = (int)((float)width * 0.7);
						string sWidth = nWidth.ToString();
						string sStyle = "img {border:1px solid black; max-width:" + sWidth + "px; width: expression(this.width > " + sWidth + " ? " + sWidth + " : true); }";
						strHTML = "<html><style>" + sStyle + "</style><body><img src=\"" + sImageFile + "\"></body></html>";
					}
					else
					{
						// Writing empty HTML for non-image files clears any earlier image preview.
						strHTML = "";
					}

					System.Text.Encoding UTF8 = System.Text.Encoding.UTF8;
					using (StreamWriter outfile = new StreamWriter(this.strPreviewHTMLPath, false, UTF8))
					{
						outfile.Write(strHTML);
						outfile.Flush();
						outfile.Close();
					}
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
			}
		}

		//Boolean to determine if the file type of the image is acceptable
		private bool IsImageType(string strExtension)
		{
			// Adds a single leading dot and compares in lower case, so "JPG", ".jpg" and "jpg" all
			// match.
			strExtension = ".".ToString () + strExtension.TrimStart('.');
			switch (strExtension.ToLower())
			{
				case ".jpg":
				case ".jpeg":
				case ".gif":
				case ".png":
				case ".bmp":
					return (true);
				default:
					return (false);
			}
		}

		//Export image data into a file in the filesystem
		private string SaveImageToFile(int nID, bool bPreview, string strExtension, int nIndex)
		{
			string sImageFile = "";
			try
			{
				//Build the file path in the temporary images folder
				if (bPreview)
				{
					sImageFile = RegHelper.GetTemporaryImagesFolder() + "AttachImagePreview";
				}
				else
				{
					sImageFile = RegHelper.GetTemporaryImagesFolder() + "AttachImage";
				}
				// Builds a path such as the images folder plus "AttachImage2.png".
				sImageFile = sImageFile + nIndex.ToString () + "." + strExtension;
				if (!GetAttachmentFromDB(sImageFile, nID))
				{
					throw new Exception("Could not get attached file out of the database");
				}
			}
			catch (Exception ex)
			{
				ExceptionWriter.WriteToDBLog(1020, 3004, MethodBase.GetCurrentMethod().Name, ex.Message);
				// Callers receive an empty path on failure. WritePreviewHTML treats that as an
				// error, while GetXML does not check it.
				return "";
			}
			
			return sImageFile;
		}
		#endregion
	}
}
