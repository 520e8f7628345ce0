/*
 * Turns the shared technical-analysis DataSet in TACommon.dsTA and the static header fields of
 * TAHeader into a service report XML file. CreateServiceReportXMLDoc starts a fresh document whose
 * starting markup carries the session ID and saves it to the given path. WriteServiceReport wraps
 * that call with its own logging, and AppendServiceReport loads an existing file and adds one more
 * Report element to it. Both builders follow the same path: one Report with a header, then for
 * each inspection row its column list, its systems, and their filtered tests with tech tips.
 * Inspection rows and column-table rows are paired by index, and exceptions are logged rather than
 * thrown.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Data;
using System.Xml;
using Bellatec.TA.BusinessLayer;
using System.Xml.Schema;

namespace TechnicalAnalysis
{
    /// <summary>
    /// Keeps no report data of its own: every builder reads the static TACommon and TAHeader
    /// fields, so those must be filled before any report method is called.
    /// </summary>
    public class TAMain
    {
        public static DataSet dsLoadBookmark;

        TAInspection oTAInspection = new TAInspection();
        /// <summary>
        /// Sets the static TACommon.intProductFamilyOpened to zero each time a TAMain is built,
        /// which every other reader of that field then sees.
        /// </summary>
        public TAMain()
        {
            TACommon.intProductFamilyOpened = 0;
        }


        /*
         * Creates the service report XML in the given file.
         */
        public void WriteServiceReport(string strSRReportXML)
        {
            // An exception that escapes the builder is logged with codes 1004/3002 and this
            // method's name instead of being rethrown, so the caller gets no failure signal.
            try
            {
                CreateServiceReportXMLDoc(strSRReportXML);
            }
            catch (Exception ex) 
            { 
                Bellatec.TA.BusinessLayer.ExceptionWriter.WriteToLog(1004, 3002,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }
        }

        /// <summary>
        /// Builds the whole report in memory and saves it only at the end, overwriting strSRXML. It
        /// needs dsTA to hold the analysis, inspection and column tables, with at least one
        /// analysis row and one column-table row for each inspection row. If any of these is
        /// missing, the exception is logged and no file is written.
        /// </summary>
        public void CreateServiceReportXMLDoc(string strSRXML)
        {
            try
            {
                DataTable tblAnalysis = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis];
                DataTable tblInspection = TACommon.dsTA.Tables[TACommonDBString.strTblInsp];
                DataTable tblColumn = TACommon.dsTA.Tables[TACommonDBString.strTblCols];

                // Initialization of required variables
                XmlDocument xmlDoc = new XmlDocument();
                // The starting markup is joined from TACommonXMLString pieces with the session ID
                // in the middle; for example, session 42 puts "42" between the start and end tag
                // strings.
                string strXMLTmpReport = TACommonXMLString.strXMLRoot
                                                + TACommonXMLString.strXMLStartAlyTag
                                                + TAHeader.intSessionID.ToString() 
                                                + TACommonXMLString.strXMLEndAlyTag;


                // Load parses the joined string; if the pieces do not form well-formed XML it
                // throws, and the catch below abandons the whole report.
                xmlDoc.Load(new StringReader(strXMLTmpReport));
                XmlElement rootReport;
                XmlElement eleReport, eleHeader;


                /* - beginning - header element -*/

                // root element report: <Report> 
                rootReport = xmlDoc.CreateElement(TACommonXMLString.strEleReport);
                // Report is added under the root element parsed above rather than at document
                // level, because an XML document can have only one root.
                xmlDoc.DocumentElement.AppendChild(rootReport);

                // <ProductDeliveryText> element within <Report>: <ProductDeliveryText>
                eleReport = xmlDoc.CreateElement(TACommonDBString.strFldPD);
                // Row 0 must exist or indexing throws; an empty value leaves the element without
                // text, but it is still appended, so ProductDeliveryText is always present.
                if (tblAnalysis.Rows[0][TACommonDBString.strFldPD].ToString() != "".ToString())
                {
                    eleReport.InnerText = tblAnalysis.Rows[0][TACommonDBString.strFldPD].ToString();
                }
                rootReport.AppendChild(eleReport);


                // element: <Header> element within <Report>
                eleHeader = xmlDoc.CreateElement(TACommonXMLString.strEleHeader);
                rootReport.AppendChild(eleHeader);


                // element: <SerialNumber> element within <Header>
                XmlElement eleSN;
                // All fourteen header elements are created first and filled afterwards. Each one
                // is appended even when its value is empty, so Header always has the same children
                // in the same order.
                eleSN = xmlDoc.CreateElement(TACommonXMLString.strEleSN);
                // element: <Model> element within <Header>
                XmlElement eleModel;
                eleModel = xmlDoc.CreateElement(TACommonXMLString.strEleModel);
                // element: <DealerCode> element within <Header>
                XmlElement eleDlrCode;
                eleDlrCode = xmlDoc.CreateElement(TACommonXMLString.strEleDlrCode);         
                // element: <Inspector> element within <Header>
                XmlElement eleInspector;
                eleInspector = xmlDoc.CreateElement(TACommonXMLString.strEleInspector);
                // element: <WorkOrder> element within <Header>
                XmlElement eleWO;
                eleWO = xmlDoc.CreateElement(TACommonXMLString.strEleWO);
                // element: <Customer> element within <Header>
                XmlElement eleCust;
                eleCust = xmlDoc.CreateElement(TACommonXMLString.strEleCust);
                // element: <AmbientTemparature> element within <Header>
                XmlElement eleTemp;
                eleTemp = xmlDoc.CreateElement(TACommonXMLString.strEleTemp);
                // attribute: <TemparatureUnit> element within <Header>
                XmlElement eleTempUnit;
                eleTempUnit = xmlDoc.CreateElement(TACommonXMLString.strEleTempUnit);
                // element: <Time> element within <Header>
                XmlElement eleTime;
                eleTime = xmlDoc.CreateElement(TACommonXMLString.strEleTime);
                // The current culture's long time pattern goes into an attribute so a reader can
                // parse the time text, which ToLongTimeString produces in that same culture.
                eleTime.SetAttribute(TACommonXMLString.strAttrFormat,
                        Application.CurrentCulture.DateTimeFormat.LongTimePattern);
                // element: <Date> element within <Header>
                XmlElement eleDate;
                eleDate = xmlDoc.CreateElement(TACommonXMLString.strEleDate);
                // The date works the same way: the short date pattern is stored beside the text
                // that ToShortDateString produces, so the text can be read back under another
                // culture.
                eleDate.SetAttribute(TACommonXMLString.strAttrFormat,
                        Application.CurrentCulture.DateTimeFormat.ShortDatePattern);

                XmlElement eleManufacturer;
                eleManufacturer = xmlDoc.CreateElement(TACommonXMLString.strEleManufacturer);

                XmlElement eleSpecifyOther;
                eleSpecifyOther = xmlDoc.CreateElement(TACommonXMLString.strEleSpecifyOther);

                XmlElement eleSMU;
                eleSMU = xmlDoc.CreateElement(TACommonXMLString.strEleSMU);

                XmlElement eleSMUOptions;
                eleSMUOptions = xmlDoc.CreateElement(TACommonXMLString.strEleSMUOptions);

                // Setting header value
                if (TAHeader.strSerialNo != "".ToString())
                {
                    eleSN.InnerText = TAHeader.strSerialNo;
                }
                if (TAHeader.strModel != "".ToString())
                {
                    eleModel.InnerText = TAHeader.strModel;
                }
                if (TAHeader.strDealer != "".ToString())
                {
                    eleDlrCode.InnerText = TAHeader.strDealer;
                }
                if (TAHeader.strInspector != "".ToString())
                {
                    eleInspector.InnerText = TAHeader.strInspector;
                }
                if (TAHeader.strWorkOrder != "".ToString())
                {
                    eleWO.InnerText = TAHeader.strWorkOrder;
                }
                if (TAHeader.strCustomer != "".ToString())
                {
                    eleCust.InnerText = TAHeader.strCustomer;
                }

                // Temperature has no emptiness check and is always written through ToString, so a
                // default value still appears as text rather than as an empty element.
                eleTemp.InnerText = TAHeader.decTemparature.ToString();


                if (TAHeader.strTempOption != "".ToString())
                {
                    eleTempUnit.InnerText = TAHeader.strTempOption;
                }
                if (TAHeader.dtInspectionTime.ToLongTimeString() != "".ToString())
                {
                    eleTime.InnerText = TAHeader.dtInspectionTime.ToLongTimeString();
                }
                if (TAHeader.dtInspectionDate.ToShortDateString() != "".ToString())
                {
                    eleDate.InnerText = TAHeader.dtInspectionDate.ToShortDateString();
                }
                if (TAHeader.strCboManufacturer != "".ToString())
                {
                    eleManufacturer.InnerText = TAHeader.strCboManufacturer;
                }
                if (TAHeader.strSpecifyOtherManufacturer != "".ToString())
                {
                    eleSpecifyOther.InnerText = TAHeader.strSpecifyOtherManufacturer;
                }
                // SMU is also written unconditionally; only its option text is skipped when empty.
                eleSMU.InnerText = TAHeader.decSMU.ToString();
                if (TAHeader.strSMUOption != "".ToString())
                {
                    eleSMUOptions.InnerText = TAHeader.strSMUOption;
                }


                // The order of these appends fixes the child order of Header in the saved file.
                eleHeader.AppendChild(eleSN);
                eleHeader.AppendChild(eleModel);
                eleHeader.AppendChild(eleDlrCode);
                eleHeader.AppendChild(eleInspector);
                eleHeader.AppendChild(eleWO);
                eleHeader.AppendChild(eleCust);
                eleHeader.AppendChild(eleTemp);
                eleHeader.AppendChild(eleTempUnit);
                eleHeader.AppendChild(eleTime);
                eleHeader.AppendChild(eleDate);
                eleHeader.AppendChild(eleManufacturer);
                eleHeader.AppendChild(eleSpecifyOther);
                eleHeader.AppendChild(eleSMU);
                eleHeader.AppendChild(eleSMUOptions);
                /* - end - header element -*/


                /* - beginning - inspection, column and system element -*/

                XmlElement eleInspection;
                XmlElement eleColumn;
                XmlElement eleSystem;
                XmlElement eleTest;
                XmlElement eleRow;
                // One Inspection element is created for each row of the inspection table, in table
                // order.
                for (int i = 0; i < tblInspection.Rows.Count; i++)
                {
                    // element: <Inspection> element within <Report>
                    eleInspection = xmlDoc.CreateElement(TACommonDBString.strTblInsp);
                    // The type is kept in a local because it later decides whether tech-tip text
                    // is parsed as PM text or stored as it is.
                    String strTempInspectionType = tblInspection.Rows[i][TACommonXMLString.strAttType].ToString();
                    eleInspection.SetAttribute(TACommonXMLString.strAttType, tblInspection.Rows[i][TACommonXMLString.strAttType].ToString());
                    rootReport.AppendChild(
                        eleInspection);

                    // element: <Column> element within <Inspection>
                    eleColumn = xmlDoc.CreateElement(TACommonDBString.strTblCols);
                    eleInspection.AppendChild(eleColumn);

                    // element: <Col> element within <Column>
                    DataRow[] childRowsCol = tblColumn.Rows[i].GetChildRows(TACommonDBString.strFldColsCol);
                    // Each Col gets the first field of its column row. The same rows later drive
                    // the element names inside each Test, so their order sets the field order of
                    // every Test.
                    foreach (DataRow childRowCol in childRowsCol)
                    {
                        eleRow = xmlDoc.CreateElement(TACommonXMLString.strEleCol);
                        if (childRowCol[0].ToString() != "".ToString())
                        {
                            eleRow.InnerText = childRowCol[0].ToString();
                        }
                        eleColumn.AppendChild(eleRow);
                    }

                    // element: <System> element within <Inspection>
                    DataRow[] childRowsSys = tblInspection.Rows[i].GetChildRows(TACommonDBString.strFldInspSys);
                    foreach (DataRow childRowSys in childRowsSys)
                    {
                        int intTestCount = 0;    // used to add condition to check for empty test

                        if (childRowSys[TACommonDBString.strFldName].ToString().Equals(TACommon.strSysNameOSS))
                        {
                            // This is a break, not a continue: once the system named strSysNameOSS
                            // is reached, that system and every system after it in this inspection
                            // are left out.
                            break;
                        }
                        // System is appended before its tests are known; it is removed again below
                        // if no test passes the filter.
                        eleSystem = xmlDoc.CreateElement(TACommonXMLString.strEleSystem);
                        eleSystem.SetAttribute(TACommonDBString.strFldName, childRowSys[TACommonDBString.strFldName].ToString());
                        eleInspection.AppendChild(eleSystem);

                        DataTable tblTechTip = new DataTable();
                        tblTechTip = TACommon.dsTA.Tables[TACommonDBString.strTblTest2];
                        // The tech-tip relation is the first child relation of the strTblTest2
                        // table. GetChildRows with this relation throws if a test row does not
                        // belong to that table.
                        DataRelation childRelTechTip = tblTechTip.ChildRelations[0];

                        // element: <Test> element within <System>
                        DataRow[] childRowsTest = childRowSys.GetChildRows(TACommonDBString.strFldSysTest);
                        foreach (DataRow childRowTest in childRowsTest)
                        {
                            // flag starts true, so a test is kept unless one of the two filters
                            // below clears it.
                            bool flag = true;
                            // The shared TACommon.strContentToServiceReport setting chooses the
                            // filter. When it equals strSendAARSToServRpt, a test is dropped only
                            // when all three conditions hold.
                            if (TACommon.strContentToServiceReport == TACommon.strSendAARSToServRpt)
                            {
                                // For example, a Monitor test whose recommendation equals strNone
                                // is kept, while a test with any other status and a trimmed
                                // recommendation equal to strNone is dropped.
                                if ((childRowTest[TACommonDBString.strFldStatus].ToString() != TACommon.strAction)
                                    && (childRowTest[TACommonDBString.strFldStatus].ToString() != TACommon.strMonitor)
                                    && (childRowTest[TACommonDBString.strFldRR].ToString().Trim() == TACommon.strNone))
                                {
                                    flag = false;
                                }
                            }
                            else
                            {
                                // Otherwise a test is dropped only if it carries nothing: status
                                // "Blank" or empty, empty comments, repair recommendation and
                                // units, and an observation of "", "0" or "0.00".
                                if ((childRowTest[TACommonDBString.strColStatus].ToString().Equals("Blank") ||
                                    (childRowTest[TACommonDBString.strColStatus].ToString().Equals(""))))
                                {
                                    if ((childRowTest[TACommonDBString.strColComments].ToString().Equals("")) &&
                                        (childRowTest[TACommonDBString.strColRepairRec].ToString().Equals(""))
                                        && (childRowTest[TACommonDBString.strColUnits].ToString().Equals("")))
                                    {
                                        // The observation is compared as a string, so "0.0" or
                                        // "0.000" does not match and the test is kept.
                                        if ((childRowTest[TACommonDBString.strColObservation].ToString().Equals(""))
                                            || (childRowTest[TACommonDBString.strColObservation].ToString().Equals("0"))
                                            || (childRowTest[TACommonDBString.strColObservation].ToString().Equals("0.00")))
                                        {
                                            flag = false;
                                        }
                                    }
                                }
                            }
                            if (flag == true)
                            {
                                // Each kept test becomes one Test element under the current
                                // System.
                                eleTest = xmlDoc.CreateElement(TACommonXMLString.strEleTest);
                                eleSystem.AppendChild(eleTest);
                                int intRowCount = 0;
                                foreach (DataRow childRowCol in childRowsCol)
                                {
                                    String strCol = childRowCol[0].ToString();
                                    // The mapped name serves both as the element name and as the
                                    // key into the test row. The test table therefore needs a
                                    // column with exactly that name, and the name must be a valid
                                    // XML name, or the call throws.
                                    strCol = TACommon.XMLColumnName(strCol);
                                    eleRow = xmlDoc.CreateElement(strCol.ToString());
                                    // An empty value still produces an element with no text, so
                                    // every Test has one child for each column row.
                                    if (childRowTest[strCol.ToString()].ToString() != "".ToString())
                                    {
                                        // A "Blank" status is written as empty text. The check
                                        // compares with the literal "status", so it applies only
                                        // when XMLColumnName returns that exact lowercase name.
                                        if (strCol == "status" && childRowTest[strCol.ToString()].ToString() == "Blank")
                                        {
                                            eleRow.InnerText = "";
                                        }
                                        else
                                        {
                                            eleRow.InnerText = childRowTest[strCol.ToString()].ToString();
                                        }
                                    }
                                    eleTest.AppendChild(eleRow);
                                    intRowCount++;
                                }

                                // element: <TechTip> element within <Test>
                                DataRow[] childRowTechTip = childRowTest.GetChildRows(childRelTechTip);
                                foreach (DataRow rowTechTip in childRowTechTip)
                                {
                                    XmlElement eleTechTip;
                                    // Each tech-tip row gets one TechTip element, appended before
                                    // its content is known. For a PM inspection with blank text,
                                    // it stays empty.
                                    eleTechTip = xmlDoc.CreateElement(TACommonDBString.strFldTechTip);
                                    eleTest.AppendChild(eleTechTip);
                                    String strPara = rowTechTip[TACommonDBString.strFldPara].ToString();
                                    // Only an inspection type of exactly "PM" gets the structured
                                    // parse; every other type keeps the raw text in a single Para
                                    // element.
                                    if (strTempInspectionType == "PM")
                                    {
                                        if (strPara.Trim() != "")
                                        {
                                            string strSeperator = ":\t";
                                            // Split with this array treats ':' and tab each as a
                                            // separate separator. For example,
                                            // "Comp:A\tJob:B\tMod:C" becomes [Comp, A, Job, B,
                                            // Mod, C], with the values at the odd indices.
                                            char[] cSeperator = strSeperator.ToCharArray();
                                            char cNodeSeparator = '\n';
                                            XmlElement eleParts = xmlDoc.CreateElement(TACommon.strNodeParts);
                                            // Lines are split on '\n' only; a trailing '\r' on a
                                            // line is removed by the Trim calls below.
                                            string[] tempArray = strPara.Split(cNodeSeparator);
                                            for (int n = 0; n < tempArray.Length; n++)
                                            {
                                                String strTemp;
                                                XmlElement elePart;
                                                // The first line must split into at least two
                                                // pieces, and piece 1 becomes the notes text; for
                                                // example, "Notes:check" gives "check". Fewer pieces
                                                // throw and abort the whole report through the
                                                // catch.
                                                if (n == 0)
                                                {
                                                    strTemp = tempArray[0].ToString().Trim();
                                                    String[] result1 = strTemp.Split(cSeperator);
                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePMNotes);
                                                    elePart.InnerText = result1[1].Trim();
                                                    eleTechTip.AppendChild(elePart);
                                                }
                                                else if (n == 1)
                                                {
                                                    // The second line must split into at least six
                                                    // pieces; pieces 1, 3 and 5 fill the
                                                    // strNodePMCompCode, strNodePMJobCode and
                                                    // strNodePMModCode elements.
                                                    String strTemp1 = tempArray[1].ToString().Trim();
                                                    string[] temp2 = strTemp1.Split(cSeperator);
                                                    XmlElement elePart2, elePart3;
                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePMCompCode);
                                                    elePart.InnerText = temp2[1].Trim();
                                                    eleTechTip.AppendChild(elePart);

                                                    elePart2 = xmlDoc.CreateElement(TACommon.strNodePMJobCode);
                                                    elePart2.InnerText = temp2[3].Trim();
                                                    eleTechTip.AppendChild(elePart2);

                                                    elePart3 = xmlDoc.CreateElement(TACommon.strNodePMModCode);
                                                    elePart3.InnerText = temp2[5].Trim();
                                                    eleTechTip.AppendChild(elePart3);
                                                }
                                                else if (n != (tempArray.Length - 1))
                                                {
                                                    if (n == 2)
                                                    {
                                                        // A new Parts element is made at the first part line
                                                        // and collects every part line. It is attached once,
                                                        // at the second-to-last piece. For example, 5 pieces
                                                        // give parts at n=2 and n=3, attached at n=3, while
                                                        // 3 or fewer pieces add no Parts element.
                                                        eleParts = xmlDoc.CreateElement(TACommon.strNodeParts);
                                                    }
                                                    strTemp = tempArray[n].ToString().Trim();
                                                    String[] PMresult1 = strTemp.Split(cSeperator);
                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePart);
                                                    XmlAttribute attri1 = xmlDoc.CreateAttribute(TACommon.strNodePartNo);

                                                    // Each part line needs at least eight pieces. Pieces
                                                    // 1, 3, 5 and 7 become the strNodePartNo,
                                                    // strNodePartQty, strNodePartDesc and
                                                    // strNodePartNotes attributes, and a shorter line
                                                    // throws.
                                                    attri1.Value = PMresult1[1].Trim();
                                                    elePart.Attributes.Append(attri1);
                                                    XmlAttribute attri2 = xmlDoc.CreateAttribute(TACommon.strNodePartQty);
                                                    attri2.Value = PMresult1[3].Trim();
                                                    elePart.Attributes.Append(attri2);
                                                    XmlAttribute attri3 = xmlDoc.CreateAttribute(TACommon.strNodePartDesc);
                                                    attri3.Value = PMresult1[5].Trim();
                                                    elePart.Attributes.Append(attri3);
                                                    XmlAttribute attri4 = xmlDoc.CreateAttribute(TACommon.strNodePartNotes);
                                                    attri4.Value = PMresult1[7].Trim();
                                                    elePart.Attributes.Append(attri4);
                                                    eleParts.AppendChild(elePart);
                                                    if (n == tempArray.Length - 2)
                                                        eleTechTip.AppendChild(eleParts);
                                                }
                                            }

                                            
                                        }

                                    }
                                    else
                                    {
                                        XmlElement elePara;
                                        // Non-PM tech tips keep the text unchanged, newlines
                                        // included, inside a single Para element.
                                        elePara = xmlDoc.CreateElement(TACommonDBString.strFldPara);
                                        elePara.InnerText = strPara;
                                        eleTechTip.AppendChild(elePara);
                                    }
                                }

                                // Counts only tests that passed the filter; the check after the
                                // loop relies on it.
                                intTestCount++;
                            }
                        }
                        if (intTestCount == 0)
                        {
                            // A system with no kept test is removed, so empty System elements
                            // never reach the file. The Inspection and its Column list stay even
                            // if all of its systems are removed.
                            eleInspection.RemoveChild(eleSystem);
                        }
                    }
                }
                /* - end - inspection, column and system element -*/

                xmlDoc.Save(strSRXML);
            }
            catch (Exception ex)
            {
                // Logged with codes 1004/3006. Because saving is the last step, any earlier
                // failure leaves the target file as it was.
                Bellatec.TA.BusinessLayer.ExceptionWriter.WriteToLog(1004, 3006,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }

        }

        /// Similar in function to the CreateServiceReportXMLDoc method,
        /// but appends the report to the existing XML file.
        public void AppendServiceReport(string strSRXML)
        {
            // strSRXML must name an existing, well-formed report file. A missing or unparsable
            // file is logged, and nothing is written.
            try
            {
                DataTable tblAnalysis = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis];
                DataTable tblInspection = TACommon.dsTA.Tables[TACommonDBString.strTblInsp];
                DataTable tblColumn = TACommon.dsTA.Tables[TACommonDBString.strTblCols];

                // Initialization of required variables
                XmlDocument xmlDoc = new XmlDocument();
                // A null resolver stops Load from fetching external resources, such as a DTD that
                // the file references.
                xmlDoc.XmlResolver = null;

                // The existing content stays in memory, and the whole document, with the old
                // reports plus the new one, is written back to the same path at the end.
                xmlDoc.Load(strSRXML);
                // Unlike the fresh report, the session ID is not written into the XML. It is
                // stored on analysis row 0 of the shared DataSet, and the column is added first
                // when absent. Columns.Add with only a name creates a string column, so the ID is
                // kept as text and later readers of dsTA see it.
                if (!TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Columns.Contains(TACommonDBString.strFldSessionID))
                {
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Columns.Add(TACommonDBString.strFldSessionID);
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldSessionID] = TAHeader.intSessionID;
                }
                else
                {
                    TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldSessionID] = TAHeader.intSessionID;
                }
                
                XmlElement rootReport;
                XmlElement eleReport, eleHeader;


                /* - beginning - header element -*/

                // root element report: <Report> 
                rootReport = xmlDoc.CreateElement(TACommonXMLString.strEleReport);
                // Each call adds another Report beside those already under the file's root, so two
                // calls for the same session leave two reports in the file.
                xmlDoc.DocumentElement.AppendChild(rootReport);

                // <ProductDeliveryText> element within <Report>: <ProductDeliveryText>
                eleReport = xmlDoc.CreateElement(TACommonDBString.strFldPD);
                // Row 0 must exist here as well, and ProductDeliveryText is appended even when it
                // is empty.
                if (tblAnalysis.Rows[0][TACommonDBString.strFldPD].ToString() != "".ToString())
                {
                    eleReport.InnerText = tblAnalysis.Rows[0][TACommonDBString.strFldPD].ToString();
                }
                rootReport.AppendChild(eleReport);
                // element: <Header> element within <Report>
                eleHeader = xmlDoc.CreateElement(TACommonXMLString.strEleHeader);
                rootReport.AppendChild(eleHeader);


                // element: <SerialNumber> element within <Header>
                XmlElement eleSN;
                // The header is built exactly as in CreateServiceReportXMLDoc, with every element
                // appended even when empty, in the same fixed order.
                eleSN = xmlDoc.CreateElement(TACommonXMLString.strEleSN);
                // element: <Model> element within <Header>
                XmlElement eleModel;
                eleModel = xmlDoc.CreateElement(TACommonXMLString.strEleModel);
                // element: <DealerCode> element within <Header>
                XmlElement eleDlrCode;
                eleDlrCode = xmlDoc.CreateElement(TACommonXMLString.strEleDlrCode);
                // element: <Inspector> element within <Header>
                XmlElement eleInspector;
                eleInspector = xmlDoc.CreateElement(TACommonXMLString.strEleInspector);
                // element: <WorkOrder> element within <Header>
                XmlElement eleWO;
                eleWO = xmlDoc.CreateElement(TACommonXMLString.strEleWO);
                // element: <Customer> element within <Header>
                XmlElement eleCust;
                eleCust = xmlDoc.CreateElement(TACommonXMLString.strEleCust);
                // element: <AmbientTemparature> element within <Header>
                XmlElement eleTemp;
                eleTemp = xmlDoc.CreateElement(TACommonXMLString.strEleTemp);
                // attribute: <TemparatureUnit> element within <Header>
                XmlElement eleTempUnit;
                eleTempUnit = xmlDoc.CreateElement(TACommonXMLString.strEleTempUnit);
                // element: <Time> element within <Header>
                XmlElement eleTime;
                eleTime = xmlDoc.CreateElement(TACommonXMLString.strEleTime);
                // Each appended report carries its own format attributes, so reports added under
                // different cultures can each be read with their own patterns.
                eleTime.SetAttribute(TACommonXMLString.strAttrFormat,
                        Application.CurrentCulture.DateTimeFormat.LongTimePattern);
                // element: <Date> element within <Header>
                XmlElement eleDate;
                eleDate = xmlDoc.CreateElement(TACommonXMLString.strEleDate);
                eleDate.SetAttribute(TACommonXMLString.strAttrFormat,
                        Application.CurrentCulture.DateTimeFormat.ShortDatePattern);

                XmlElement eleManufacturer;
                eleManufacturer = xmlDoc.CreateElement(TACommonXMLString.strEleManufacturer);

                XmlElement eleSpecifyOther;
                eleSpecifyOther = xmlDoc.CreateElement(TACommonXMLString.strEleSpecifyOther);

                XmlElement eleSMU;
                eleSMU = xmlDoc.CreateElement(TACommonXMLString.strEleSMU);

                XmlElement eleSMUOptions;
                eleSMUOptions = xmlDoc.CreateElement(TACommonXMLString.strEleSMUOptions);

                // Setting header value
                if (TAHeader.strSerialNo != "".ToString())
                {
                    eleSN.InnerText = TAHeader.strSerialNo;
                }
                if (TAHeader.strModel != "".ToString())
                {
                    eleModel.InnerText = TAHeader.strModel;
                }
                if (TAHeader.strDealer != "".ToString())
                {
                    eleDlrCode.InnerText = TAHeader.strDealer;
                }
                if (TAHeader.strInspector != "".ToString())
                {
                    eleInspector.InnerText = TAHeader.strInspector;
                }
                if (TAHeader.strWorkOrder != "".ToString())
                {
                    eleWO.InnerText = TAHeader.strWorkOrder;
                }
                if (TAHeader.strCustomer != "".ToString())
                {
                    eleCust.InnerText = TAHeader.strCustomer;
                }

                // As in the fresh report, temperature and SMU are always written, even with a
                // default value.
                eleTemp.InnerText = TAHeader.decTemparature.ToString();

                if (TAHeader.strTempOption != "".ToString())
                {
                    eleTempUnit.InnerText = TAHeader.strTempOption;
                }
                if (TAHeader.dtInspectionTime.ToLongTimeString() != "".ToString())
                {
                    eleTime.InnerText = TAHeader.dtInspectionTime.ToLongTimeString();
                }
                if (TAHeader.dtInspectionDate.ToShortDateString() != "".ToString())
                {
                    eleDate.InnerText = TAHeader.dtInspectionDate.ToShortDateString();
                }
                if (TAHeader.strCboManufacturer != "".ToString())
                {
                    eleManufacturer.InnerText = TAHeader.strCboManufacturer;
                }
                if (TAHeader.strSpecifyOtherManufacturer != "".ToString())
                {
                    eleSpecifyOther.InnerText = TAHeader.strSpecifyOtherManufacturer;
                }

                eleSMU.InnerText = TAHeader.decSMU.ToString();
                
                if (TAHeader.strSMUOption != "".ToString())
                {
                    eleSMUOptions.InnerText = TAHeader.strSMUOption;
                }


                eleHeader.AppendChild(eleSN);
                eleHeader.AppendChild(eleModel);
                eleHeader.AppendChild(eleDlrCode);
                eleHeader.AppendChild(eleInspector);
                eleHeader.AppendChild(eleWO);
                eleHeader.AppendChild(eleCust);
                eleHeader.AppendChild(eleTemp);
                eleHeader.AppendChild(eleTempUnit);
                eleHeader.AppendChild(eleTime);
                eleHeader.AppendChild(eleDate);
                eleHeader.AppendChild(eleManufacturer);
                eleHeader.AppendChild(eleSpecifyOther);
                eleHeader.AppendChild(eleSMU);
                eleHeader.AppendChild(eleSMUOptions);
                /* - end - header element -*/


                /* - beginning - inspection, column and system element -*/

                XmlElement eleInspection;
                XmlElement eleColumn;
                XmlElement eleSystem;
                XmlElement eleTest;
                XmlElement eleRow;
                // Inspection row i is again paired with column-table row i, so the same matching
                // row counts are required.
                for (int i = 0; i < tblInspection.Rows.Count; i++)
                {
                    // element: <Inspection> element within <Report>
                    eleInspection = xmlDoc.CreateElement(TACommonDBString.strTblInsp);
                    // The type, kept here in a local, again chooses between PM parsing and a raw
                    // Para element for tech tips.
                    String strTempInspectionType = tblInspection.Rows[i][TACommonXMLString.strAttType].ToString();
                    eleInspection.SetAttribute(TACommonXMLString.strAttType, tblInspection.Rows[i][TACommonXMLString.strAttType].ToString());
                    rootReport.AppendChild(eleInspection);
                    
                    // element: <Column> element within <Inspection>
                    eleColumn = xmlDoc.CreateElement(TACommonDBString.strTblCols);
                    eleInspection.AppendChild(eleColumn);

                    // element: <Col> element within <Column>
                    DataRow[] childRowsCol = tblColumn.Rows[i].GetChildRows(TACommonDBString.strFldColsCol);
                    foreach (DataRow childRowCol in childRowsCol)
                    {
                        eleRow = xmlDoc.CreateElement(TACommonXMLString.strEleCol);
                        if (childRowCol[0].ToString() != "".ToString()) 
                        {
                            eleRow.InnerText = childRowCol[0].ToString();
                        }
                        eleColumn.AppendChild(eleRow);
                    }

                    // element: <System> element within <Inspection>
                    DataRow[] childRowsSys = tblInspection.Rows[i].GetChildRows(TACommonDBString.strFldInspSys);
                    foreach (DataRow childRowSys in childRowsSys)
                    {
                        int intTestCount = 0;    // used to add condition to check for empty test

                        // The same cutoff applies: reaching the strSysNameOSS system ends this
                        // inspection's list of systems.
                        if (childRowSys[TACommonDBString.strFldName].ToString().Equals(TACommon.strSysNameOSS))
                        {
                            break;
                        }
                        eleSystem = xmlDoc.CreateElement(TACommonXMLString.strEleSystem);
                        eleSystem.SetAttribute(TACommonDBString.strFldName, childRowSys[TACommonDBString.strFldName].ToString());
                        eleInspection.AppendChild(eleSystem);

                        DataTable tblTechTip = new DataTable();
                        tblTechTip = TACommon.dsTA.Tables[TACommonDBString.strTblTest2];
                        // The test rows must belong to the strTblTest2 table for the child lookup
                        // through this relation to work.
                        DataRelation childRelTechTip = tblTechTip.ChildRelations[0];

                        // element: <Test> element within <System>
                        DataRow[] childRowsTest = childRowSys.GetChildRows(TACommonDBString.strFldSysTest);
                        foreach (DataRow childRowTest in childRowsTest)
                        {
                            bool flag = true;
                            if (TACommon.strContentToServiceReport == TACommon.strSendAARSToServRpt)
                            {
                                // As in the CreateServiceReportXMLDoc filter, this check keeps a
                                // test whose status is Action or Monitor, or whose repair
                                // recommendation is something other than strNone.
                                if ((childRowTest[TACommonDBString.strFldStatus].ToString() != TACommon.strAction)
                                    && (childRowTest[TACommonDBString.strFldStatus].ToString() != TACommon.strMonitor)
                                    && (childRowTest[TACommonDBString.strFldRR].ToString().Trim() == TACommon.strNone))
                                {
                                    flag = false;
                                }
                            }
                            else
                            {
                                // This is the same rule for empty tests; for example, an empty
                                // status, comments, repair and units with observation "0" drop the
                                // test, while "0.0" keeps it.
                                if ((childRowTest[TACommonDBString.strColStatus].ToString().Equals("Blank") ||
                                    (childRowTest[TACommonDBString.strColStatus].ToString().Equals(""))))
                                {
                                    if ((childRowTest[TACommonDBString.strColComments].ToString().Equals("")) &&
                                        (childRowTest[TACommonDBString.strColRepairRec].ToString().Equals(""))
                                        && (childRowTest[TACommonDBString.strColUnits].ToString().Equals("")))
                                    {
                                        if ((childRowTest[TACommonDBString.strColObservation].ToString().Equals(""))
                                            || (childRowTest[TACommonDBString.strColObservation].ToString().Equals("0"))
                                            || (childRowTest[TACommonDBString.strColObservation].ToString().Equals("0.00")))
                                        {
                                            flag = false;
                                        }
                                    }
                                }
                            }
                            if (flag == true)
                            {
                                eleTest = xmlDoc.CreateElement(TACommonXMLString.strEleTest);
                                eleSystem.AppendChild(eleTest);
                                int intRowCount = 0;
                                foreach (DataRow childRowCol in childRowsCol)
                                {
                                    String strCol = childRowCol[0].ToString();
                                    strCol = TACommon.XMLColumnName(strCol);
                                    eleRow = xmlDoc.CreateElement(strCol.ToString());
                                    // Every column still yields an element, so each Test has one
                                    // child for each column row, empty or not.
                                    if (childRowTest[strCol.ToString()].ToString() != "".ToString())
                                    {
                                        // As before, a "Blank" status under the exact name
                                        // "status" is written as empty text.
                                        if (strCol == "status" && childRowTest[strCol.ToString()].ToString() == "Blank")
                                        {
                                            eleRow.InnerText = "";
                                        }
                                        else
                                        {
                                            eleRow.InnerText = childRowTest[strCol.ToString()].ToString();
                                        }
                                    }
                                    eleTest.AppendChild(eleRow);
                                    intRowCount++;
                                }

                                // element: <TechTip> element within <Test>
                                DataRow[] childRowTechTip = childRowTest.GetChildRows(childRelTechTip);
                                foreach (DataRow rowTechTip in childRowTechTip)
                                {
                                    XmlElement eleTechTip;
                                    eleTechTip = xmlDoc.CreateElement(TACommonDBString.strFldTechTip);
                                    eleTest.AppendChild(eleTechTip);
                                    String strPara = rowTechTip[TACommonDBString.strFldPara].ToString();
                                    // PM text is split the same way as in the fresh report: '\n'
                                    // between lines, ':' and tab within a line, values at the odd
                                    // indices.
                                    if (strTempInspectionType == "PM")
                                    {
                                        if (strPara.Trim() != "")
                                        {
                                            String comma = ":\t";
                                            char[] ch = comma.ToCharArray();
                                            char ch1 = '\n';
                                            XmlElement elePart;
                                            string[] result = strPara.Split(ch1);
                                            for (int n = 0; n < result.Length; n++)
                                            {
                                                String resl;
                                                if (n == 0)
                                                {
                                                    resl = result[0].ToString().Trim();
                                                    String[] result1 = resl.Split(ch);
                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePMNotes);
                                                    // The notes line needs at least two pieces; fewer
                                                    // throw and drop the whole append.
                                                    elePart.InnerText = result1[1].Trim();
                                                    eleTechTip.AppendChild(elePart);
                                                }
                                                else if (n == 1)
                                                {
                                                    // for compcode, jobcode, modcode
                                                    String resl1 = result[1].ToString().Trim();
                                                    // The codes line needs at least six pieces, with
                                                    // pieces 1, 3 and 5 used as the three codes.
                                                    string[] result2 = resl1.Split(ch);

                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePMCompCode);
                                                    elePart.InnerText = result2[1].Trim();
                                                    eleTechTip.AppendChild(elePart);

                                                    XmlElement elePart2 = xmlDoc.CreateElement(TACommon.strNodePMJobCode);
                                                    elePart2.InnerText = result2[3].Trim();
                                                    eleTechTip.AppendChild(elePart2);

                                                    XmlElement elePart3 = xmlDoc.CreateElement(TACommon.strNodePMModCode);
                                                    elePart3.InnerText = result2[5].Trim();
                                                    eleTechTip.AppendChild(elePart3);
                                                }
                                                else if (n != (result.Length - 1))
                                                {
                                                    // for Part Number, Quantity, Description, Notes
                                                    resl = result[n].ToString().Trim();
                                                    String[] result1 = resl.Split(ch);
                                                    // Unlike the fresh report, each part line gets its
                                                    // own Parts element holding one Part, appended at
                                                    // once. For example, two part lines give two Parts
                                                    // siblings under TechTip.
                                                    XmlElement eleParts = xmlDoc.CreateElement(TACommon.strNodeParts);
                                                    elePart = xmlDoc.CreateElement(TACommon.strNodePart);

                                                    XmlAttribute PMresult1 = xmlDoc.CreateAttribute(TACommon.strNodePartNo);

                                                    // Part lines need at least eight pieces; a shorter
                                                    // line throws, and the append is abandoned before
                                                    // the save.
                                                    PMresult1.Value = result1[1].Trim();
                                                    elePart.Attributes.Append(PMresult1);
                                                    XmlAttribute PMresult2 = xmlDoc.CreateAttribute(TACommon.strNodePartQty);
                                                    PMresult2.Value = result1[3].Trim();
                                                    elePart.Attributes.Append(PMresult2);
                                                    XmlAttribute PMresult3 = xmlDoc.CreateAttribute(TACommon.strNodePartDesc);
                                                    PMresult3.Value = result1[5].Trim();
                                                    elePart.Attributes.Append(PMresult3);
                                                    XmlAttribute PMresult4 = xmlDoc.CreateAttribute(TACommon.strNodePartNotes);
                                                    PMresult4.Value = result1[7].Trim();
                                                    elePart.Attributes.Append(PMresult4);

                                                    eleParts.AppendChild(elePart);
                                                    eleTechTip.AppendChild(eleParts);
                                                }
                                            }
                                        }
                                    }
                                    else
                                    {
                                        XmlElement elePara;
                                        elePara = xmlDoc.CreateElement(TACommonDBString.strFldPara);
                                        // Non-PM tech-tip text is stored unchanged in a single
                                        // Para element.
                                        elePara.InnerText = strPara;
                                        eleTechTip.AppendChild(elePara);
                                    }
                                }

                                intTestCount++;
                            }
                        }
                        if (intTestCount == 0)
                        {
                            // Systems with no kept test are removed here too, so only systems with
                            // at least one Test are saved.
                            eleInspection.RemoveChild(eleSystem);
                        }
                    }
                }
                /* - end - inspection, column and system element -*/

                xmlDoc.Save(strSRXML);
            }
            catch (Exception ex)
            {
                // Logged like the fresh report. The file on disk is replaced only by the final
                // Save, so an earlier failure leaves it unchanged.
                Bellatec.TA.BusinessLayer.ExceptionWriter.WriteToLog(1004, 3006,
                    System.Reflection.MethodBase.GetCurrentMethod().Name, ex.Message);
            }

        }        
    }
}
