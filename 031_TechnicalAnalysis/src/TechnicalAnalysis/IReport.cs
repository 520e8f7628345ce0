/*
 * Builds the DataSet behind the inspection reports and hands its display settings to the report.
 * The abstract IReport class builds caption, report-header, inspection-header, system, test,
 * tech-tip and additional-comments tables, and writes their XML schema to a file. It then copies
 * filtered rows from the shared analysis DataSet in TACommon.dsTA into those tables. A caller
 * first picks an inspection type through one of the Set...InspType methods; the IReportInspType
 * object stored there later supplies the row filter, header values, per-test values and
 * display-property changes. Subclasses fix the report title and change which test rows are copied
 * and how. HeaderLinkLabel is a LinkLabel that lets only Space and Tab through its command-key
 * handling.
 */
using System;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Reflection;
 
namespace TechnicalAnalysis
{
    /// <summary>
    /// Carries the values IReport.ReportDisplayProperties applies to the report as attached
    /// properties: two section labels and whether the tech-tips section is shown.
    /// </summary>
    public class DisplayProperties
    {
        private string strMainSection;          //the name of the header of the Main Section of Inspection Report e.g. TechTips, NA, NA
        private string strTechTipsSection;      //the label of the header of the Tech Tips Section of the Report
        private bool blnShowTechTips;           //whether or not to show the Tech Tips Section, Users may decide by using the show tech tips checkbox

        /// <summary>
        /// ShowTechTips is not set here, so it starts as false, the bool default; the two section
        /// labels start from shared TACommon constants and are normally overwritten by
        /// IReport.ReportDisplayProperties.
        /// </summary>
        public DisplayProperties()  //Constructor
        {
            strMainSection = TACommon.strDefault;
            strTechTipsSection = TACommon.strNone;
        }

        //Display Properties of Tech Tips Section
        public string TechTipsSection
        {
            get {return strTechTipsSection;}
            set 
            { 
                strTechTipsSection = value;
            }
        }
        
        //Display Properties of Main Section of Inspection Report
        public string MainSection
        {
            get {return strMainSection;}
            set { strMainSection = value;}
        }

        //Property for Show Tech Tips
        public bool ShowTechTips
        {
            get {return blnShowTechTips;}
            set
            {
                blnShowTechTips = value;
            }
        }
    }

    //Base Class for the types of reports
    public abstract class IReport
    {
        /// <summary>
        /// Rebuilt from scratch by CreateReportDataSet on every GetDataSet call, so rows from an
        /// earlier call are not kept.
        /// </summary>
        protected DataSet dsReport;
        /// <summary>
        /// Strategy object for the chosen inspection type; it stays null until one of the
        /// Set...InspType methods runs, and the filter, header and test-row code below all read it.
        /// </summary>
        protected IReportInspType objReportInspType;

        #region Set Report Insp Type
        //Sets the inspection type of the report
        public virtual void SetTA1InspType()
        {
            // Each setter replaces the previous inspection-type object, so the last setter called
            // decides the report's inspection type.
            objReportInspType = new CTA1();
        }
        public virtual void SetTA2InspType()
        {
            objReportInspType = new CTA2();
        }
        public virtual void SetDailyInspType()
        {
            objReportInspType = new CDaily();
        }
        public virtual void SetPMInspType()
        {
            objReportInspType = new CPM();
        }

        //Gets the filter expression for selecting rows in the actual DataSet
        protected virtual string GetFilterExpression()
        {
            // Joins the inspection type's own filter and the non-OSS clause with And, in
            // DataTable.Select syntax, so GetDataSet keeps only system rows that match both; this
            // throws if no setter has run yet, because the field is still null.
            return  objReportInspType.InspTypeFilterExpr  + " And " +  
                    TACommonXMLString.strSystemNotOSS;
        }
        #endregion
        #region Data Creation
        //Creates a data set for the report, with relations, depending on the subclass.
        protected void CreateReportDataSet()
        {
            // The DataSet name becomes the root element of the XML and of the schema written at
            // the end of this method.
            dsReport = new DataSet(TACommonDBString.strDSAlyType);

            // The three header tables each get exactly one row from their builder methods; each
            // builder logs an exception and returns null instead of throwing.
            DataTable dtLanguageCaptions = GetLanguageCaptions(); 
            dsReport.Tables.Add(dtLanguageCaptions);

            DataTable dtReportHeader = GetReportHeader();
            dsReport.Tables.Add(dtReportHeader);

            DataTable dtInspHeader = GetInspectionHeader();
            dsReport.Tables.Add(dtInspHeader);

            // Commits the rows added so far, so the three single-row header tables hold unchanged
            // rows before the empty detail tables are added.
            dsReport.AcceptChanges();

            // The system, test and tech-tip tables must all be added before the relations below,
            // because Relations.Add looks them up by name in dsReport.Tables.
            DataTable dtSystem = CreateSystemTable();
            dsReport.Tables.Add(dtSystem);

            DataTable dtTest = CreateTestTable();
            dsReport.Tables.Add(dtTest);

            DataTable dtRptTestTechTips = CreateTestTechTipsTable();
            dsReport.Tables.Add(dtRptTestTechTips);
            
            // With the default constraints, this relation makes SystemName unique in the system
            // table and requires every test row's SystemName to exist there; GetDataSet therefore
            // adds each system row before its tests.
            DataRelation dlSystemTest = dsReport.Relations.Add(
                TACommonXMLString.strEleSystem,
                dsReport.Tables[TACommonDBString.strTblSystem].Columns[TACommonDBString.strSystemName],
                dsReport.Tables[TACommonDBString.strTblTest2].Columns[TACommonDBString.strSystemName]
                );
            // Nested makes XML output place each test element inside its system element instead of
            // listing the tables side by side.
            dlSystemTest.Nested=true;
            // Makes TestID unique in the test table and requires every tech-tip row's TestID to
            // match an existing test, so a test row must be added before its tips, and a duplicate
            // TestID throws.
            DataRelation dlTestTestTechTip = dsReport.Relations.Add(
                TACommonXMLString.strEleTest,
                dsReport.Tables[TACommonDBString.strTblTest2].Columns[TACommonDBString.strTestID],
                dsReport.Tables[TACommonDBString.strFldTechTip].Columns[TACommonDBString.strTestID]
                );
            dlTestTestTechTip.Nested = true;

            // Added after the relations and linked to no other table, so its rows need no matching
            // parent.
            DataTable dtAdditionalComments = CreateAdditionalCommentsTable();
            dsReport.Tables.Add(dtAdditionalComments);
            dsReport.AcceptChanges();

            // The schema comes only from tables, columns, relations and column mappings, so it is
            // complete even though the detail tables are still empty; the file is overwritten on
            // every call.
            string strXmlSchema = dsReport.GetXmlSchema();
            System.IO.StreamWriter writer = new System.IO.StreamWriter(TACommon.strReportXMLLocation  +
                System.IO.Path.DirectorySeparatorChar + @"TAReportSchema.xsd");
            writer.Write(strXmlSchema.ToString());
            writer.Close();
        }

        //Creates table with language captions.
        private DataTable GetLanguageCaptions()
        {
            // Returns one row whose column names are caption keys and whose values are the
            // matching translated strings, so the report can look up every label in the current
            // language.
            try
            {
                //Next line is just to initialise the static memeber stuff when report is run from admin 
                //without doing any analysis
                objReportInspType.GetInspType(); 
                string strReportType = GetReportType();

                //create table
                DataTable dtLanguageCaptions = new DataTable(TACommonDBString.strLangCaptions);
                //create columns for the table
                dtLanguageCaptions.Columns.Add(TACommon.strStatus);
                dtLanguageCaptions.Columns.Add(TACommon.strDesc);
                dtLanguageCaptions.Columns.Add(TACommon.strComments);
                dtLanguageCaptions.Columns.Add(TACommon.strRR);
                dtLanguageCaptions.Columns.Add(TACommon.strUnits);
                dtLanguageCaptions.Columns.Add(TACommon.strObserv);
                dtLanguageCaptions.Columns.Add(TACommon.strSpec);
                dtLanguageCaptions.Columns.Add(TACommon.strPlusTol);
                dtLanguageCaptions.Columns.Add(TACommon.strNegTol);
                dtLanguageCaptions.Columns.Add(TACommon.strSystemName);
                dtLanguageCaptions.Columns.Add(TACommon.strAction);
                dtLanguageCaptions.Columns.Add(TACommon.strMonitor);
                dtLanguageCaptions.Columns.Add(TACommon.strNormal);
                dtLanguageCaptions.Columns.Add(TACommon.strResolved);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleSN);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleModel);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleDlrCode);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleInspector);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleCustName);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleWO);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleTemp);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleTime);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleDate);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleManufacturer);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleSpecifyOther);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleSMU);
                dtLanguageCaptions.Columns.Add(TACommonXMLString.strEleNoRecordsFound);
                //Get other captions
                dtLanguageCaptions.Columns.Add(TACommon.strCharN);
                dtLanguageCaptions.Columns.Add(TACommon.strCharM);
                dtLanguageCaptions.Columns.Add(TACommon.strCharA);
                dtLanguageCaptions.Columns.Add(TACommon.strCharR);
                dtLanguageCaptions.Columns.Add(TACommon.strItemNo);
                dtLanguageCaptions.Columns.Add(TACommon.strAdditComments);
                dtLanguageCaptions.Columns.Add(TACommon.strTechTips);
                dtLanguageCaptions.Columns.Add(TACommon.strBlank);
                // The literal is both the column name here and the key used when the value is set
                // below, so both places must change together.
                dtLanguageCaptions.Columns.Add("Not Applicable");

                // The XML element keys below are paired with differently named language keys, for
                // example strEleSN with strSerialNumber, so the pairs cannot be derived from each
                // other's names.
                TALanguage lang = new TALanguage();
                //create a new row for  the table
                DataRow drCaption = dtLanguageCaptions.NewRow();
                //set the fields of the row
                drCaption[TACommon.strStatus] = lang.RetrieveCaption(TACommonLangString.strStatus);
                drCaption[TACommon.strDesc] = lang.RetrieveCaption(TACommonLangString.strDesc);
                drCaption[TACommon.strComments] = lang.RetrieveCaption(TACommonLangString.strComments);
                drCaption[TACommon.strRR] = lang.RetrieveCaption(TACommonLangString.strRR);
                drCaption[TACommon.strUnits] = lang.RetrieveCaption(TACommonLangString.strUnits);
                drCaption[TACommon.strObserv] = lang.RetrieveCaption(TACommonLangString.strObserv);
                drCaption[TACommon.strSpec] = lang.RetrieveCaption(TACommonLangString.strSpecified);
                drCaption[TACommon.strPlusTol] = lang.RetrieveCaption(TACommonLangString.strPlusTol);
                drCaption[TACommon.strNegTol] = lang.RetrieveCaption(TACommonLangString.strNegTol);
                drCaption[TACommon.strSystemName] = lang.RetrieveCaption(TACommonLangString.strSystemName);
                drCaption[TACommon.strAction] = lang.RetrieveCaption(TACommonLangString.strAction);
                drCaption[TACommon.strMonitor] = lang.RetrieveCaption(TACommonLangString.strMonitor);
                drCaption[TACommon.strNormal] = lang.RetrieveCaption(TACommonLangString.strNormal);
                drCaption[TACommon.strResolved] = lang.RetrieveCaption(TACommonLangString.strResolved);
                drCaption[TACommonXMLString.strEleSN] = lang.RetrieveCaption(TACommonLangString.strSerialNumber);
                drCaption[TACommonXMLString.strEleModel] = lang.RetrieveCaption(TACommonLangString.strModel);
                drCaption[TACommonXMLString.strEleCustName] = lang.RetrieveCaption(TACommonLangString.strCustomer);
                drCaption[TACommonXMLString.strEleWO] = lang.RetrieveCaption(TACommonLangString.strWO);
                drCaption[TACommonXMLString.strEleTime] = lang.RetrieveCaption(TACommonLangString.strTime);
                drCaption[TACommonXMLString.strEleDate] = lang.RetrieveCaption(TACommonLangString.strDate);
                drCaption[TACommonXMLString.strEleInspector] = lang.RetrieveCaption(TACommonLangString.strInspector);
                drCaption[TACommonXMLString.strEleDlrCode] = lang.RetrieveCaption(TACommonLangString.strDealerCode);
                drCaption[TACommonXMLString.strEleTemp] = lang.RetrieveCaption(TACommonLangString.strTemp);
                drCaption[TACommonXMLString.strEleManufacturer] = lang.RetrieveCaption(TACommonLangString.strManufacturer);
                drCaption[TACommonXMLString.strEleSpecifyOther] = lang.RetrieveCaption(TACommonLangString.strSpecifyOther);
                drCaption[TACommonXMLString.strEleSMU] = lang.RetrieveCaption(TACommonLangString.strSMU);
                drCaption[TACommonXMLString.strEleNoRecordsFound] = lang.RetrieveCaption(TACommonLangString.strNoRecordsFound);
                //Get other captions
                drCaption[TACommon.strCharN] = lang.RetrieveCaption(TACommonLangString.strCharN);
                drCaption[TACommon.strCharM] = lang.RetrieveCaption(TACommonLangString.strCharM);
                drCaption[TACommon.strCharA] = lang.RetrieveCaption(TACommonLangString.strCharA);
                drCaption[TACommon.strCharR] = lang.RetrieveCaption(TACommonLangString.strCharR);
                drCaption[TACommon.strItemNo] = lang.RetrieveCaption(TACommonLangString.strItemNo);
                drCaption[TACommon.strAdditComments] = lang.RetrieveCaption(TACommonLangString.strAdditComments);
                drCaption[TACommon.strTechTips] = lang.RetrieveCaption(TACommonLangString.strTechTips);
                drCaption[TACommon.strBlank] = lang.RetrieveCaption(TACommonLangString.strBlank);
                drCaption["Not Applicable"] = lang.RetrieveCaption(TACommonLangString.strNotApplicable);
                //add the new row to the table
                dtLanguageCaptions.Rows.Add(drCaption);
                return dtLanguageCaptions;
            }
            catch (Exception e)
            {
                // Any failure while building the table is logged with fixed codes and the method
                // name, and null is returned instead of a table.
                ExceptionWriter.WriteToLog(
                    2003, 3006, 
                    MethodBase.GetCurrentMethod().Name, e.Message);
                return null;
            }
        }

        //Creates table with report header data. This has the logos (dealer and  manufacturer),
        //the type of inspection.
        private DataTable GetReportHeader()
        {
            // Returns one row holding the inspection type, its header mode, the product family,
            // the report title, the image path and both logos as byte arrays with show/hide flags.
            try
            {
                string strInspType = objReportInspType.GetInspType();
                string strReportType = GetReportType(); //"Inspection Report", "SSSR",etc
                
                DataTable dtReportHeader = new DataTable(TACommonDBString.strTblRH);
                dtReportHeader.Columns.Add(TACommonDBString.strFldTA);
                dtReportHeader.Columns.Add(TACommonDBString.strFldTAMode);
                dtReportHeader.Columns.Add(TACommonDBString.strFldProdFamily);
                dtReportHeader.Columns.Add(TACommonDBString.strFldReportType);
                dtReportHeader.Columns.Add(TACommonDBString.strFldImagePath);
                dtReportHeader.Columns.Add(TACommonDBString.strFldCompanyLogo, typeof(System.Byte[]));
                dtReportHeader.Columns.Add(TACommonDBString.strFldDisplayCompanyLogo, typeof(System.Boolean));
                dtReportHeader.Columns.Add(TACommonDBString.strFldDealerLogo, typeof(System.Byte[]));
                dtReportHeader.Columns.Add(TACommonDBString.strFldDisplayDealerLogo, typeof(System.Boolean));

                DataRow drReportHeader = dtReportHeader.NewRow();
                drReportHeader[TACommonDBString.strFldTA] = strInspType;

                // Must run before TACommon.strCompanyLogo is read, because ReadINI sets that
                // static from the theme file; if the file is missing the static keeps whatever
                // value it already had.
                ReadINI();
                drReportHeader[TACommonDBString.strFldImagePath] = TACommon.strImages;

                // An empty logo path sets the flag to false and stores no bytes; any other path is
                // read in full by GetImageFileByteArr, and a missing file surfaces as an exception
                // caught below.
                if (TACommon.strCompanyLogo == "")
                {
                    drReportHeader[TACommonDBString.strFldDisplayCompanyLogo] = false;
                    drReportHeader[TACommonDBString.strFldCompanyLogo] = null;
                }
                else
                {
                    drReportHeader[TACommonDBString.strFldDisplayCompanyLogo] = true;
                    drReportHeader[TACommonDBString.strFldCompanyLogo] = GetImageFileByteArr(TACommon.strCompanyLogo);
                }

                #region Dealer Logo
                // The dealer logo comes from TACommon.GetTADealerImagePath, not from the
                // strDealerLogo value that ReadINI sets.
                string dealerlogofile = "";

                // The setting is read again on every call and cached in TACommon; an empty value
                // or any casing of "true" enables the dealer logo, and any other value such as
                // "false" turns it off.
                TACommon.strUseLogoSetting = TACommon.settings.GetSetting(TACommon.strUseLogoXML, "");
                if (TACommon.strUseLogoSetting.Length == 0 || (TACommon.strUseLogoSetting.ToUpper() == "TRUE"))
                {
                    string TADealerImagePath = TACommon.GetTADealerImagePath();
                    // Even when enabled, the logo is shown only if the file at that path exists;
                    // otherwise dealerlogofile stays empty and the flag below is false.
                    if (System.IO.File.Exists(TADealerImagePath))
                    {
                        dealerlogofile = TADealerImagePath;

                    }                        
                }
                
                #endregion


                if (dealerlogofile != "")
                {
                    drReportHeader[TACommonDBString.strFldDisplayDealerLogo] = true;
                    drReportHeader[TACommonDBString.strFldDealerLogo] = GetImageFileByteArr(dealerlogofile);                    
                }
                else
                {
                    drReportHeader[TACommonDBString.strFldDisplayDealerLogo] = false;
                    drReportHeader[TACommonDBString.strFldDealerLogo] = null;
                }
              
                
                drReportHeader[TACommonDBString.strFldTAMode] = objReportInspType.GetInspTypeHdrValue();
                // Takes the product family from the first row of the analysis table; if that table
                // has no rows, the exception is caught below and the method returns null.
                drReportHeader[TACommonDBString.strFldProdFamily] = TACommon.dsTA.Tables[TACommonDBString.strTblAnalysis].Rows[0][TACommonDBString.strFldPD].ToString();
                drReportHeader[TACommonDBString.strFldReportType] = strReportType;
                dtReportHeader.Rows.Add(drReportHeader);
                return dtReportHeader;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToLog(
                    2003, 3006, 
                    MethodBase.GetCurrentMethod().Name, e.Message);
                return null;
            }
        }

        //Reads a file and returns the content in a byte array
        private byte[] GetImageFileByteArr(string strCurrFileName)
        {
            // Returns null for an empty name; otherwise it sizes a buffer to the file length and
            // fills it with one Read call.
            byte[] by1 = null;
            if (strCurrFileName != "")
            {
                System.IO.FileStream fs1 = new System.IO.FileStream(strCurrFileName, 
                    System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.Read);
                by1 = new byte[fs1.Length];
                fs1.Read(by1, 0, Convert.ToInt32(fs1.Length));
                fs1.Close();
            }
            return by1;
        }
        
        //Reads the INI File, and gets the dealer name and logos
        private bool ReadINI()
        {
            try
            {
                // The theme file sits in the TACommon.strThemes folder; if it is absent the method
                // returns false and leaves both logo statics unchanged.
                string strIniFile = TACommon.strThemes + System.IO.Path.DirectorySeparatorChar + TACommon.strDebrandFile;
                if (!System.IO.File.Exists(strIniFile))
                    return false;

                System.IO.StreamReader reader = new System.IO.StreamReader(strIniFile);
                string strLine = reader.ReadLine();     //first section header [DealerCodeXML]
                // Holds the file's lines in order, with unused slots left null; a file longer than
                // 30 lines throws IndexOutOfRangeException, which is caught below, so neither logo
                // static is updated.
                string[] strLines = new string[30];
                int i = 0;
                StringBuilder sb = new StringBuilder(strLine);
                // Stores the current line, then reads the next, so the null that marks end of file
                // is never stored; an empty file stores a single null.
                do                                      //read all sections
                {
                    strLines[i++] = strLine;
                    strLine = reader.ReadLine();
                    sb.Append(strLine);
                } while (strLine != null);
                reader.Close();

                i = 0;
                // i tracks the index of strL so that a section header's value can be taken from
                // the following line.
                foreach (string strL in strLines)
                {
                    int iNextRow = 0;
                    string strValue = "";
                    switch (strL)
                    {
                        // For the lines "[DealerLogo]" followed by "d.png", the candidate path is
                        // strLogos plus the separator plus "d.png", and it is kept only if that
                        // file exists.
                        case "[DealerLogo]":
                            iNextRow = i + 1;
                            strValue = TACommon.strLogos + System.IO.Path.DirectorySeparatorChar + strLines[iNextRow];
                            if (System.IO.File.Exists(strValue))
                                TACommon.strDealerLogo = strValue;
                            break;
                        // Unlike the dealer logo, the company logo path is stored without checking
                        // that the file exists; GetReportHeader reads it as long as the path is
                        // not empty.
                        case "[CompanyLogo]":
                            iNextRow = i + 1;
                            TACommon.strCompanyLogo = TACommon.strLogos + System.IO.Path.DirectorySeparatorChar + strLines[iNextRow];
                            break;
                    }
                    i++;
                }

                return true;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToLog(
                    2003, 3002, 
                    MethodBase.GetCurrentMethod().Name, e.Message);
                return false;
            }
        }

        //Creates Table with inspection header details
        private DataTable GetInspectionHeader()
        {
            // Returns one row of header fields such as serial number, model, customer and SMU; the
            // values come from the virtual FillInspectionHeaderValues, so subclasses decide what
            // is shown.
            try
            {
                DataTable dtRptInspHeader = new DataTable(TACommonXMLString.strEleHeader);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleSN);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleModel);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleDlrCode);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleInspector);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleCustName);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleWO);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleTemp);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleTU);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleTime);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleDate);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleManufacturer);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleSpecifyOther);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleSMU);
                dtRptInspHeader.Columns.Add(TACommonXMLString.strEleSMUOptions);

                DataRow drInspectionHeader = dtRptInspHeader.NewRow();

                FillInspectionHeaderValues(drInspectionHeader);
                
                dtRptInspHeader.Rows.Add(drInspectionHeader);
                return dtRptInspHeader;
            }
            catch (Exception e)
            {
                ExceptionWriter.WriteToLog(
                    2003, 3006, 
                    MethodBase.GetCurrentMethod().Name, e.Message);
                return null;
            }
        }

        /// <summary>
        /// Copies the header values held in TAHeader's static fields; time and date are formatted
        /// as long time and short date strings in the current culture.
        /// </summary>
        protected virtual void FillInspectionHeaderValues(DataRow drHeader)
        {
            drHeader[TACommonXMLString.strEleSN] = TAHeader.strSerialNo;
            drHeader[TACommonXMLString.strEleModel] = TAHeader.strModel;
            drHeader[TACommonXMLString.strEleCustName] = TAHeader.strCustomer;
            drHeader[TACommonXMLString.strEleWO] = TAHeader.strWorkOrder;
            drHeader[TACommonXMLString.strEleTime] = TAHeader.dtInspectionTime.ToLongTimeString();
            drHeader[TACommonXMLString.strEleDate] = TAHeader.dtInspectionDate.ToShortDateString();
            drHeader[TACommonXMLString.strEleInspector] = TAHeader.strInspector;
            drHeader[TACommonXMLString.strEleDlrCode] = TAHeader.strDealer;
            drHeader[TACommonXMLString.strEleTemp] = (TAHeader.decTemparature.ToString() ?? "");
            drHeader[TACommonXMLString.strEleTU] = TAHeader.strTempOption;
            drHeader[TACommonXMLString.strEleManufacturer] = TAHeader.strCboManufacturer;
            drHeader[TACommonXMLString.strEleSpecifyOther] = TAHeader.strSpecifyOtherManufacturer;
            drHeader[TACommonXMLString.strEleSMU] = (TAHeader.decSMU.ToString() ?? "");
            drHeader[TACommonXMLString.strEleSMUOptions] = TAHeader.strSMUOption;
        }

        //Creates Table with System Name details
        private DataTable CreateSystemTable()
        {
            // Its single column name must match the name used by the system-test relation and by
            // GetDataSet.
            DataTable dtSystem = new DataTable(TACommonDBString.strTblSystem);
            dtSystem.Columns.Add(TACommonDBString.strSystemName);
            return dtSystem;
        }

        //Creates report table with test details
        private DataTable CreateTestTable()
        {
            DataTable dtRptTest = new DataTable(TACommonDBString.strTblTest2);
            dtRptTest.Columns.Add(TACommonDBString.strColItemNo);
            dtRptTest.Columns.Add(TACommonDBString.strColStatus);
            dtRptTest.Columns.Add(TACommonDBString.strColDesc);
            dtRptTest.Columns.Add(TACommonDBString.strColComments);
            dtRptTest.Columns.Add(TACommonDBString.strColRepairRec);
            dtRptTest.Columns.Add(TACommonDBString.strColUnits);
            dtRptTest.Columns.Add(TACommonDBString.strColObservation);
            dtRptTest.Columns.Add(TACommonDBString.strColSpecification);
            dtRptTest.Columns.Add(TACommonDBString.strColPlusTol);
            dtRptTest.Columns.Add(TACommonDBString.strColMinusTol);
            // Hidden columns are not written as elements in the XML but stay available as relation
            // keys: SystemName links to the system table and TestID to the tech tips.
            DataColumn dc = dtRptTest.Columns.Add(TACommonDBString.strSystemName);
            dc.ColumnMapping = MappingType.Hidden;
            DataColumn dt = dtRptTest.Columns.Add(TACommonDBString.strTestID);
            dt.ColumnMapping = MappingType.Hidden;
            return dtRptTest;
        }

        //Creates report table with test techtip details
        private DataTable CreateTestTechTipsTable()
        {
            // The table name is the tech-tip field string, which the relation in
            // CreateReportDataSet and GetDataSet also use to find this table.
            DataTable dtRptTestTechTips = new DataTable(TACommonDBString.strFldTechTip);
            dtRptTestTechTips.Columns.Add(TACommonDBString.strColItemNo);
            dtRptTestTechTips.Columns.Add(TACommonDBString.strFldPara);
            dtRptTestTechTips.Columns.Add(TACommonDBString.strFldSISSC);
            dtRptTestTechTips.Columns.Add(TACommonDBString.strFldSISSM);
            DataColumn dTestID = dtRptTestTechTips.Columns.Add(TACommonDBString.strTestID);
            dTestID.ColumnMapping = MappingType.Hidden;
            return dtRptTestTechTips;
        }

        //Creates report table for additional comments
        private DataTable CreateAdditionalCommentsTable()
        {
            // Filled only for the blank paper report, with one numbered row per comment line and
            // its system name.
            DataTable dtAdditionalComments = new DataTable(TACommonDBString.strTblAdditionalComments);
            dtAdditionalComments.Columns.Add(TACommonDBString.strColItemNo);
            dtAdditionalComments.Columns.Add(TACommonDBString.strSystemName);
            return dtAdditionalComments;
        }

        #region Data Population
        //Returns the data set for the report
        public DataSet GetDataSet()
        {
            //create the data set
            CreateReportDataSet();
            
            //get handles to tables of data set
            DataTable dtRptSystem = dsReport.Tables[TACommonDBString.strTblSystem];
            // These handles point into dsReport, which CreateReportDataSet has just rebuilt, so
            // the tables start with no system, test or tech-tip rows.
            DataTable dtRptTest = dsReport.Tables[TACommonDBString.strTblTest2];
            DataTable dtRptTestTechTips = dsReport.Tables[TACommonDBString.strFldTechTip];

            //get handles to tables from standard DataSet Structure
            DataTable dtCommonSystem = new DataTable();
            dtCommonSystem = TACommon.dsTA.Tables[TACommonDBString.strTblSystem];
            // Relies on the first child relation of the shared system table linking systems to
            // tests, and on the first child relation of the shared test table linking tests to
            // tech tips.
            DataRelation drlCommonSystemTest = dtCommonSystem.ChildRelations[0];
            DataTable dtCommonTest = new DataTable();
            dtCommonTest = TACommon.dsTA.Tables[TACommonDBString.strTblTest2];
            DataRelation drlCommonTestTechTip = dtCommonTest.ChildRelations[0];

            //filter to take only the required rows based on insp type
            string strInspTypeFilterExpr = GetFilterExpression();

            // Only system rows that match the report's filter expression are copied; CSSSR
            // supplies a different filter from the other reports.
            DataRow[] drCommonSystemArr = dtCommonSystem.Select(strInspTypeFilterExpr);

            int iSystemNo = 0;

            // Each system row is added before its tests, as the foreign key requires, and is
            // removed again at the end if no test row was counted for it.
            foreach (DataRow drCommonSystemName in drCommonSystemArr)
            {
                DataRow drRptSystem = dtRptSystem.NewRow();
                // Column index 1 of the shared system row is taken as the system name here and in
                // the row-adding helpers below.
                drRptSystem[TACommonDBString.strSystemName] = drCommonSystemName[1].ToString();
                dtRptSystem.Rows.Add(drRptSystem);
                DataRow[] drCommonTestArr = drCommonSystemName.GetChildRows(drlCommonSystemTest);

                int iTestRows = 0;
                foreach (DataRow drCommonTest in drCommonTestArr)
                {
                    // Because && binds tighter than ||, a test is kept when its status is neither
                    // "Blank" nor empty, or comments, repair recommendation or units is non-empty,
                    // or observation is non-empty and not "0" or "0.00", or the report is the
                    // blank paper one.
                    if (!drCommonTest[TACommonDBString.strColStatus].ToString().Equals("Blank") && !drCommonTest[TACommonDBString.strColStatus].ToString().Equals("")
                        || !drCommonTest[TACommonDBString.strColComments].ToString().Equals("")
                        || !drCommonTest[TACommonDBString.strColRepairRec].ToString().Equals("")
                        || !drCommonTest[TACommonDBString.strColUnits].ToString().Equals("")
                        || !drCommonTest[TACommonDBString.strColObservation].ToString().Equals("")
                        && !drCommonTest[TACommonDBString.strColObservation].ToString().Equals("0")
                        && !drCommonTest[TACommonDBString.strColObservation].ToString().Equals("0.00")
                        || GetReportType() == "Blank Paper Inspection Report")
                    {
                        // The system number goes up only when a system gets its first test, so
                        // systems without tests use no number; for systems A with two tests, B
                        // with none and C with one, the item numbers are 1.1, 1.2 and 2.1.
                        iTestRows++;
                        if (iTestRows == 1)
                            iSystemNo++;
                        string strItemNo = iSystemNo.ToString() + "." + iTestRows.ToString();
                        // iTestRows counts the rows passed to AddTestRow, and the item number is
                        // assigned before an override such as CAARS decides whether to add the
                        // row.
                        AddTestRow(dtRptTest, dtRptTestTechTips, drCommonTest, drlCommonTestTechTip,
                            drCommonSystemName, strItemNo);
                    }
                }
                
                //For Blank Inspection Report if there are no techtips,test rows still we need to add 4 blank rows for blank pages
                if (GetReportType() == "Blank Paper Inspection Report")
                {
                    // Adds four blank rows (i = 1 to 4) that carry on the same numbering; after
                    // three tests in system 1, they are numbered 1.4 to 1.7.
                    for (int i = 1; i < 5; i++)
                    {
                        iTestRows++;
                        if (iTestRows == 1)
                            iSystemNo++;
                        string strItemNo = iSystemNo.ToString() + "." + iTestRows.ToString();

                        AddBlankTestRow(iSystemNo, i, dtRptTest, dtRptTestTechTips, drCommonSystemName, strItemNo);
                    }

                    #region Additional Comments rows
                    DataTable dtAdditionalComments = dsReport.Tables[TACommonDBString.strTblAdditionalComments];
                    // With integer division and a minimum of 4, the loop below adds iRows - 1
                    // rows: 10 test rows give iRows 5 and four comment rows, while 7 give 3,
                    // raised to 4, and three comment rows.
                    int iRows = iTestRows / 2;
                    if (iRows < 4)
                        iRows = 4;
                    for (int j = 1; j < iRows; j++)
                    {
                        AddAdditionalCommentsRow(j, drCommonSystemName, dtAdditionalComments);
                    }
                    #endregion
                }

                // In the blank paper report iTestRows is at least 4 at this point, so only the
                // other reports can drop a system here.
                if (iTestRows == 0)
                {
                    dtRptSystem.Rows.Remove(drRptSystem);
                }
            }
            return dsReport;
        }

        //adds the additional comments row to the report table
        private void AddAdditionalCommentsRow(int i, DataRow drCommonSystemName, DataTable dtAdditionalComments)
        {
            // The item number is the plain counter, "1", "2" and so on, with no system prefix,
            // unlike test item numbers.
            DataRow drAdditionalComments;
            drAdditionalComments = dtAdditionalComments.NewRow();
            drAdditionalComments[TACommonDBString.strColItemNo] = i.ToString();
            drAdditionalComments[TACommonDBString.strSystemName] = drCommonSystemName[1].ToString();
            dtAdditionalComments.Rows.Add(drAdditionalComments);
        }

        //adds a blank test row to the report table
        private void AddBlankTestRow(int iSystemRowNo, int i, DataTable dtRptTest, DataTable dtRptTestTechTips, 
            DataRow drCommonSystemName, string strItemNo)
        {
            // Only system name, item number and test ID are set, so the other columns stay DBNull
            // and print blank for hand entry.
            DataRow drRptTest = dtRptTest.NewRow();
            drRptTest[TACommonDBString.strSystemName] = drCommonSystemName[1].ToString();
            drRptTest[TACommonDBString.strColItemNo] = strItemNo;
            //This will create a unique test ID and also relate it to addditional comments table
            drRptTest[TACommonDBString.strTestID]    = (iSystemRowNo * 1000) + i;
            dtRptTest.Rows.Add(drRptTest);
        }

        //adds a test row in the report table based on the requirements of the inspection type
        protected virtual void AddTestRow(DataTable dtRptTest, DataTable dtRptTestTechTips, DataRow drCommonTest, DataRelation drlCommonTestTechTip,
            DataRow drCommonSystemName, string strItemNo)
        {
            // A "Blank" status is left unset (DBNull) rather than copied, so it prints empty.
            DataRow drRptTest = dtRptTest.NewRow();
            if (drCommonTest[TACommonDBString.strColStatus].ToString() != "Blank")
            {
                drRptTest[TACommonDBString.strColStatus] = drCommonTest[TACommonDBString.strColStatus].ToString();
            }
            drRptTest[TACommonDBString.strColDesc] = drCommonTest[TACommonDBString.strColDesc].ToString();
            drRptTest[TACommonDBString.strColComments] = drCommonTest[TACommonDBString.strColComments].ToString();
            drRptTest[TACommonDBString.strColRepairRec] = drCommonTest[TACommonDBString.strColRepairRec].ToString();
            drRptTest[TACommonDBString.strSystemName] = drCommonSystemName[1].ToString();
            drRptTest[TACommonDBString.strTestID] = drCommonTest[TACommonDBString.strTestID].ToString();
            drRptTest[TACommonDBString.strColItemNo] = strItemNo;
                
            // The inspection type fills its own columns, such as observation or specification,
            // after the shared columns are set and before the row is added.
            objReportInspType.AssignInspTypeTestValues(drRptTest, drCommonTest);
            
            // The test row must be in the table before its tech tips are added, because the TestID
            // relation requires a matching parent.
            dtRptTest.Rows.Add(drRptTest);

            //add test tech tips rows
            AddTestTechtipRows(dtRptTestTechTips, drCommonTest, drlCommonTestTechTip, strItemNo);
        }

        //adds test/techtip rows
        protected void AddTestTechtipRows(DataTable dtRptTestTechTips, DataRow drCommonTest, DataRelation drlCommonTestTechTip,
            string strItemNo)
        {
            // Follows the shared test-to-tip relation and copies every tip whose paragraph is not
            // blank after trimming; each tip gets its test's item number so the two can be matched
            // in the report.
            DataRow[] drCommonTestTechTipsArr;
            drCommonTestTechTipsArr = drCommonTest.GetChildRows(drlCommonTestTechTip);
            foreach (DataRow drCommonTestTechTip in drCommonTestTechTipsArr)
            {
                if (drCommonTestTechTip[TACommonDBString.strFldPara].ToString().Trim() != "")
                {
                    DataRow drRptTestTechTip = dtRptTestTechTips.NewRow();
                    string strTTPara = drCommonTestTechTip[TACommonDBString.strFldPara].ToString();
                    drRptTestTechTip[TACommonDBString.strFldPara] = strTTPara;
                    drRptTestTechTip[TACommonDBString.strFldSISSC] = drCommonTestTechTip[TACommonDBString.strFldSISSC].ToString();
                    drRptTestTechTip[TACommonDBString.strFldSISSM] = drCommonTestTechTip[TACommonDBString.strFldSISSM].ToString();
                    drRptTestTechTip[TACommonDBString.strTestID] = drCommonTestTechTip[TACommonDBString.strTestID].ToString();
                    drRptTestTechTip[TACommonDBString.strColItemNo] = strItemNo;
                    dtRptTestTechTips.Rows.Add(drRptTestTechTip);
                }
            }
        }

        #endregion

        /// <summary>
        /// Returns the fixed report title; GetDataSet compares it with the literal "Blank Paper
        /// Inspection Report", so CBIR's string must match that exactly.
        /// </summary>
        protected abstract string GetReportType();
        #endregion

        #region Report Attch Properties
        //Returns a DisplayProperties class containing the values that need to be set 
        //as attached properties to the report
        public virtual DisplayProperties ReportDisplayProperties
        {
            // Builds a new object on every get: both section labels start from TACommon.strDefault
            // and tech tips are hidden, then the inspection type may change any of them.
            get
            {
                DisplayProperties dispProp = new DisplayProperties();
                dispProp.MainSection = TACommon.strDefault;     //""
                dispProp.TechTipsSection = TACommon.strDefault;
                dispProp.ShowTechTips = false;
                objReportInspType.ModifyDisplayProperties(dispProp);
                return dispProp;
            }
        }
        #endregion
    }

    #region SSSR
    //System Status Summary Report
    internal class CSSSR : IReport 
    {
        /// <summary>
        /// Starts empty; each setter except SetPMInspType replaces it with an OSS inspection-ID
        /// filter for its type.
        /// </summary>
        private string strFilterExpression = "";

        protected override string GetReportType()
        {
            return "System Status Summary Report";
        }
                   
        protected override string GetFilterExpression()
        {
            // Returns only the OSS filter, without the base class's not-OSS clause, so this report
            // selects a different set of systems from the others.
            return strFilterExpression;
        }

        #region Set Report Insp Type
        //Sets the inspection type of the report - The SSSR filter for OSS systems needs to be set 
        //differently from the base. The Base should anyway have been called first.
        public override void SetTA1InspType()
        {
            // Sets the same inspection-type object as the base setter, plus the OSS filter that
            // GetFilterExpression returns.
            strFilterExpression = TACommonXMLString.strOSSInspIDTA1;
            objReportInspType = new CTA1();
        }
        public override void SetTA2InspType()
        {
            strFilterExpression = TACommonXMLString.strOSSInspIDTA2;
            objReportInspType = new CTA2();
        }
        public override void SetDailyInspType()
        {
            strFilterExpression = TACommonXMLString.strOSSInspIDDI;
            objReportInspType = new CDaily();
        }
        /// <summary>
        /// Leaves both the filter and the inspection-type object as they were before the call.
        /// </summary>
        public override void SetPMInspType()
        {
        }
        #endregion
        
        #region Report Attch Properties
        //Return the attached properties
        public override DisplayProperties ReportDisplayProperties
        {
            get
            {
                // Setting MainSection again after the base getter undoes any change the inspection
                // type made to it there.
                DisplayProperties dispProp = base.ReportDisplayProperties;
                dispProp.MainSection = TACommon.strDefault;
                return dispProp;
            }
        }
        #endregion
    }
    #endregion

    #region DIR
    //Detailed Inspection Report, includes Pass and Fail rows
    internal class CDIR : IReport 
    {
        protected override string GetReportType()
        {
            return "Detailed Inspection Report";
        }
    }

    //DIR for WSAC systems
    internal class CDIR_WSAC : CDIR
    {
        #region Report Attch Properties
        //Return the attached properties
        public override DisplayProperties ReportDisplayProperties
        {
            get
            {
                // Returns the base properties unchanged, including any changes made by the
                // inspection type.
                DisplayProperties dispProp = base.ReportDisplayProperties;
                return dispProp;
            }
        }
        #endregion
    }
    #endregion

    #region Blank
    /// <summary>
    /// CBIR is used for the Blank Paper Inspection Report.
    /// </summary>
    internal class CBIR : IReport 
    {
        protected override string GetReportType()
        {
            return "Blank Paper Inspection Report";
        }

        /// <summary>
        /// Left empty so every inspection-header column stays DBNull and the blank form prints
        /// empty header fields.
        /// </summary>
        protected override void FillInspectionHeaderValues(DataRow drHeader)
        {
        }

        //adds a test row in the report table:
        //Add only description to report table and test/techtip row
        protected override void AddTestRow(DataTable dtRptTest, DataTable dtRptTestTechTips, DataRow drCommonTest, DataRelation drlCommonTestTechTip,
            DataRow drCommonSystemName, string strItemNo)
        {
            // Copies only the description, system, test ID and item number, leaving status,
            // comments and observation empty for hand entry.
            DataRow drRptTest = dtRptTest.NewRow();
            drRptTest[TACommonDBString.strColDesc] = drCommonTest[TACommonDBString.strColDesc].ToString();
            drRptTest[TACommonDBString.strSystemName] = drCommonSystemName[1].ToString();
            drRptTest[TACommonDBString.strTestID] = drCommonTest[TACommonDBString.strTestID].ToString();
            drRptTest[TACommonDBString.strColItemNo] = strItemNo;

            // For TA2, a non-empty specification or tolerance is parsed as a decimal in the
            // current culture and reformatted with strTA2ColsFormat; a non-numeric value throws,
            // and nothing in this class catches it.
            if (objReportInspType.GetInspType() == "TA2")
            {
                if (drCommonTest[TACommonDBString.strColSpecification].ToString().Equals(""))
                    drRptTest[TACommonDBString.strColSpecification] = drCommonTest[TACommonDBString.strColSpecification].ToString();
                else
                    drRptTest[TACommonDBString.strColSpecification] = Convert.ToDecimal(
                        drCommonTest[TACommonDBString.strColSpecification].ToString()).ToString(TACommon.strTA2ColsFormat);
                
                if (drCommonTest[TACommonDBString.strColPlusTol].ToString().Equals(""))
                    drRptTest[TACommonDBString.strColPlusTol] = drCommonTest[TACommonDBString.strColPlusTol].ToString();
                else
                    drRptTest[TACommonDBString.strColPlusTol] = Convert.ToDecimal(
                        drCommonTest[TACommonDBString.strColPlusTol].ToString()).ToString(TACommon.strTA2ColsFormat);
                
                if (drCommonTest[TACommonDBString.strColMinusTol].ToString().Equals(""))
                    drRptTest[TACommonDBString.strColMinusTol] = drCommonTest[TACommonDBString.strColMinusTol].ToString();
                else
                    drRptTest[TACommonDBString.strColMinusTol] = Convert.ToDecimal(
                        drCommonTest[TACommonDBString.strColMinusTol].ToString()).ToString(TACommon.strTA2ColsFormat);
            }

            dtRptTest.Rows.Add(drRptTest);

            //add techtips rows
            AddTestTechtipRows(dtRptTestTechTips, drCommonTest, drlCommonTestTechTip, strItemNo);
        }
        
        #region Report Attch Properties
        //Return the attached properties
        public override DisplayProperties ReportDisplayProperties
        {
            get
            {
                DisplayProperties dispProp = base.ReportDisplayProperties;
                // Set after the base getter and the inspection type have run, so the blank form
                // always shows the tech-tips section.
                dispProp.ShowTechTips = true;
                return dispProp;
            }
        }
        #endregion
    }//end of CBIR class
    #endregion //Blank Inspection Report

    #region ARS (Action Repair Summary)
    //AARS - Action and Repair Summary
    internal class CAARS : IReport 
    {
        protected override string GetReportType()
        {
            return "Action and Repair Summary Report";
        }

        //only adds Action, Monitor and R&R rows
        protected override void AddTestRow(DataTable dtRptTest, DataTable dtRptTestTechTips, DataRow drCommonTest, DataRelation drlCommonTestTechTip,
            DataRow drCommonSystemName, string strItemNo)
        { 
            // Passes a row to the base method only if its status is Action or Monitor, or its
            // trimmed repair value differs from TACommon.strNone; any other row is skipped, though
            // GetDataSet has already given it an item number.
            if (drCommonTest[TACommonDBString.strFldStatus].ToString() == TACommon.strAction
                || drCommonTest[TACommonDBString.strFldStatus].ToString() == TACommon.strMonitor
                || drCommonTest[TACommonDBString.strFldRR].ToString().Trim() != TACommon.strNone)
            {
                base.AddTestRow(dtRptTest, dtRptTestTechTips, drCommonTest, drlCommonTestTechTip, drCommonSystemName, strItemNo);
            }
        }
    }

    /// <summary>
    /// Inherits CAARS unchanged: same title, same row filter and same display properties.
    /// </summary>
    internal class CAARS_WSAC : CAARS
    {
    }
    #endregion

    #region HeaderLinkLabel
    //Used in InspectionReport
    public class HeaderLinkLabel : System.Windows.Forms.LinkLabel
    {
        public HeaderLinkLabel()
        {
        }
        /// <summary>
        /// Returning true marks the key as handled, so every command key except bare Space and Tab
        /// is swallowed; keyData includes modifiers, so Shift+Tab does not equal Keys.Tab and is
        /// swallowed too.
        /// </summary>
        protected override bool ProcessCmdKey(ref System.Windows.Forms.Message msg, System.Windows.Forms.Keys keyData)
        {
            if (keyData == System.Windows.Forms.Keys.Space ||
                keyData == System.Windows.Forms.Keys.Tab)
                return base.ProcessCmdKey(ref msg, keyData);
            else
                return true;
        }
    }
    #endregion
}
