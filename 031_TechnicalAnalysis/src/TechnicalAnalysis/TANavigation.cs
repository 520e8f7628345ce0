/*
 * Builds the inspection tree data for the navigation view. Either GetTA overload loads an
 * inspection data set: from an XML file, from the bookmark set held in TACommon.dsTA, or (second
 * overload) by rebuilding an XML document. That rebuild starts from the current TACommon.dsTA
 * through GenerateTAXML and merges in segments, categories, tests and parts fetched from the
 * business layer. The System rows of the loaded set are then flattened into a four-column table.
 * The rebuilt set replaces TACommon.dsTA, and the last fetched inspections and parts are left in
 * TACommon.dsInspections and TACommon.dsParts. Failures are logged and returned as null.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Data;
using System.Xml;
using System.IO;
using System.Data.OleDb;
using System.Reflection;
using System.Security.Cryptography;


namespace TechnicalAnalysis
{
    /// <summary>
    /// Keeps the last built tree table in a field, so an instance returns its previous table when a
    /// later call finds no data set.
    /// </summary>
    public class TANavigation
    {
        // Instantiate the business layer class.
        Bellatec.TA.BusinessLayer.InspectionManager inspectionManager = new Bellatec.TA.BusinessLayer.InspectionManager();
        /// <summary>
        /// Shared by both GetTA overloads. Each successful build replaces it, and it is returned as
        /// the result even when no new data set was found.
        /// </summary>
        DataTable dtTAInspectionTable;
        #region Public Methods

        /// <summary>
        /// Reads the data set named by strXMLFile, or uses the bookmarked TACommon.dsTA when the
        /// name equals the bookmark marker. Returns one row per System with its inspection type,
        /// inspection ID, name and system ID. On any exception it logs the method name and message
        /// and returns null.
        /// </summary>
        public DataTable GetTA(string strXMLFile)
        {
            DataTable dtResult;
            try
            {
                DataSet dsTA = new DataSet();
                // Any name other than the bookmark marker is treated as an XML file for
                // TAXMLAccess.ReadXML. The else-if below is its exact opposite, so exactly one
                // source is chosen.
                if (strXMLFile != TACommon.strBookMark)
                {
                    // Get TA Data from XML files (DIXML,PMXML)
                    TAXMLAccess objTAXMLAccess = new TAXMLAccess();
                    dsTA = objTAXMLAccess.ReadXML(strXMLFile);
                }
                else if (strXMLFile == TACommon.strBookMark)
                {
                    // Get bookmark data.
                    dsTA = TACommon.dsTA;
                }

                // With no data set, the table from an earlier call is returned, or null on the
                // first call.
                if (dsTA != null)
                {
                    DataTable dtInsp = new DataTable();
                    dtInsp = dsTA.Tables[TACommonDBString.strTblInsp];
                    DataTable dtSys = new DataTable();
                    dtSys = dsTA.Tables[TACommonDBString.strTblSystem];

                    // Create structure of the table and image bind to Inspection TreeView
                    dtTAInspectionTable = new DataTable();
                    // These columns and their types form the table handed to the tree: Type as
                    // string, inspection ID as int, name as string and system ID as int.
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColType, typeof(string)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strInspectionID, typeof(int)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColname, typeof(string)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColSysID, typeof(int)));

                    foreach (DataRow dtRow1 in dtSys.Rows)
                    {
                        DataRow dRow1 = dtTAInspectionTable.NewRow();
                        // strInspectionID2 is the left part of a filter expression, and the
                        // system's inspection ID is appended to it (for example, 3). The first
                        // matching Insp row supplies the Type, so every System row needs a
                        // matching Insp row, or the indexing throws and the method returns null.
                        DataRow[] drRowInspElement = dtInsp.Select(TACommonDBString.strInspectionID2 + dtRow1[TACommonDBString.strInspectionID]);
                        dRow1[TACommonDBString.strColType] = drRowInspElement[0][TACommonDBString.strColType].ToString();
                        dRow1[TACommonDBString.strInspectionID] = dtRow1[TACommonDBString.strInspectionID];
                        dRow1[TACommonDBString.strColname] = dtRow1[TACommonDBString.strColname];
                        dRow1[TACommonDBString.strColSysID] = dtRow1[TACommonDBString.strColSysID];
                        dtTAInspectionTable.Rows.Add(dRow1);
                    }

                }

                dtResult = dtTAInspectionTable;
            }

            catch (Exception err)
            {
                // Logs with fixed message and event IDs plus the current method's name and the
                // error text; the caller sees only a null table.
                ExceptionWriter.WriteToLog(TACommonMsgID.INT_MSGID_1005, TACommonMsgID.INT_EVENTID_3006, System.Reflection.MethodBase.GetCurrentMethod().Name, err.Message);
                dtResult = null; ;
            }
            return dtResult;

        }

        /// <summary>
        /// When strXMLFile is not the bookmark marker, builds a fresh inspection data set for one
        /// machine. It starts from a base document copied from TACommon.dsTA, then adds segment,
        /// category, inspection and part data fetched from the business layer for manufacturer and
        /// serialNo. Returns the same four-column tree table as the one-argument overload.
        /// </summary>
        public DataTable GetTA(string strXMLFile, string productTypes, string manufacturer, string serialNo)
        {
            DataTable dtResult;
            try
            {
                DataSet dsTA = new DataSet();
                XmlDocument xmlDocPM = new XmlDocument();

                if (strXMLFile != TACommon.strBookMark)
                {
                    // Get TA Data from Database Table
                    TAXMLAccess objTAXMLAccess = new TAXMLAccess();
                    // Set only when the previous file's template loads. It then suppresses the
                    // database fetch below, so the template content stands alone.
                    bool boolUseOldTemplate = false;

                    // The previous-file template is tried only for a new user session that asked
                    // to reuse the old file, and only when a data set is already loaded. If
                    // loading it throws, the XML file is read instead.
                    if ((TACommon.blnNewSessionByUser) && (TACommon.blnUseOldFileAsTemplate))
                    {
                        if (TACommon.dsTA != null)
                        {
                            try
                            {
                                dsTA = objTAXMLAccess.GetPrevFileTemplate();
                                boolUseOldTemplate = true;
                            }
                            catch
                            {
                                dsTA = objTAXMLAccess.ReadXML(strXMLFile);
                            }
                        }
                        else
                            dsTA = objTAXMLAccess.ReadXML(strXMLFile);
                    }
                    else
                        dsTA = objTAXMLAccess.ReadXML(strXMLFile);

                    // Create the XML Document
                    string strDIXMLHdr = TACommonXMLString.strDIXMLHdr;
                    // The header string is parsed as the starting document. Its root then receives
                    // the header element, followed by the inspections copied by GenerateTAXML.
                    xmlDocPM.Load(new StringReader(strDIXMLHdr));

                    XmlElement xmlEleHeader;
                    xmlEleHeader = xmlDocPM.CreateElement(TACommonXMLString.strEleHeader);                    
                    xmlDocPM.DocumentElement.AppendChild(xmlEleHeader);

                    // GenerateTAXML reads from TACommon.dsTA, not from the local dsTA, so the
                    // document starts from whatever set is currently shared. Its true/false result
                    // is not checked, so after a failure the document holds only what was appended
                    // before the error.
                    GenerateTAXML(xmlDocPM);

                    DataSet dsPMData = null;
                    // Database data is merged only when the template path was not taken and the
                    // manufacturer chosen in the header equals TACommon.strManufacturer. Otherwise
                    // dsPMData stays null and the document is used as built.
                    if ((boolUseOldTemplate == false) && (TAHeader.strCboManufacturer.ToString() == TACommon.strManufacturer))
                    {
                        // Every business-layer call splits the serial number the same way. The
                        // first three characters form the prefix ("" when the serial is shorter
                        // than three), and the rest is parsed as an integer (1 when nothing
                        // follows). "ABC01234" gives "ABC" and 1234, and "ABC" gives "ABC" and 1.
                        // A non-numeric remainder throws, and the method returns null.
                        dsPMData = inspectionManager.FetchInspectionSegmentDS(manufacturer, serialNo.Length >= 3 ? serialNo.Substring(0, 3) : "",
                            serialNo.Length > 3 ? Convert.ToInt32(serialNo.Substring(3, serialNo.Length - 3)) : 1);
                    }

                    if (dsPMData != null)
                    {
                        // Only the first table of the segment set is read. Each row is one
                        // segment, and its name becomes the Insp type.
                        if (dsPMData.Tables[0].Rows.Count != 0)
                        {
                            for (int i = 0; i < dsPMData.Tables[0].Rows.Count; i++)
                            {
                                string strInspId = dsPMData.Tables[0].Rows[i][TACommonXMLString.strDISegmentName].ToString();

                                XmlElement xmlEleInsp = xmlDocPM.CreateElement(TACommonDBString.strTblInsp);
                                xmlEleInsp.SetAttribute(TACommonXMLString.strAttType, strInspId);

                                XmlNode oExistingNode;
                                // strInspSelect, the segment name and a closing quote and bracket
                                // form an XPath that finds an Insp element of the same type copied
                                // from the template. Replacing that element lets the database
                                // content win over the copied section while keeping its position;
                                // a new type is appended at the end.
                                oExistingNode = xmlDocPM.DocumentElement.SelectSingleNode(TACommonXMLString.strInspSelect + strInspId + "']");
                                if (oExistingNode != null)
                                {
                                    xmlDocPM.DocumentElement.ReplaceChild(xmlEleInsp, oExistingNode);
                                }
                                else
                                {
                                    xmlDocPM.DocumentElement.AppendChild(xmlEleInsp);
                                }

                                XmlElement xmlEleInspCols;
                                // Every database segment gets the same four column headers
                                // (status, description, comments and RR), whatever the replaced
                                // section had.
                                xmlEleInspCols = xmlDocPM.CreateElement(TACommonDBString.strTblCols);
                                xmlEleInsp.AppendChild(xmlEleInspCols);

                                XmlElement xmlEleCol1;
                                xmlEleCol1 = xmlDocPM.CreateElement(TACommonXMLString.strEleCol);
                                xmlEleCol1.InnerText = TACommonDBString.strFldStatus;
                                xmlEleInspCols.AppendChild(xmlEleCol1);

                                XmlElement xmlEleCol2;
                                xmlEleCol2 = xmlDocPM.CreateElement(TACommonXMLString.strEleCol);
                                xmlEleCol2.InnerText = TACommonDBString.strFldDescrip;
                                xmlEleInspCols.AppendChild(xmlEleCol2);

                                XmlElement xmlEleCol3;
                                xmlEleCol3 = xmlDocPM.CreateElement(TACommonXMLString.strEleCol);
                                xmlEleCol3.InnerText = TACommonDBString.strFldComments;
                                xmlEleInspCols.AppendChild(xmlEleCol3);

                                XmlElement xmlEleCol4;
                                xmlEleCol4 = xmlDocPM.CreateElement(TACommonXMLString.strEleCol);
                                xmlEleCol4.InnerText = TACommonDBString.strFldColRR;
                                xmlEleInspCols.AppendChild(xmlEleCol4);

                                // Units are chosen only for the PM segment; other segments pass an
                                // empty unit string to the category and parts fetches.
                                string strUnits = "";
                                if (strInspId == "PM")
                                {
                                    // read the unit value from application settings.
                                    TACommon.strUnitsSetting = TACommon.settings.GetSetting(TACommon.strUnitsXML, "");
                                    // An empty setting, or one equal to the US units name in any
                                    // letter case, selects US units; any other stored value
                                    // selects metric.
                                    if ((TACommon.strUnitsSetting.Length == 0) || (TACommon.strUnitsSetting.ToUpper() == TACommon.strUSUnits.ToUpper()))
                                    {
                                        strUnits = TACommon.strUSUnits;
                                    }
                                    else
                                    {
                                        strUnits = TACommon.strMetricUnits;
                                    }
                                }
                                DataSet dsPMInspCatg = null;
                                dsPMInspCatg = inspectionManager.FetchInspectionCategoryDS(manufacturer, serialNo.Length >= 3 ? serialNo.Substring(0, 3) : "",
                                    serialNo.Length > 3 ? Convert.ToInt32(serialNo.Substring(3, serialNo.Length - 3)) : 1,
                                    strInspId, strUnits);
                                DataSet dsPMInsp = null;
                                DataSet dsPMPartDetails = null;
                                dsPMInsp = inspectionManager.FetchInspections(manufacturer, serialNo.Length >= 3 ? serialNo.Substring(0, 3) : "",
                                    serialNo.Length > 3 ? Convert.ToInt32(serialNo.Substring(3, serialNo.Length - 3)) : 1, strInspId);

                                // These shared sets are overwritten for each segment, so after the
                                // loop they hold the last segment's inspections and parts.
                                TACommon.dsInspections = dsPMInsp;
                                
                                dsPMPartDetails = inspectionManager.FetchPartsDS(manufacturer, serialNo.Length >= 3 ? serialNo.Substring(0,3) : "",
                                    serialNo.Length > 3 ? Convert.ToInt32(serialNo.Substring(3, serialNo.Length-3)) : 1, strInspId, strUnits);

                                TACommon.dsParts = dsPMPartDetails;

                                if (dsPMInspCatg != null)
                                {
                                    // Each category row becomes a System element, and the
                                    // inspections in that category become its Test elements.
                                    foreach (DataRow drDipMMs in dsPMInspCatg.Tables[0].Rows)
                                    {
                                        XmlElement xmlEleSystem = xmlDocPM.CreateElement(TACommonXMLString.strEleSystem);
                                        xmlEleSystem.SetAttribute(TACommonDBString.strFldName, drDipMMs[TACommonXMLString.strDICategoryName].ToString());
                                        xmlEleInsp.AppendChild(xmlEleSystem);

                                        string strFilterCatg;
                                        // Single quotes in the category name are doubled so the
                                        // DataTable filter stays one string literal; O'Ring
                                        // becomes MDL_CATEGORY_NAME='O''Ring'.
                                        strFilterCatg = "MDL_CATEGORY_NAME='" + drDipMMs[TACommonXMLString.strDICategoryName].ToString().Replace("'", "''") + "'";

                                        DataRow[] drFilInsp = dsPMInsp.Tables[0].Select(strFilterCatg);
                                        if (drFilInsp.Length > 0)
                                        {
                                            foreach (DataRow drDipM in drFilInsp)
                                            {
                                                XmlElement xmlEleInspItem = xmlDocPM.CreateElement(TACommonXMLString.strEleTest);
                                                xmlEleSystem.AppendChild(xmlEleInspItem);

                                                XmlElement xmlEleItem;
                                                // Test child elements use lower-case field names,
                                                // while their values are read from upper-case
                                                // columns of the inspection rows.
                                                xmlEleItem = xmlDocPM.CreateElement(TACommonDBString.strFldStatus.ToLower());
                                                xmlEleItem.InnerText = drDipM[TACommonDBString.strFldStatus].ToString();
                                                xmlEleInspItem.AppendChild(xmlEleItem);

                                                XmlElement xmlEleItem1;
                                                xmlEleItem1 = xmlDocPM.CreateElement(TACommonDBString.strFldDescrip.ToLower());
                                                xmlEleItem1.InnerText = drDipM[TACommonDBString.strFldDescrip.ToUpper()].ToString();
                                                xmlEleInspItem.AppendChild(xmlEleItem1);

                                                XmlElement xmlEleItem2;
                                                xmlEleItem2 = xmlDocPM.CreateElement(TACommonDBString.strFldComments.ToLower());                                                
                                                xmlEleItem2.InnerText = drDipM[TACommonDBString.strFldComments.ToUpper()].ToString();
                                                xmlEleInspItem.AppendChild(xmlEleItem2);

                                                XmlElement xmlEleItem3;
                                                xmlEleItem3 = xmlDocPM.CreateElement(TACommonDBString.strFldRR.ToLower());
                                                xmlEleItem3.InnerText = drDipM[TACommonDBString.strFldRR.ToUpper()].ToString();
                                                xmlEleInspItem.AppendChild(xmlEleItem3);

                                                XmlElement xmlEleItem4;
                                                xmlEleItem4 = xmlDocPM.CreateElement(TACommonDBString.strFldTechTip.ToLower());
                                                xmlEleInspItem.AppendChild(xmlEleItem4);

                                                // For non-PM segments the Para element holds the raw
                                                // tech tip; the PM branch below replaces its text.
                                                XmlElement xmlEleItemPara = xmlDocPM.CreateElement(TACommonXMLString.strXMLParaTag.ToLower());
                                                if (drDipM[TACommonDBString.strFldTechTip.ToUpper()].ToString().Length > 0)
                                                {                                                  
                                                                                                        
                                                    xmlEleItemPara.InnerText = drDipM[TACommonDBString.strFldTechTip.ToUpper()].ToString();                                                    
                                                }
                                                else
                                                {
                                                    xmlEleItemPara.InnerText = "";
                                                }

                                                // For PM the tech tip is a pipe-separated record.
                                                // Exactly four fields, such as "n|c|j|m", become a
                                                // notes line with n, then a line of component, job
                                                // and modification codes separated by tabs. Any
                                                // other field count drops the tip and leaves an
                                                // empty string before the parts are added.
                                                if (strInspId.ToUpper().Equals("PM"))
                                                {
                                                    StringBuilder sbBuildPara = new StringBuilder();

                                                    string strPara = drDipM[TACommonDBString.strFldTechTip.ToUpper()].ToString();

                                                    string[] strParaValue = strPara.Split(TACommon.strSplitCharPipe);
                                                    
                                                    // Format the PM notes.
                                                    strPara="";
                                                    if (strParaValue != null)
                                                    {
                                                        if (strParaValue.Length == 4) // format the PM notes only when there are exactly 4 parameters
                                                        {
                                                            sbBuildPara.Append(TACommon.strPrefixPMNotes);
                                                            sbBuildPara.Append(strParaValue[0]);
                                                            //new line.                                                            
                                                            sbBuildPara.Append(Environment.NewLine);
                                                            sbBuildPara.Append(TACommon.strPrefixPMCompCode);
                                                            sbBuildPara.Append(strParaValue[1]);
                                                            sbBuildPara.Append("\t");
                                                            sbBuildPara.Append(TACommon.strPrefixPMJobCode);
                                                            sbBuildPara.Append(strParaValue[2]);
                                                            sbBuildPara.Append("\t");
                                                            sbBuildPara.Append(TACommon.strPrefixPMModCode);
                                                            sbBuildPara.Append(strParaValue[3]);
                                                            //new line.
                                                            sbBuildPara.Append(Environment.NewLine);

                                                            strPara =  sbBuildPara.ToString();
                                                        }
                                                    }

                                                    // The detail number is inserted unquoted, so the
                                                    // filter expects it to be numeric. Matching rows
                                                    // come from the parts set fetched for this segment.
                                                    string strFilterPart = "MDL_INSPECTION_DTL_NO=" + drDipM[TACommonDBString.strFldDtlNo].ToString();
                                                    DataRow[] drFilParts = dsPMPartDetails.Tables[0].Select(strFilterPart);
                                                    
                                                    if (drFilParts.Length > 0)
                                                    {
                                                        StringBuilder sbBuildParts = new StringBuilder();
                                                        // Each part adds one line holding its prefixed
                                                        // number, quantity, description and notes, separated
                                                        // by TACommon.strSplitChar; the lines follow the
                                                        // formatted notes.
                                                        foreach (DataRow drParts in drFilParts)
                                                        {
                                                            sbBuildParts.Append(TACommon.strPrefixPartNo);
                                                            sbBuildParts.Append(drParts[TACommonDBString.strFldPartNo].ToString());
                                                            sbBuildParts.Append(TACommon.strSplitChar.ToString());
                                                            sbBuildParts.Append(TACommon.strPrefixPartQty);
                                                            sbBuildParts.Append(drParts[TACommonDBString.strFldPartQty].ToString());
                                                            sbBuildParts.Append(TACommon.strSplitChar.ToString());
                                                            sbBuildParts.Append(TACommon.strPrefixPartDesc);
                                                            sbBuildParts.Append(drParts[TACommonDBString.strFldPartDesc].ToString());
                                                            sbBuildParts.Append(TACommon.strSplitChar.ToString());
                                                            sbBuildParts.Append(TACommon.strPrefixPartNotes);
                                                            sbBuildParts.Append(drParts[TACommonDBString.strFldPartNotes].ToString());
                                                            //newline
                                                            sbBuildParts.Append(Environment.NewLine);
                                                        }
                                                        strPara  = strPara + sbBuildParts.ToString();
                                                    }
                                                    xmlEleItemPara.InnerText = strPara;
                                                }
                                                // The Para element is attached under the current
                                                // test's tech tip element only after its text is
                                                // final.
                                                xmlEleItem4.AppendChild(xmlEleItemPara);
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }                    

                    // add a column in the test table marking rows that hold template data
                    DataSet dsNew = new DataSet();
                    // Reading the root's OuterXml back into a new DataSet turns each element name
                    // into a table. This is how the Test, Insp and System tables used below come
                    // to exist.
                    StringReader srOuterXMLDoc = new StringReader(xmlDocPM.DocumentElement.OuterXml);
                    dsNew.ReadXml(srOuterXMLDoc);
                    // The added Boolean column marks template rows: true where the test has a
                    // description, DBNull elsewhere, since no false is ever written.
                    dsNew.Tables[TACommonXMLString.strEleTest].Columns.Add(TACommonDBString.strTemplateData, typeof(System.Boolean));

                    foreach (DataRow drRow in dsNew.Tables[TACommonXMLString.strEleTest].Rows)
                    {
                        if (drRow[TACommonDBString.strFldDescrip].ToString() != "")
                        {
                            drRow[TACommonDBString.strTemplateData] = true;
                        }
                    }

                    // The rebuilt set replaces the shared TACommon.dsTA, so the next call of this
                    // overload and any bookmark lookup both start from it.
                    TACommon.dsTA = dsTA = dsNew;
                }
                else if (strXMLFile == TACommon.strBookMark)
                {
                    // Get bookmark data.
                    dsTA = TACommon.dsTA;
                }

                // From here the tree table is built exactly as in the one-argument overload.
                if (dsTA != null)
                {
                    DataTable dtInsp = new DataTable();
                    dtInsp = dsTA.Tables[TACommonDBString.strTblInsp];
                    DataTable dtSys = new DataTable();
                    dtSys = dsTA.Tables[TACommonDBString.strTblSystem];

                    // Create structure of the table and image bind to Inspection TreeView
                    dtTAInspectionTable = new DataTable();
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColType, typeof(string)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strInspectionID, typeof(int)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColname, typeof(string)));
                    dtTAInspectionTable.Columns.Add(new DataColumn(TACommonDBString.strColSysID, typeof(int)));

                    foreach (DataRow dtRow1 in dtSys.Rows)
                    {
                        DataRow dRow1 = dtTAInspectionTable.NewRow();
                        // Same lookup as in the first overload: the first Insp row matching the
                        // system's inspection ID gives the Type.
                        DataRow[] drRowInspElement = dtInsp.Select(TACommonDBString.strInspectionID2 + dtRow1[TACommonDBString.strInspectionID]);
                        dRow1[TACommonDBString.strColType] = drRowInspElement[0][TACommonDBString.strColType].ToString();
                        dRow1[TACommonDBString.strInspectionID] = dtRow1[TACommonDBString.strInspectionID];
                        dRow1[TACommonDBString.strColname] = dtRow1[TACommonDBString.strColname];
                        dRow1[TACommonDBString.strColSysID] = dtRow1[TACommonDBString.strColSysID];
                        dtTAInspectionTable.Rows.Add(dRow1);

                        int sysid = Convert.ToInt32(dRow1[TACommonDBString.strColSysID]);
                    }                    
                }

                // With the bookmark marker and no shared set, dsTA is null and the previous table
                // in the field is returned.
                dtResult = dtTAInspectionTable;

            }

            catch (Exception err)
            {
                ExceptionWriter.WriteToLog(TACommonMsgID.INT_MSGID_1005, TACommonMsgID.INT_EVENTID_3006, System.Reflection.MethodBase.GetCurrentMethod().Name, err.Message);
                dtResult = null; ;
            }

            return dtResult;

        }

        #region Create PM XML
        /// <summary>
        /// Copies the shared TACommon.dsTA into xmlDocTA. It writes a PD element from the first
        /// header row, then, for each Insp row, its column list, its System elements and their Test
        /// elements, each with one child per column plus a tech tip block. Returns false when the
        /// document is null, or after logging when any step throws.
        /// </summary>
        public bool GenerateTAXML(XmlDocument xmlDocTA)
        {
            try
            {
                // Copy data from the dataset using the relations.
                DataTable dtHeader = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis];
                DataTable dtInsp = TACommon.dsTA.Tables[TACommonDBString.strTblInsp];
                DataTable dtCol = TACommon.dsTA.Tables[TACommonDBString.strTblCols];
                if (xmlDocTA != null)
                {
                    XmlElement xmlElePD;
                    xmlElePD = xmlDocTA.CreateElement(TACommonDBString.strFldPD);
                    // The header table must have at least one row; only the first row's PD value
                    // is used.
                    xmlElePD.InnerText = dtHeader.Rows[0][TACommonDBString.strFldPD].ToString();
                    xmlDocTA.DocumentElement.AppendChild(xmlElePD);

                    for (int i = 0; i < dtInsp.Rows.Count; i++)
                    {
                        XmlElement xmlEleInsp = xmlDocTA.CreateElement(TACommonDBString.strTblInsp);
                        xmlEleInsp.SetAttribute(TACommonXMLString.strAttType, dtInsp.Rows[i][TACommonXMLString.strAttType].ToString());
                        xmlDocTA.DocumentElement.AppendChild(xmlEleInsp);

                        XmlElement xmlEleInspCols;
                        xmlEleInspCols = xmlDocTA.CreateElement(TACommonDBString.strTblCols);
                        xmlEleInsp.AppendChild(xmlEleInspCols);

                        // Column rows are paired with inspections by position, so the Cols table
                        // must list one row per inspection in the same order as Insp. Their
                        // children through the column relation give the column names.
                        DataRow[] dataRowCols = dtCol.Rows[i].GetChildRows(TACommonDBString.strFldColsCol);
                        foreach (DataRow drCol in dataRowCols)
                        {
                            XmlElement xmlEleCol;
                            xmlEleCol = xmlDocTA.CreateElement(TACommonXMLString.strEleCol);
                            xmlEleCol.InnerText = drCol[0].ToString();
                            xmlEleInspCols.AppendChild(xmlEleCol);
                        }

                        // System and test rows are reached through data set relations named by the
                        // DB string constants, so the shared set must carry those relations.
                        DataRow[] dataRowSys = dtInsp.Rows[i].GetChildRows(TACommonDBString.strFldInspSys);
                        foreach (DataRow drSys in dataRowSys)
                        {
                            XmlElement xmlEleSystem;
                            xmlEleSystem = xmlDocTA.CreateElement(TACommonXMLString.strEleSystem);
                            xmlEleSystem.SetAttribute(TACommonDBString.strFldName, drSys[TACommonDBString.strFldName].ToString());
                            xmlEleInsp.AppendChild(xmlEleSystem);

                            DataRow[] dataRowTest = drSys.GetChildRows(TACommonDBString.strFldSysTest);
                            foreach (DataRow drTest in dataRowTest)
                            {
                                XmlElement xmlEleInspItem;
                                xmlEleInspItem = xmlDocTA.CreateElement(TACommonXMLString.strEleTest);
                                xmlEleSystem.AppendChild(xmlEleInspItem);

                                //Set the Columns fields
                                int j = 0;
                                foreach (DataRow drCol in dataRowCols)
                                {
                                    string strCol = drCol[0].ToString();
                                    // Each column name is mapped through TACommon.XMLColumnName,
                                    // and the result serves both as the element name and as the
                                    // column read from the test row.
                                    strCol = TACommon.XMLColumnName(strCol);
                                   
                                    XmlElement xmlEleItem;
                                    xmlEleItem = xmlDocTA.CreateElement(strCol.ToString());                                   
                                    xmlEleItem.InnerText = drTest[strCol.ToString()].ToString();
                                    xmlEleInspItem.AppendChild(xmlEleItem);
                                    j++;
                                }

                                // Only the first tech tip child row is used. Without one, Para,
                                // SISSC and SISSM are written empty, so every test keeps the same
                                // shape.
                                DataRow[] dataRowTestCol = drTest.GetChildRows(TACommonDBString.strFldTestTechTip);

                                XmlElement xmlEleItem4;
                                xmlEleItem4 = xmlDocTA.CreateElement(TACommonDBString.strFldTechTip);
                                //Para
                                xmlEleInspItem.AppendChild(xmlEleItem4);

                                XmlElement xmlEleItem3;
                                xmlEleItem3 = xmlDocTA.CreateElement(TACommonXMLString.strXMLParaTag);
                                XmlElement xmlEleItemSISSC;
                                xmlEleItemSISSC = xmlDocTA.CreateElement(TACommonXMLString.strXMLSISSCTag);
                                XmlElement xmlEleItemSISSM;
                                xmlEleItemSISSM = xmlDocTA.CreateElement(TACommonXMLString.strXMLSISSMTag);
                                if (dataRowTestCol.Length > 0)
                                {
                                    xmlEleItem3.InnerText = dataRowTestCol[0][TACommonXMLString.strXMLParaTag].ToString();
                                    xmlEleItemSISSC.InnerText = dataRowTestCol[0][TACommonXMLString.strXMLSISSCTag].ToString();
                                    xmlEleItemSISSM.InnerText = dataRowTestCol[0][TACommonXMLString.strXMLSISSMTag].ToString();
                                }
                                else
                                {
                                    xmlEleItem3.InnerText = "";
                                    xmlEleItemSISSC.InnerText = "";
                                    xmlEleItemSISSM.InnerText = "";
                                }
                                xmlEleItem4.AppendChild(xmlEleItem3);
                                xmlEleItem4.AppendChild(xmlEleItemSISSC);
                                xmlEleItem4.AppendChild(xmlEleItemSISSM);
                            }
                        }
                    }
                    return true;
                }
                else
                {
                    return false;
                }
            }
            catch (Exception err)
            {
                // The error is logged with the method name, and false tells the caller the
                // document may be only partly built.
                ExceptionWriter.WriteToLog(TACommonMsgID.INT_MSGID_1005, TACommonMsgID.INT_EVENTID_3006, System.Reflection.MethodBase.GetCurrentMethod().Name, err.Message);
                return false;
            }
        }
        #endregion
        #endregion

    }
}
