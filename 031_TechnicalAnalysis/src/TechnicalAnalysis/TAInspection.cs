/*
 * Builds a DataTable of tests for one inspection ID and one system ID, reading everything from the
 * shared TACommon.dsTA data set. Both GetTests overloads follow the same path. They choose a
 * column layout from the system's name and from how many column definitions match the inspection.
 * They add a unique ID column, then copy the system's test rows in a shape chosen by inspection ID
 * and system. The table being built is kept in dtTests, and each call replaces it. Any exception
 * is logged through ExceptionWriter and becomes a null result, so callers must check for null.
 */
using System;
using System.Data;
using System.Reflection;
using System.Windows.Forms;
using Bellatec.TA.BusinessLayer;

namespace TechnicalAnalysis
{
    public class TAInspection
    {
        /// <summary>
        /// Holds the table from the most recent GetTests call; each call starts a new DataTable
        /// here rather than clearing the previous one, so a table handed out earlier is not changed
        /// by a later call.
        /// </summary>
        private DataTable dtTests = null;
        private InspectionManager inspectionManager = new InspectionManager();
        public TAInspection()
        {
        }

        /// <summary>
        /// Fills rows only for inspection IDs 0 and 1. The OSS system, and ID 0 on any other
        /// system, get status, description, comments and repair text. ID 1 on other systems also
        /// gets units and the four decimal measurements. Any other ID returns the table with its
        /// columns but no rows.
        /// </summary>
        public DataTable GetTests(int intInspectionId, int intSystemId)
        {
            try
            {
                // Create a new datatable.
                dtTests = new DataTable(TACommonDBString.strTblTATests);
                // Each Select below builds its filter by appending an ID to a prefix constant, and
                // each result is read at index 0. An inspection with no column entry, or an
                // unknown system ID, therefore throws IndexOutOfRangeException, and the catch
                // returns null.
                if (TACommon.dsTA != null)
                {
                    // columns associated with this system
                    DataRow[] rowColumns = TACommon.dsTA.Tables[TACommonDBString.strTblCols].Select(TACommonDBString.strInspectionID2 + intInspectionId);
                    // Get the number of columns to display.
                    DataRow[] rowCols = TACommon.dsTA.Tables[TACommonXMLString.strEleCol].Select(TACommonDBString.strColumnID2 + rowColumns[0][TACommonDBString.strColumnID] + TACommon.strEndQuote);
                    DataRow[] rowSys = TACommon.dsTA.Tables[TACommonDBString.strTblSystem].Select(TACommonDBString.strSystemID + intSystemId);
                    string strSys = rowSys[0][TACommonDBString.strFldName].ToString();
                    // The system name alone decides the OSS case. For other systems, the number of
                    // matching column definitions picks the layout: exactly 4 gives the four text
                    // columns, and any other count, including 0, gives nine columns (the text ones
                    // plus units and four decimals).
                    if (strSys == TACommon.strSysNameOSS)
                    {
                        // Add the appropriate table columns to the data table depending on the
                        // inspection type and system type.
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc,typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                    }
                    else if (rowCols.Length == 4)
                    {
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                    }
                    else
                    {
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColUnits,typeof(System.String));
                        // The measurement columns are typed Decimal, so values copied into them
                        // are converted on assignment, and a source value that cannot be converted
                        // throws into the catch.
                        dtTests.Columns.Add(TACommonDBString.strColObservation,typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColSpecification,typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColPlusTol,typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColMinusTol,typeof(System.Decimal));
                    }
                    // Add the hidden column to the data table.
                    dtTests.Columns.Add(TACommonDBString.strColID);
                    // Set the primary field in the table to the ID field.
                    dtTests.Columns[TACommonDBString.strColID].Unique = true;

                    // Perform a query on the data set to
                    // populate the data table with the tests
                    // for the selected system and inspection type.
                    DataRow[] rowTests = TACommon.dsTA.Tables[TACommonDBString.strTblTest].Select(TACommonDBString.strSystemID + intSystemId);
                    // The OSS system gets the same four text fields whether the inspection is 0 or
                    // 1, which matches the four-column layout it always receives above.
                    if ((intInspectionId == 0 ||
                        intInspectionId == 1) &&
                        strSys == TACommon.strSysNameOSS)
                    {
                        foreach (DataRow drTest in rowTests)
                        {
                            DataRow newDR = dtTests.NewRow();
                            newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                            newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                            newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                            newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                            newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                            // Rows.Add enforces the unique ID column, so two selected tests with
                            // the same test ID make it throw, and the whole call returns null.
                            dtTests.Rows.Add(newDR);
                        }
                    }
                    else if (intInspectionId == 0 && strSys != TACommon.strSysNameOSS)
                    {
                        foreach (DataRow drTest in rowTests)
                        {
                            DataRow newDR = dtTests.NewRow();
                            newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                            newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                            newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                            newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                            newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                            dtTests.Rows.Add(newDR);
                        }
                    }
                    else if (intInspectionId == 1 && strSys != TACommon.strSysNameOSS)
                    {
                        // Used for inspection 1 on systems other than OSS. Status, description and
                        // units are copied first, then the four measurements, then comments,
                        // repair text and the ID.
                        foreach (DataRow drTest in rowTests)
                        {
                            DataRow newDR = dtTests.NewRow();
                            newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                            newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                            newDR[TACommonDBString.strColUnits] = drTest[TACommonDBString.strColUnits];
                            // DBNull prints as an empty string, so a missing measurement is stored
                            // as 0 here. For example, a blank plus tolerance shows as 0 rather
                            // than empty, and every measurement cell in this overload holds a
                            // number.
                            if (drTest[TACommonDBString.strColObservation].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColObservation] = 0;
                            }
                            else
                            {
                                newDR[TACommonDBString.strColObservation] = drTest[TACommonDBString.strColObservation];
                            }
                            if (drTest[TACommonDBString.strColSpecification].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColSpecification] = 0;
                            }
                            else
                            {
                                newDR[TACommonDBString.strColSpecification] = drTest[TACommonDBString.strColSpecification];
                            }
                            if (drTest[TACommonDBString.strColPlusTol].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColPlusTol] = 0;
                            }
                            else
                            {
                                newDR[TACommonDBString.strColPlusTol] = drTest[TACommonDBString.strColPlusTol];
                            }
                            if (drTest[TACommonDBString.strColMinusTol].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColMinusTol] = 0;
                            }
                            else
                            {
                                newDR[TACommonDBString.strColMinusTol] = drTest[TACommonDBString.strColMinusTol];
                            }
                            newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                            newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                            newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                            dtTests.Rows.Add(newDR);
                        }
                    }
                }
                // Turning off AllowDelete on the default view stops rows being removed through
                // that view, such as from a grid bound to it; adding and editing rows are left as
                // they were.
                dtTests.DefaultView.AllowDelete = false;
                // Sets the ID column's mapping to Hidden after the rows are copied; its values
                // stay in each row alongside the visible fields.
                dtTests.Columns[TACommonDBString.strColID].ColumnMapping = MappingType.Hidden;
                return dtTests;
            }
            catch (Exception ex)
            {
                // Both overloads log the same method name, GetTests, plus the exception message.
                // Callers get null rather than the partly built table, although dtTests still
                // refers to that partial table.
                ExceptionWriter.WriteToLog((int)ErrorLogMessage.eProgramError, (int)ErrorLogOption.Error,
                    MethodBase.GetCurrentMethod().Name, ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Follows the same approach as the first overload, with a units-type column in the
        /// nine-column layout and a Boolean template column on every row. For OSS, inspection IDs
        /// 0, 1 and 2 fill rows. For other systems, ID 1 gives the measured layout, and IDs 0, 2
        /// and 3 give the four text fields.
        /// </summary>
        public DataTable GetTests(int intInspectionId, int intSystemId, string productTypes, string serialNo, string segmentName, string categoryName)
        {
            try
            {
                // Create a new datatable.
                dtTests = new DataTable(TACommonDBString.strTblTATests);
                // When the shared data set is loaded, the same rules as the first overload apply
                // here. The filters append an ID, each result is read at index 0, and an empty
                // match ends in the catch.
                if (TACommon.dsTA != null)
                {
                    // columns associated with this system
                    DataRow[] rowColumns = TACommon.dsTA.Tables[TACommonDBString.strTblCols].Select(TACommonDBString.strInspectionID2 + intInspectionId);
                    // Get the number of columns to display.
                    DataRow[] rowCols = TACommon.dsTA.Tables[TACommonXMLString.strEleCol].Select(TACommonDBString.strColumnID2 + rowColumns[0][TACommonDBString.strColumnID] + TACommon.strEndQuote);
                    DataRow[] rowSys = TACommon.dsTA.Tables[TACommonDBString.strTblSystem].Select(TACommonDBString.strSystemID + intSystemId);
                    string strSys = rowSys[0][TACommonDBString.strFldName].ToString();
                    // The layout choice is the same as in the first overload. Only the long layout
                    // differs, adding the units-type column ahead of units.
                    if (strSys == TACommon.strSysNameOSS)
                    {
                        // Add the appropriate table columns to the data table depending on the
                        // inspection type and system type.
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                    }
                    else if (rowCols.Length == 4)
                    {
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                    }
                    else
                    {
                        dtTests.Columns.Add(TACommonDBString.strColStatus, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColDesc, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColComments, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColRepairRec, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColUnitsType, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColUnits, typeof(System.String));
                        dtTests.Columns.Add(TACommonDBString.strColObservation, typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColSpecification, typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColPlusTol, typeof(System.Decimal));
                        dtTests.Columns.Add(TACommonDBString.strColMinusTol, typeof(System.Decimal));
                    }
                    // Add the hidden column to the data table.
                    dtTests.Columns.Add(TACommonDBString.strColID);
                    // Add the hidden Template field to the data table.
                    dtTests.Columns.Add(TACommonDBString.strTemplateData, typeof(System.Boolean));

                    // Set the primary field in the table to the ID field.
                    dtTests.Columns[TACommonDBString.strColID].Unique = true;

                    // Perform a query on the data set to
                    // populate the data table with the tests
                    // for the selected system and inspection type.
                    DataRow[] rowTests = TACommon.dsTA.Tables[TACommonDBString.strTblTest].Select(TACommonDBString.strSystemID + intSystemId);
                    // Inspection 3 is left out of this test, so the OSS system gets no rows for
                    // it. The later branch that does accept 3 skips OSS.
                    if ((intInspectionId == 0 ||
                        intInspectionId == 1 || intInspectionId == 2) &&
                        strSys == TACommon.strSysNameOSS)
                    {
                        foreach (DataRow drTest in rowTests)
                        {
                            DataRow newDR = dtTests.NewRow();
                            newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                            newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                            newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                            newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                            newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                            // Copies the template flag when the source test table has that column,
                            // and otherwise sets true. Rows from a test table without the column
                            // still get a value instead of DBNull.
                            if (drTest.Table.Columns.Contains(TACommonDBString.strTemplateData))
                                newDR[TACommonDBString.strTemplateData] = drTest[TACommonDBString.strTemplateData];
                            else
                                newDR[TACommonDBString.strTemplateData] = true;

                            dtTests.Rows.Add(newDR);
                        }
                    }
                    else if (intInspectionId == 1 && strSys != TACommon.strSysNameOSS)
                    {
                        // Used for inspection 1 on systems other than OSS. This branch fills units
                        // type and units as well as the measurements, comments, repair text, ID
                        // and template flag.
                        foreach (DataRow drTest in rowTests)
                        {
                            DataRow newDR = dtTests.NewRow();
                            newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                            newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                            newDR[TACommonDBString.strColUnitsType] = drTest[TACommonDBString.strColUnitsType];
                            newDR[TACommonDBString.strColUnits] = drTest[TACommonDBString.strColUnits];
                            // Unlike the first overload, an empty measurement is skipped rather
                            // than written as 0. The cell keeps its DBNull default, so blank
                            // observations, specifications and tolerances stay blank in the table.
                            if (!drTest[TACommonDBString.strColObservation].ToString().Equals(""))
                            {

                                newDR[TACommonDBString.strColObservation] = drTest[TACommonDBString.strColObservation];
                            }
                            if (!drTest[TACommonDBString.strColSpecification].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColSpecification] = drTest[TACommonDBString.strColSpecification];
                            }
                            if (!drTest[TACommonDBString.strColPlusTol].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColPlusTol] = drTest[TACommonDBString.strColPlusTol];
                            }
                            if (!drTest[TACommonDBString.strColMinusTol].ToString().Equals(""))
                            {
                                newDR[TACommonDBString.strColMinusTol] = drTest[TACommonDBString.strColMinusTol];
                            }
                            newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                            newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                            newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                            // Same template rule as the OSS branch: use the source value if the
                            // column exists, otherwise true.
                            if (drTest.Table.Columns.Contains(TACommonDBString.strTemplateData))
                                newDR[TACommonDBString.strTemplateData] = drTest[TACommonDBString.strTemplateData];
                            else
                                newDR[TACommonDBString.strTemplateData] = true;

                            dtTests.Rows.Add(newDR);
                        }


                    }
                    else if (intInspectionId == 0 ||
                        intInspectionId == 2 ||
                        intInspectionId == 3)
                    {
                        // Inspection 0 or 2 on OSS was already taken by the first branch, so in
                        // practice this check only keeps OSS out when the inspection is 3.
                        if (strSys != TACommon.strSysNameOSS)
                        {
                            // Copies the four text fields, the ID and the template flag. When the
                            // nine-column layout was chosen, the units, units-type and measurement
                            // cells are not set and stay DBNull.
                            foreach (DataRow drTest in rowTests)
                            {
                                DataRow newDR = dtTests.NewRow();
                                newDR[TACommonDBString.strColStatus] = drTest[TACommonDBString.strColStatus];
                                newDR[TACommonDBString.strColDesc] = drTest[TACommonDBString.strColDesc];
                                newDR[TACommonDBString.strColComments] = drTest[TACommonDBString.strColComments];
                                newDR[TACommonDBString.strColRepairRec] = drTest[TACommonDBString.strColRepairRec];
                                newDR[TACommonDBString.strColID] = drTest[TACommonDBString.strTestID];
                                if (drTest.Table.Columns.Contains(TACommonDBString.strTemplateData))
                                    newDR[TACommonDBString.strTemplateData] = drTest[TACommonDBString.strTemplateData];
                                else
                                    newDR[TACommonDBString.strTemplateData] = true;

                                dtTests.Rows.Add(newDR);
                            }
                        }
                    }
                }
                // These view and mapping settings are applied even when no branch added rows, so
                // an empty but successful result has the same settings as a filled one.
                dtTests.DefaultView.AllowDelete = false;
                dtTests.Columns[TACommonDBString.strColID].ColumnMapping = MappingType.Hidden;
                return dtTests;
            }
            catch (Exception ex)
            {
                // Logs the same way as the other overload; the logged name does not say which
                // GetTests overload failed.
                ExceptionWriter.WriteToLog((int)ErrorLogMessage.eProgramError, (int)ErrorLogOption.Error,
                    MethodBase.GetCurrentMethod().Name, ex.Message);
                // Null is the only failure signal; the exception itself is not rethrown.
                return null;
            }
        }
    }
}
