/*
 * Builds the in-memory schema for a service report as a typed DataSet, so its rows can be read and
 * written as one XML document. InitClass creates nineteen tables and joins them with eighteen
 * parent-child relations, each keyed on an _Id column. Every relation is nested, so the XML forms
 * a single tree with STWSERVICEREPORT at its root. The order inside InitClass is fixed: first the
 * DataSet options, then the tables, then each relation with its matching foreign key, and finally
 * the relations are marked nested and registered. The ShouldSerialize hooks in this file all
 * return false.
 */
namespace Bellatec.ServiceReport.RptXML {
    public partial class NewDataSet : System.Data.DataSet {
        /// <summary>
        /// Marked so the debugger steps over it. The table and relation fields are assigned only
        /// here, so they stay null until this method has run.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        private void InitClass() {
            // DataSetName becomes the root element name when the set is written as XML and in the
            // schema it produces.
            this.DataSetName = "NewDataSet";
            // With an empty Prefix and the Namespace below, elements are written in that namespace
            // as the default one, with no prefix. Incoming XML must use the same namespace for its
            // elements to map onto these tables when it is read against this schema.
            this.Prefix = "";
            this.Namespace = "http://www.reportformat.example/ReportFormat.xsd";
            // Fixes string comparison, sorting and filter evaluation to British English rather
            // than the current thread culture. As a result, Select and sorted views give the same
            // order on every machine. Tables that do not set a locale of their own take this one.
            this.Locale = new System.Globalization.CultureInfo("en-GB");
            // With EnforceConstraints false, the foreign keys built below are stored but not
            // checked. A child row can therefore be added before its parent, or with no parent at
            // all, without raising a ConstraintException. Setting it to true later checks every
            // existing row at once and throws if any key is left without its parent.
            this.EnforceConstraints = false;
            // IncludeSchema makes serialization of the DataSet carry the full schema along with
            // the data, so the receiving side can rebuild the tables and relations from the stream
            // itself.
            this.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema;
            // Each table is kept in a typed field for direct access and also added to the base
            // Tables collection. The relations further down can only be registered once both of
            // their tables belong to this DataSet, so all tables are added first.
            this.tableSTWSERVICEREPORT = new STWSERVICEREPORTDataTable();
            base.Tables.Add(this.tableSTWSERVICEREPORT);
            this.tableREPHEADER = new REPHEADERDataTable();
            base.Tables.Add(this.tableREPHEADER);
            // SEGMENTS is a container under the report, and SEGMENT holds its items. This
            // container-then-record pairing repeats for several tables below.
            this.tableSEGMENTS = new SEGMENTSDataTable();
            base.Tables.Add(this.tableSEGMENTS);
            // SEGMENT is the widest parent in the tree: PARTFAILED, LABORDETAILS, MISCCOST,
            // REPAIRBKG and PARTORDERRECS all hang directly from it.
            this.tableSEGMENT = new SEGMENTDataTable();
            base.Tables.Add(this.tableSEGMENT);
            this.tablePARTFAILED = new PARTFAILEDDataTable();
            base.Tables.Add(this.tablePARTFAILED);
            this.tablePARTFAILEDREC = new PARTFAILEDRECDataTable();
            base.Tables.Add(this.tablePARTFAILEDREC);
            this.tableLABORDETAILS = new LABORDETAILSDataTable();
            base.Tables.Add(this.tableLABORDETAILS);
            this.tableLABORDETAILSREC = new LABORDETAILSRECDataTable();
            base.Tables.Add(this.tableLABORDETAILSREC);
            this.tableMISCCOST = new MISCCOSTDataTable();
            base.Tables.Add(this.tableMISCCOST);
            this.tableMISCCOSTSREC = new MISCCOSTSRECDataTable();
            base.Tables.Add(this.tableMISCCOSTSREC);
            this.tableREPAIRBKG = new REPAIRBKGDataTable();
            base.Tables.Add(this.tableREPAIRBKG);
            this.tablePARTORDERRECS = new PARTORDERRECSDataTable();
            base.Tables.Add(this.tablePARTORDERRECS);
            // PARTORDERREC and PART make the deepest branch: report, SEGMENTS, SEGMENT,
            // PARTORDERRECS, PARTORDERREC, PART, six levels in all.
            this.tablePARTORDERREC = new PARTORDERRECDataTable();
            base.Tables.Add(this.tablePARTORDERREC);
            this.tablePART = new PARTDataTable();
            base.Tables.Add(this.tablePART);
            // WORKORDERCLOSING, SERVICETOOLINFO and DIGITALIMAGES sit directly under the report,
            // beside REPHEADER and SEGMENTS.
            this.tableWORKORDERCLOSING = new WORKORDERCLOSINGDataTable();
            base.Tables.Add(this.tableWORKORDERCLOSING);
            this.tableSERVICETOOLINFO = new SERVICETOOLINFODataTable();
            base.Tables.Add(this.tableSERVICETOOLINFO);
            this.tableINFOREC = new INFORECDataTable();
            base.Tables.Add(this.tableINFOREC);
            this.tableDIGITALIMAGES = new DIGITALIMAGESDataTable();
            base.Tables.Add(this.tableDIGITALIMAGES);
            this.tableDIGITALIMAGESREC = new DIGITALIMAGESRECDataTable();
            base.Tables.Add(this.tableDIGITALIMAGESREC);
            // Each relation joins a parent's own _Id column to a column of the same name in the
            // child table. The final false stops the relation from creating constraints itself,
            // because a foreign key with the same name is added by hand right after it. For
            // example, a REPHEADER row whose STWSERVICEREPORT_Id is 0 belongs to the
            // STWSERVICEREPORT row whose STWSERVICEREPORT_Id is 0.
            this.relationSTWSERVICEREPORT_REPHEADER = new System.Data.DataRelation("STWSERVICEREPORT_REPHEADER", new System.Data.DataColumn[] {
                        this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableREPHEADER.STWSERVICEREPORT_IdColumn}, false);
            // The foreign key is added to the child table's Constraints and shares the relation's
            // name. It keeps the default Cascade delete and update rules of ForeignKeyConstraint.
            // The relation and the constraint must list the same parent and child columns, or
            // navigation and checking would disagree.
            this.tableREPHEADER.Constraints.Add(new System.Data.ForeignKeyConstraint("STWSERVICEREPORT_REPHEADER", new System.Data.DataColumn[] {
                                this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableREPHEADER.STWSERVICEREPORT_IdColumn}));
            this.relationSTWSERVICEREPORT_SEGMENTS = new System.Data.DataRelation("STWSERVICEREPORT_SEGMENTS", new System.Data.DataColumn[] {
                        this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableSEGMENTS.STWSERVICEREPORT_IdColumn}, false);
            this.tableSEGMENTS.Constraints.Add(new System.Data.ForeignKeyConstraint("STWSERVICEREPORT_SEGMENTS", new System.Data.DataColumn[] {
                                this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableSEGMENTS.STWSERVICEREPORT_IdColumn}));
            // SEGMENT rows point to a SEGMENTS row through SEGMENTS_Id, not directly to the
            // report. A segment reaches its report only through that container.
            this.relationSEGMENTS_SEGMENT = new System.Data.DataRelation("SEGMENTS_SEGMENT", new System.Data.DataColumn[] {
                        this.tableSEGMENTS.SEGMENTS_IdColumn}, new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENTS_IdColumn}, false);
            this.tableSEGMENT.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENTS_SEGMENT", new System.Data.DataColumn[] {
                                this.tableSEGMENTS.SEGMENTS_IdColumn}, new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENTS_IdColumn}));
            // SEGMENT_Id is the parent column for five relations, so one SEGMENT row can own
            // failed parts, labour, miscellaneous costs, repair background and part orders at the
            // same time.
            this.relationSEGMENT_PARTFAILED = new System.Data.DataRelation("SEGMENT_PARTFAILED", new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                        this.tablePARTFAILED.SEGMENT_IdColumn}, false);
            this.tablePARTFAILED.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENT_PARTFAILED", new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                                this.tablePARTFAILED.SEGMENT_IdColumn}));
            // PARTFAILEDREC links to PARTFAILED rather than to SEGMENT. The same
            // container-then-record step is used for labour details, miscellaneous costs, part
            // orders, tool information and digital images.
            this.relationPARTFAILED_PARTFAILEDREC = new System.Data.DataRelation("PARTFAILED_PARTFAILEDREC", new System.Data.DataColumn[] {
                        this.tablePARTFAILED.PARTFAILED_IdColumn}, new System.Data.DataColumn[] {
                        this.tablePARTFAILEDREC.PARTFAILED_IdColumn}, false);
            this.tablePARTFAILEDREC.Constraints.Add(new System.Data.ForeignKeyConstraint("PARTFAILED_PARTFAILEDREC", new System.Data.DataColumn[] {
                                this.tablePARTFAILED.PARTFAILED_IdColumn}, new System.Data.DataColumn[] {
                                this.tablePARTFAILEDREC.PARTFAILED_IdColumn}));
            this.relationSEGMENT_LABORDETAILS = new System.Data.DataRelation("SEGMENT_LABORDETAILS", new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableLABORDETAILS.SEGMENT_IdColumn}, false);
            this.tableLABORDETAILS.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENT_LABORDETAILS", new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableLABORDETAILS.SEGMENT_IdColumn}));
            // LABORDETAILSREC rows are two levels below SEGMENT, through their LABORDETAILS
            // container.
            this.relationLABORDETAILS_LABORDETAILSREC = new System.Data.DataRelation("LABORDETAILS_LABORDETAILSREC", new System.Data.DataColumn[] {
                        this.tableLABORDETAILS.LABORDETAILS_IdColumn}, new System.Data.DataColumn[] {
                        this.tableLABORDETAILSREC.LABORDETAILS_IdColumn}, false);
            this.tableLABORDETAILSREC.Constraints.Add(new System.Data.ForeignKeyConstraint("LABORDETAILS_LABORDETAILSREC", new System.Data.DataColumn[] {
                                this.tableLABORDETAILS.LABORDETAILS_IdColumn}, new System.Data.DataColumn[] {
                                this.tableLABORDETAILSREC.LABORDETAILS_IdColumn}));
            this.relationSEGMENT_MISCCOST = new System.Data.DataRelation("SEGMENT_MISCCOST", new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableMISCCOST.SEGMENT_IdColumn}, false);
            this.tableMISCCOST.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENT_MISCCOST", new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableMISCCOST.SEGMENT_IdColumn}));
            // The child table is named MISCCOSTSREC while its parent is MISCCOST. The relation
            // name follows the tables as they stand.
            this.relationMISCCOST_MISCCOSTSREC = new System.Data.DataRelation("MISCCOST_MISCCOSTSREC", new System.Data.DataColumn[] {
                        this.tableMISCCOST.MISCCOST_IdColumn}, new System.Data.DataColumn[] {
                        this.tableMISCCOSTSREC.MISCCOST_IdColumn}, false);
            this.tableMISCCOSTSREC.Constraints.Add(new System.Data.ForeignKeyConstraint("MISCCOST_MISCCOSTSREC", new System.Data.DataColumn[] {
                                this.tableMISCCOST.MISCCOST_IdColumn}, new System.Data.DataColumn[] {
                                this.tableMISCCOSTSREC.MISCCOST_IdColumn}));
            // REPAIRBKG has no record table beneath it, so it is a leaf directly under SEGMENT.
            this.relationSEGMENT_REPAIRBKG = new System.Data.DataRelation("SEGMENT_REPAIRBKG", new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableREPAIRBKG.SEGMENT_IdColumn}, false);
            this.tableREPAIRBKG.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENT_REPAIRBKG", new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableREPAIRBKG.SEGMENT_IdColumn}));
            this.relationSEGMENT_PARTORDERRECS = new System.Data.DataRelation("SEGMENT_PARTORDERRECS", new System.Data.DataColumn[] {
                        this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                        this.tablePARTORDERRECS.SEGMENT_IdColumn}, false);
            this.tablePARTORDERRECS.Constraints.Add(new System.Data.ForeignKeyConstraint("SEGMENT_PARTORDERRECS", new System.Data.DataColumn[] {
                                this.tableSEGMENT.SEGMENT_IdColumn}, new System.Data.DataColumn[] {
                                this.tablePARTORDERRECS.SEGMENT_IdColumn}));
            this.relationPARTORDERRECS_PARTORDERREC = new System.Data.DataRelation("PARTORDERRECS_PARTORDERREC", new System.Data.DataColumn[] {
                        this.tablePARTORDERRECS.PARTORDERRECS_IdColumn}, new System.Data.DataColumn[] {
                        this.tablePARTORDERREC.PARTORDERRECS_IdColumn}, false);
            this.tablePARTORDERREC.Constraints.Add(new System.Data.ForeignKeyConstraint("PARTORDERRECS_PARTORDERREC", new System.Data.DataColumn[] {
                                this.tablePARTORDERRECS.PARTORDERRECS_IdColumn}, new System.Data.DataColumn[] {
                                this.tablePARTORDERREC.PARTORDERRECS_IdColumn}));
            // PART is keyed by PARTORDERREC_Id, so each part row belongs to one order record,
            // which in turn belongs to a PARTORDERRECS container.
            this.relationPARTORDERREC_PART = new System.Data.DataRelation("PARTORDERREC_PART", new System.Data.DataColumn[] {
                        this.tablePARTORDERREC.PARTORDERREC_IdColumn}, new System.Data.DataColumn[] {
                        this.tablePART.PARTORDERREC_IdColumn}, false);
            this.tablePART.Constraints.Add(new System.Data.ForeignKeyConstraint("PARTORDERREC_PART", new System.Data.DataColumn[] {
                                this.tablePARTORDERREC.PARTORDERREC_IdColumn}, new System.Data.DataColumn[] {
                                this.tablePART.PARTORDERREC_IdColumn}));
            // WORKORDERCLOSING is a leaf directly under the report with no children of its own.
            this.relationSTWSERVICEREPORT_WORKORDERCLOSING = new System.Data.DataRelation("STWSERVICEREPORT_WORKORDERCLOSING", new System.Data.DataColumn[] {
                        this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableWORKORDERCLOSING.STWSERVICEREPORT_IdColumn}, false);
            this.tableWORKORDERCLOSING.Constraints.Add(new System.Data.ForeignKeyConstraint("STWSERVICEREPORT_WORKORDERCLOSING", new System.Data.DataColumn[] {
                                this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableWORKORDERCLOSING.STWSERVICEREPORT_IdColumn}));
            this.relationSTWSERVICEREPORT_SERVICETOOLINFO = new System.Data.DataRelation("STWSERVICEREPORT_SERVICETOOLINFO", new System.Data.DataColumn[] {
                        this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableSERVICETOOLINFO.STWSERVICEREPORT_IdColumn}, false);
            this.tableSERVICETOOLINFO.Constraints.Add(new System.Data.ForeignKeyConstraint("STWSERVICEREPORT_SERVICETOOLINFO", new System.Data.DataColumn[] {
                                this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableSERVICETOOLINFO.STWSERVICEREPORT_IdColumn}));
            // INFOREC rows hang from SERVICETOOLINFO, the only report-level branch besides
            // SEGMENTS and DIGITALIMAGES that has a record table beneath it.
            this.relationSERVICETOOLINFO_INFOREC = new System.Data.DataRelation("SERVICETOOLINFO_INFOREC", new System.Data.DataColumn[] {
                        this.tableSERVICETOOLINFO.SERVICETOOLINFO_IdColumn}, new System.Data.DataColumn[] {
                        this.tableINFOREC.SERVICETOOLINFO_IdColumn}, false);
            this.tableINFOREC.Constraints.Add(new System.Data.ForeignKeyConstraint("SERVICETOOLINFO_INFOREC", new System.Data.DataColumn[] {
                                this.tableSERVICETOOLINFO.SERVICETOOLINFO_IdColumn}, new System.Data.DataColumn[] {
                                this.tableINFOREC.SERVICETOOLINFO_IdColumn}));
            this.relationSTWSERVICEREPORT_DIGITALIMAGES = new System.Data.DataRelation("STWSERVICEREPORT_DIGITALIMAGES", new System.Data.DataColumn[] {
                        this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                        this.tableDIGITALIMAGES.STWSERVICEREPORT_IdColumn}, false);
            this.tableDIGITALIMAGES.Constraints.Add(new System.Data.ForeignKeyConstraint("STWSERVICEREPORT_DIGITALIMAGES", new System.Data.DataColumn[] {
                                this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn}, new System.Data.DataColumn[] {
                                this.tableDIGITALIMAGES.STWSERVICEREPORT_IdColumn}));
            this.relationDIGITALIMAGES_DIGITALIMAGESREC = new System.Data.DataRelation("DIGITALIMAGES_DIGITALIMAGESREC", new System.Data.DataColumn[] {
                        this.tableDIGITALIMAGES.DIGITALIMAGES_IdColumn}, new System.Data.DataColumn[] {
                        this.tableDIGITALIMAGESREC.DIGITALIMAGES_IdColumn}, false);
            this.tableDIGITALIMAGESREC.Constraints.Add(new System.Data.ForeignKeyConstraint("DIGITALIMAGES_DIGITALIMAGESREC", new System.Data.DataColumn[] {
                                this.tableDIGITALIMAGES.DIGITALIMAGES_IdColumn}, new System.Data.DataColumn[] {
                                this.tableDIGITALIMAGESREC.DIGITALIMAGES_IdColumn}));
            // Nested makes WriteXml write each child row inside its parent row's element instead
            // of as a sibling under the root. It also lets ReadXml fill the _Id link columns from
            // that nesting. The relations are registered in the same order in which they were
            // built.
            this.relationSTWSERVICEREPORT_REPHEADER.Nested = true;
            this.Relations.Add(this.relationSTWSERVICEREPORT_REPHEADER);
            this.relationSTWSERVICEREPORT_SEGMENTS.Nested = true;
            this.Relations.Add(this.relationSTWSERVICEREPORT_SEGMENTS);
            this.relationSEGMENTS_SEGMENT.Nested = true;
            this.Relations.Add(this.relationSEGMENTS_SEGMENT);
            this.relationSEGMENT_PARTFAILED.Nested = true;
            this.Relations.Add(this.relationSEGMENT_PARTFAILED);
            this.relationPARTFAILED_PARTFAILEDREC.Nested = true;
            this.Relations.Add(this.relationPARTFAILED_PARTFAILEDREC);
            this.relationSEGMENT_LABORDETAILS.Nested = true;
            this.Relations.Add(this.relationSEGMENT_LABORDETAILS);
            this.relationLABORDETAILS_LABORDETAILSREC.Nested = true;
            this.Relations.Add(this.relationLABORDETAILS_LABORDETAILSREC);
            this.relationSEGMENT_MISCCOST.Nested = true;
            this.Relations.Add(this.relationSEGMENT_MISCCOST);
            this.relationMISCCOST_MISCCOSTSREC.Nested = true;
            this.Relations.Add(this.relationMISCCOST_MISCCOSTSREC);
            this.relationSEGMENT_REPAIRBKG.Nested = true;
            this.Relations.Add(this.relationSEGMENT_REPAIRBKG);
            // Nesting PARTORDERRECS under SEGMENT and the two relations after it produces the
            // six-level element path down to PART.
            this.relationSEGMENT_PARTORDERRECS.Nested = true;
            this.Relations.Add(this.relationSEGMENT_PARTORDERRECS);
            this.relationPARTORDERRECS_PARTORDERREC.Nested = true;
            this.Relations.Add(this.relationPARTORDERRECS_PARTORDERREC);
            this.relationPARTORDERREC_PART.Nested = true;
            this.Relations.Add(this.relationPARTORDERREC_PART);
            this.relationSTWSERVICEREPORT_WORKORDERCLOSING.Nested = true;
            this.Relations.Add(this.relationSTWSERVICEREPORT_WORKORDERCLOSING);
            this.relationSTWSERVICEREPORT_SERVICETOOLINFO.Nested = true;
            this.Relations.Add(this.relationSTWSERVICEREPORT_SERVICETOOLINFO);
            this.relationSERVICETOOLINFO_INFOREC.Nested = true;
            this.Relations.Add(this.relationSERVICETOOLINFO_INFOREC);
            this.relationSTWSERVICEREPORT_DIGITALIMAGES.Nested = true;
            this.Relations.Add(this.relationSTWSERVICEREPORT_DIGITALIMAGES);
            this.relationDIGITALIMAGES_DIGITALIMAGESREC.Nested = true;
            // After this line every table except STWSERVICEREPORT has exactly one nested parent,
            // so the XML has a single top-level record type.
            this.Relations.Add(this.relationDIGITALIMAGES_DIGITALIMAGESREC);
        }
        
        /// <summary>
        /// Follows the ShouldSerialize naming pattern that the component model finds by reflection
        /// for a property of the same name. Returning false tells designers and similar tools to
        /// skip that table property when persisting or showing changes from the default.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeSTWSERVICEREPORT() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeREPHEADER() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeSEGMENTS() {
            return false;
        }
        
        /// <summary>
        /// SEGMENT also answers false, even though most detail tables hang from it. The answer is a
        /// constant and does not depend on whether the table holds any rows.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeSEGMENT() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializePARTFAILED() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializePARTFAILEDREC() {
            return false;
        }
        
        /// <summary>
        /// The labour tables follow the same rule, so they are never singled out as changed,
        /// whatever data they hold.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeLABORDETAILS() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeLABORDETAILSREC() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeMISCCOST() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeMISCCOSTSREC() {
            return false;
        }
        
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializeREPAIRBKG() {
            return false;
        }
        
        /// <summary>
        /// Like every ShouldSerialize hook in this file, this one returns the constant false, so no
        /// table property here is ever reported as differing from its default.
        /// </summary>
        [System.Diagnostics.DebuggerNonUserCode()]
        private bool ShouldSerializePARTORDERRECS() {
            return false;
        }
    }
}
