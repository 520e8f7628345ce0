#region Using Directives
using System;
using System.Data;
using System.Xml;
using System.Xml.Serialization;
using System.Reflection;
using Bellatec.ServiceReport.Utility;

#endregion Using Directives

namespace Bellatec.ServiceReport.BusinessLayer
{
    /// <summary>
    /// Represents a Truck XML Object
    /// </summary>
    internal class Truck : BusinessBase
    {
        #region Constant Declaration

        /// <summary>
        /// WOID is appended as a number, so the filter is always the integer work order ID.
        /// </summary>
        private const string QUERY_SELECT = " SELECT ID, WOID, VIN, CabType, VehicleConfig, DeliveryDate, Manufacturer, Model, DeliveryDateIsSet" +
                                                        " FROM Truck" +
                                                        " WHERE WOID = ";
        #endregion Constant Declaration

        #region Class Variables

        private DataTable mDataTable; //Datatable Object for this instance
        private Data.DataAccess mDataAccess;
        String strDBLoc = RegHelper.GetDBLocation();
        private int m_nWOID;
        private bool fileOperationSucceeded;

        #endregion Class Variables

        #region Constructor
        /// <summary>
        /// Constructor
        /// </summary>
        public Truck()
        {
            RetrieveFromDB();
        }

        #endregion Constructor

        #region Property

        #region TruckTable
        /// <summary>
        /// Gets the value for this Instance
        /// </summary>
        public DataTable TruckTable
        {
            get { return mDataTable; }
        }
        #endregion TruckTable

        #region WOID
        /// <summary>
        /// Gets the Work Order ID for this instance
        /// </summary>
        public int WOID
        {
            get { return m_nWOID; }
            set { m_nWOID = value; }
        }
        #endregion WOID

        #region FileOperationSucceeded
        /// <summary>
        /// Gets or sets the Value for FileOperationSucceeded
        /// </summary>
        public bool FileOperationSucceeded
        {
            get
            {
                return fileOperationSucceeded;
            }
            set
            {
                fileOperationSucceeded = value;
            }
        }

        #endregion FileOperationSucceeded

        #endregion Property

        #region Methods

        #region I/O Methods

        #region GetData
        /// <summary>
        /// Gets this instance of Truck object
        /// </summary>
        /// <returns>DataTable Object of Truck</returns>
        public DataTable GetData()
        {
            return mDataTable;
        }

        #endregion GetData

        #region SetData
        /// <summary>
        /// Sets the Data to the Truck instance
        /// </summary>
        /// <param name="dtReportHeader"></param>
        public void SetData(DataTable dtReportHeader)
        {
            fileOperationSucceeded = false; //Set if the object gets the update without errors

            //Unsubscribe the event while clearing and updating the table
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);

            try
            {
                DataRow row = mDataTable.NewRow();

                // Only the first source row is used. An empty source table throws, which is logged
                // and leaves the old row in place.
                DataRow sourceRow = dtReportHeader.Rows[0];
                row.BeginEdit();

                row["CabType"] = DBHelper.GetColumnValueAtRow(sourceRow, "CABTYPE", true, DBNull.Value);
                row["VehicleConfig"] = DBHelper.GetColumnValueAtRow(sourceRow, "VEHICLECONFIG", true, DBNull.Value);
                row["VIN"] = DBHelper.GetColumnValueAtRow(sourceRow, "VIN", true, DBNull.Value);
                // Defaults the date to today with DeliveryDateIsSet false, so the XML writes an
                // empty date unless a date parsed below.
                row["DeliveryDate"] = DateTime.Today;
                row["Manufacturer"] = DBHelper.GetColumnValueAtRow(sourceRow, "TRUCKMAKE", true, DBNull.Value);
                row["Model"] = DBHelper.GetColumnValueAtRow(sourceRow, "TRUCKMODEL", true, DBNull.Value);
                row["DeliveryDateIsSet"] = false;

                try
                {
                    string strTemp = DBHelper.GetColumnValueAtRow(sourceRow, "DELIVERYDATE", true, DBNull.Value).ToString();
                    if (strTemp.Length > 0)
                    {
                        row["DeliveryDate"] = DateTime.Parse(strTemp);
                        // The flag is set only after the parse succeeds. A bad date keeps today
                        // with the flag false.
                        row["DeliveryDateIsSet"] = true;
                    }
                }
                catch (Exception ex)
                {
                    ExceptionWriter.WriteToDBLog(1019, 3009, MethodBase.GetCurrentMethod().Name, ex.Message);
                }

                row.EndEdit();
                for (int i = mDataTable.Rows.Count - 1; i >= 0; i--)
                {
                    if (mDataTable.Rows[i].RowState != DataRowState.Deleted)
                        mDataTable.Rows[i].Delete();
                }
                mDataTable.Rows.InsertAt(row, 0);

                fileOperationSucceeded = true; //Data is updated without any error
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1019, 3009, MethodBase.GetCurrentMethod().Name, e.Message);
            }

            //Subscribe the event after clearing and updating the table
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
        }
        #endregion SetData

        #region GetXML
        /// <summary>
        /// To get the XML for the Truck data
        /// </summary>
        /// <returns>XML Contents</returns>
        public string GetXML(bool forPrint)
        {
            try
            {
                fileOperationSucceeded = false; //Set if the XML Data is successfully generated 

                //Unsubscribe the event while processing
                mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);

                XmlDocument xmlDoc = new XmlDocument();
                XMLHelper.AddDocumentElement2XmlDoc(ref xmlDoc, "REPHEADER");

                // Relies on RetrieveFromDB having always added a row. After a failed SetData left
                // no live row first, this throws and returns an empty string.
                DataRow row = mDataTable.Rows[0];

                // An unset or null flag writes an empty element, whatever is in DeliveryDate.
                if (row["DeliveryDateIsSet"] == DBNull.Value || (bool)row["DeliveryDateIsSet"] == false)
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "DELIVERYDATE", "");
                else if (forPrint)
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "DELIVERYDATE", DBHelper.FormatDateLocal(row["DeliveryDate"]));
                else
                    XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "DELIVERYDATE", DBHelper.FormatDate(row["DeliveryDate"]));
                XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "VIN", row["VIN"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "CABTYPE", row["CabType"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "VEHICLECONFIG", row["VehicleConfig"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "TRUCKMAKE", row["Manufacturer"].ToString());
                XMLHelper.AddElement2XmlDocumentElement(ref xmlDoc, "TRUCKMODEL", row["Model"].ToString());

                //Subscribe the event after completing the process
                mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);

                fileOperationSucceeded = true; //XML Data generated without any error

                // Returns only the inner elements with no REPHEADER wrapper, so the caller can
                // place them inside another document.
                return xmlDoc.DocumentElement.InnerXml;

            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1019, 3004, MethodBase.GetCurrentMethod().Name, e.Message);

                // The handler stays detached after a failure here.
                return string.Empty;
            }
        }
        #endregion GetXML

        #region SaveToDB
        /// <summary>
        /// Save this instance to Database
        /// </summary>
        public void SaveToDB()
        {
            fileOperationSucceeded = false; //Set if the data is saved without errors
            try
            {
                foreach (DataRow row in mDataTable.Rows)
                {
                    if (row.RowState != DataRowState.Deleted) row["WOID"] = m_nWOID;
                }
                // Rows added by SetData are inserted, and the new ID only shows after the reload.
                mDataAccess.Update();
                fileOperationSucceeded = true; //Data is saved without any error
                //when you update, the newly added records assume new ID. Therefore, refresh
                RetrieveFromDB();
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToDBLog(1019, 3002, MethodBase.GetCurrentMethod().Name, e.Message);
            }
        }
        #endregion SaveToDB

        #region RetrieveFromDB
        /// <summary>
        /// Retrieve this instance from Database
        /// </summary> 
        public void RetrieveFromDB()
        {

            // No try block here, unlike SegmentInfo. A load failure in the constructor reaches the
            // caller.
            string query = CreateSelectQuery();
            mDataAccess = new Data.DataAccess(strDBLoc, query, "ID");
            mDataTable = mDataAccess.DataTable;
            mDataTable.TableName = "Truck";

            //Unsubscribe the event while retrieving
            mDataTable.RowChanged -= new DataRowChangeEventHandler(mDataTable_RowChanged);

            mDataAccess.Retrieve();
            // A new work order gets one unsaved placeholder row, so row zero always exists. It is
            // added while the handler is detached, so it does not mark the object dirty.
            if (mDataTable.Rows.Count == 0)
            {
                mDataTable.Rows.Add(mDataTable.NewRow());
                mDataTable.Rows[0]["DeliveryDateIsSet"] = false;
                mDataTable.Rows[0]["DeliveryDate"] = DateTime.Today;
            }

            //Subscribe the event after retrieving
            mDataTable.RowChanged += new DataRowChangeEventHandler(mDataTable_RowChanged);
        }

        #endregion RetrieveFromDB

        #region CreateSelectQuery
        /// <summary>
        /// Create the Query String for selecting a record
        /// </summary>  
        /// <returns>Query String</returns>
        private string CreateSelectQuery()
        {
            string query = QUERY_SELECT + m_nWOID;
            return query;
        }

        #endregion CreateSelectQuery

        #endregion I/O Methods

        #region EventHandlers

        private void mDataTable_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            MarkDirty();

        }
        #endregion EventHandlers


        #endregion Method
    }
}
