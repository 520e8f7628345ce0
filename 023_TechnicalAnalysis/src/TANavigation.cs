/*
 * Turns a template or session dataset into one flat row per system, carrying the system's name and
 * System_Id, its Inspections_Id and the type taken from the parent inspections row. GetTA(string)
 * gets the dataset either from TAXMLAccess.ReadXML, which also stores it in TACommon.dsTA, or,
 * when given the BOOKMARK marker, from TACommon.dsTA itself; GetTA(DataSet) skips that step. Both
 * build the table into the field dtTAInspectionItems and return it, and on any exception they log
 * the error and return null.
 */
using System;
using System.Data;
using TechnicalAnalysis.Literals;

namespace TechnicalAnalysis
{
    public class TANavigation
    {
        //Fill a datatable with the inspection 
        private DataTable dtTAInspectionItems = null;

        #region GetTAInspection
        /*===============================================================================================================
        * Method Name    : GetTA
        * Description    : This method helps to take all the available inspections from the product family
        * Parameter      : string strXMLFile - XML Source path from which the database content are taken in.
        * Return Value   : DataTable - A table which contains all the inspections.
         ================================================================================================================*/
        public DataTable GetTA(string strXMLFile)
        {
            try
            {
                DataSet dsTASystems = new DataSet();

                // Any value other than Constants.lrlBookmark is treated as a file path.
                if (strXMLFile != Constants.lrlBookmark)
                {
                    TAXMLAccess oTaXML = new TAXMLAccess();
                    // ReadXML logs the error and returns null when the file cannot be read, and
                    // the null check below catches that.
                    dsTASystems = oTaXML.ReadXML(strXMLFile);
                }
                else if (strXMLFile == Constants.lrlBookmark)
                {
                    dsTASystems = TACommon.dsTA;
                }

                if (dsTASystems != null)
                {
                    DataTable dtTAInspections = new DataTable();
                    //Read Data Tables from the Data set.
                    dtTAInspections = dsTASystems.Tables[DataNames.lrlInspections];
                    DataTable dtTASystem = new DataTable();
                    // If the dataset has no system or inspections table, the indexer gives null
                    // and the loop or Select below throws, which ends in the catch block.
                    dtTASystem = dsTASystems.Tables[DataNames.lrlSystem];

                    // Create a DataTable with structure similar to "Inspection" table with Type Col
                    dtTAInspectionItems = new DataTable();
                    // Inspections_Id and System_Id are typed int, so each value assigned from the
                    // source rows must convert to an integer or the assignment throws.
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlType, typeof(string)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlInspections_Id, typeof(int)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlNameAS, typeof(string)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlSystemID, typeof(int)));

                    //Loop through the system table
                    foreach (DataRow systemRow in dtTASystem.Rows)
                    {
                        DataRow writeRow = dtTAInspectionItems.NewRow();
                        //Get the corresponding inspections_ids
                        DataRow[] dtTAInspectionRows = dtTAInspections.Select(DataColumns.lrlInspections_Id + "=" + systemRow[DataColumns.lrlInspections_Id]);
                        // The Select above builds a filter such as Inspections_Id=2 from the
                        // system row's value. Only the first matching inspections row is used, and
                        // a system with no matching row throws IndexOutOfRangeException here,
                        // which is logged and returned as null.
                        writeRow[DataColumns.lrlType] = dtTAInspectionRows[0][DataColumns.lrlType].ToString();
                        writeRow[DataColumns.lrlInspections_Id] = systemRow[DataColumns.lrlInspections_Id];
                        writeRow[DataColumns.lrlNameAS] = systemRow[DataColumns.lrlNameAS];
                        writeRow[DataColumns.lrlSystemID] = systemRow[DataColumns.lrlSystemID];

                        // Rows keep the order of the system table.
                        dtTAInspectionItems.Rows.Add(writeRow);
                    }
                }
                return dtTAInspectionItems;
            }
            catch (Exception ex)
            {
                // Logs module 1005 (TANavigation) and error 3006 (DataOperation) with the method
                // name GetTA.
                ExceptionWriter.WriteToLog((int)BusinessModules.TANavigation, (int)ErrorTypes.DataOperation, MethodName.lrlGetTA, ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Performs the same build as GetTA(string) on a dataset already in hand: it reads no file,
        /// makes no BOOKMARK check, and leaves TACommon.dsTA unchanged.
        /// </summary>
        public DataTable GetTA(DataSet dsTASystems) 
        {
            try
            {
                if (dsTASystems != null)
                {
                    DataTable dtTAInspections = new DataTable();
                    //Read Data Tables from the Data set.
                    dtTAInspections = dsTASystems.Tables[DataNames.lrlInspections];
                    DataTable dtTASystem = new DataTable();
                    dtTASystem = dsTASystems.Tables[DataNames.lrlSystem];

                    // Create a DataTable with structure similar to "Inspection" table with Type Col
                    dtTAInspectionItems = new DataTable();
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlType, typeof(string)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlInspections_Id, typeof(int)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlNameAS, typeof(string)));
                    dtTAInspectionItems.Columns.Add(new DataColumn(DataColumns.lrlSystemID, typeof(int)));

                    //Loop through the system table
                    foreach (DataRow systemRow in dtTASystem.Rows)
                    {
                        DataRow writeRow = dtTAInspectionItems.NewRow();
                        //Get the corresponding inspections_ids
                        DataRow[] dtTAInspectionRows = dtTAInspections.Select(DataColumns.lrlInspections_Id + "=" + systemRow[DataColumns.lrlInspections_Id]);
                        // As above, the first inspections row whose Inspections_Id equals the
                        // system's supplies the type; no match throws and yields null.
                        writeRow[DataColumns.lrlType] = dtTAInspectionRows[0][DataColumns.lrlType].ToString();
                        writeRow[DataColumns.lrlInspections_Id] = systemRow[DataColumns.lrlInspections_Id];
                        writeRow[DataColumns.lrlNameAS] = systemRow[DataColumns.lrlNameAS];
                        writeRow[DataColumns.lrlSystemID] = systemRow[DataColumns.lrlSystemID];

                        dtTAInspectionItems.Rows.Add(writeRow);
                    }
                }
                return dtTAInspectionItems;
            }
            catch (Exception ex)
            {
                ExceptionWriter.WriteToLog((int)BusinessModules.TANavigation, (int)ErrorTypes.DataOperation, MethodName.lrlGetTA, ex.Message);
                return null;
            }
        }
        //End GetTAInspection
    }
    #endregion    
}
