/*
 * Holds the typed table for DIGITALIMAGESREC records and the typed row classes for the
 * STWSERVICEREPORT, REPHEADER, SEGMENTS, SEGMENT, PARTFAILED and PARTFAILEDREC levels of a nested
 * data set. Each row class stores its owning typed table in its constructor and reads and writes
 * cells through that table's column properties, casting each cell to string or int. Rows reach one
 * another through relations looked up by name on their table. A child's parent property and a
 * parent's Get...Rows method use the same relation name, so the chain runs from report to
 * segments, segment, failed part and failed-part record. The DIGITALIMAGESREC table creates its
 * columns in InitClass, rebinds them by name in InitVars, builds typed rows through
 * NewRowFromBuilder, and passes typed change events on after the base events.
 */
namespace Bellatec.ServiceReport.RptXML {
    using System.Diagnostics;

    /// <summary>
    ///Represents a strongly typed in-memory cache of data.
    ///</summary>
    public partial class NewDataSet : global::System.Data.DataSet {
        public partial class DIGITALIMAGESRECDataTable : global::System.Data.DataTable, global::System.Collections.IEnumerable {

            /// <summary>
            /// Fills all four cells in one ItemArray assignment, so the values must follow the
            /// column order set in InitClass: TITLE, COMMENTS, DATA, then DIGITALIMAGES_Id. The
            /// last value is the parent row's first cell, read by index, so the parent must be
            /// non-null. For example, a parent whose first cell holds 3 gives the new row
            /// DIGITALIMAGES_Id 3. The row is added to Rows before it is returned, so the caller
            /// gets a row that is already in the table.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public NewDataSet.DIGITALIMAGESRECRow AddDIGITALIMAGESRECRow(string TITLE, string COMMENTS, string DATA, NewDataSet.DIGITALIMAGESRow parentDIGITALIMAGESRowByDIGITALIMAGES_DIGITALIMAGESREC) {
                // NewRow yields a DIGITALIMAGESRECRow because NewRowFromBuilder is overridden
                // below, and that override is what lets this cast succeed.
                NewDataSet.DIGITALIMAGESRECRow rowDIGITALIMAGESRECRow = ((NewDataSet.DIGITALIMAGESRECRow)(this.NewRow()));
                rowDIGITALIMAGESRECRow.ItemArray = new object[] {
                        TITLE,
                        COMMENTS,
                        DATA,
                        parentDIGITALIMAGESRowByDIGITALIMAGES_DIGITALIMAGESREC[0]};
                // Adding the row runs the table's column rules, including the non-null rule on
                // TITLE, COMMENTS and DATA. It also raises the change events that the overrides
                // below pass on.
                this.Rows.Add(rowDIGITALIMAGESRECRow);
                return rowDIGITALIMAGESRECRow;
            }
            
            /// <summary>
            /// Lets the table itself be used in foreach. Items come straight from Rows, so each one
            /// is a DIGITALIMAGESRECRow that is typed as object.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public virtual global::System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }
            
            /// <summary>
            /// base.Clone copies the schema into a fresh instance obtained from CreateInstance.
            /// InitVars then rebinds that copy's column fields to the copy's own columns by name
            /// before the copy is returned.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public override global::System.Data.DataTable Clone() {
                // The cast holds because CreateInstance below always returns a
                // DIGITALIMAGESRECDataTable.
                NewDataSet.DIGITALIMAGESRECDataTable cln = ((NewDataSet.DIGITALIMAGESRECDataTable)(base.Clone()));
                cln.InitVars();
                return cln;
            }
            
            /// <summary>
            /// The base table calls this whenever it needs an empty table of the same kind, as in
            /// Clone, so copies keep this typed class and its overrides.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Data.DataTable CreateInstance() {
                return new NewDataSet.DIGITALIMAGESRECDataTable();
            }
            
            /// <summary>
            /// Finds columns that already exist instead of creating them, which is what a cloned
            /// table needs. A column name that is absent from Columns leaves the matching field
            /// null.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal void InitVars() {
                this.columnTITLE = base.Columns["TITLE"];
                this.columnCOMMENTS = base.Columns["COMMENTS"];
                this.columnDATA = base.Columns["DATA"];
                this.columnDIGITALIMAGES_Id = base.Columns["DIGITALIMAGES_Id"];
            }
            
            /// <summary>
            /// Builds the schema from nothing: three string columns mapped as XML elements, then
            /// the int DIGITALIMAGES_Id column mapped as hidden. They are added in that order,
            /// which is the order AddDIGITALIMAGESRECRow's ItemArray depends on.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            private void InitClass() {
                this.columnTITLE = new global::System.Data.DataColumn("TITLE", typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.columnTITLE);
                this.columnCOMMENTS = new global::System.Data.DataColumn("COMMENTS", typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.columnCOMMENTS);
                this.columnDATA = new global::System.Data.DataColumn("DATA", typeof(string), null, global::System.Data.MappingType.Element);
                base.Columns.Add(this.columnDATA);
                // Hidden mapping keeps this key out of the row's element content when the table is
                // written as XML. The column still holds the link value copied from the parent
                // DIGITALIMAGES row.
                this.columnDIGITALIMAGES_Id = new global::System.Data.DataColumn("DIGITALIMAGES_Id", typeof(int), null, global::System.Data.MappingType.Hidden);
                base.Columns.Add(this.columnDIGITALIMAGES_Id);
                // The three text columns refuse DBNull, so every row needs a title, comments and
                // data. DIGITALIMAGES_Id has no such rule, so it may stay null on a row that has
                // no parent.
                this.columnTITLE.AllowDBNull = false;
                this.columnCOMMENTS.AllowDBNull = false;
                this.columnDATA.AllowDBNull = false;
            }
            
            /// <summary>
            /// Returns a typed row that is detached from the table. The caller must fill it and add
            /// it to Rows before it takes part in the table.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public NewDataSet.DIGITALIMAGESRECRow NewDIGITALIMAGESRECRow() {
                return ((NewDataSet.DIGITALIMAGESRECRow)(this.NewRow()));
            }
            
            /// <summary>
            /// Makes every row this table builds a DIGITALIMAGESRECRow, which is what allows the
            /// row casts in NewDIGITALIMAGESRECRow, AddDIGITALIMAGESRECRow and the event overrides.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Data.DataRow NewRowFromBuilder(global::System.Data.DataRowBuilder builder) {
                return new NewDataSet.DIGITALIMAGESRECRow(builder);
            }
            
            /// <summary>
            /// Reports the typed row class to the base table, which uses it when it creates arrays
            /// of this table's rows.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Type GetRowType() {
                return typeof(NewDataSet.DIGITALIMAGESRECRow);
            }
            
            /// <summary>
            /// Runs the base notification first. Then, when ck is non-null, it invokes ck with a
            /// DIGITALIMAGESRECRowChangeEvent that carries the typed row and the same action.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanged(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.ck != null)) {
                    this.ck(this, new NewDataSet.DIGITALIMAGESRECRowChangeEvent(((NewDataSet.DIGITALIMAGESRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Same order as OnRowChanged, but before a change is applied: the base runs first,
            /// then cj receives the typed event when it is non-null.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanging(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.cj != null)) {
                    this.cj(this, new NewDataSet.DIGITALIMAGESRECRowChangeEvent(((NewDataSet.DIGITALIMAGESRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Same order after a row is deleted: the base runs first, then cm receives the typed
            /// event when it is non-null.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleted(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.cm != null)) {
                    this.cm(this, new NewDataSet.DIGITALIMAGESRECRowChangeEvent(((NewDataSet.DIGITALIMAGESRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Same order before a row is deleted: the base runs first, then cl receives the typed
            /// event when it is non-null.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleting(global::System.Data.DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.cl != null)) {
                    this.cl(this, new NewDataSet.DIGITALIMAGESRECRowChangeEvent(((NewDataSet.DIGITALIMAGESRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Takes the row out of the collection at once, rather than only marking it deleted as
            /// DataRow.Delete would.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void RemoveDIGITALIMAGESRECRow(NewDataSet.DIGITALIMAGESRECRow row) {
                this.Rows.Remove(row);
            }
            
            /// <summary>
            /// Describes this table as an XML schema complex type. The type is a sequence of zero
            /// or more elements from the XML Schema namespace followed by at least one diffgram
            /// element, plus two fixed attributes: the data set namespace and this table's type
            /// name. As a side effect, it also adds the whole data set's schema to xs.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public static global::System.Xml.Schema.XmlSchemaComplexType GetTypedTableSchema(global::System.Xml.Schema.XmlSchemaSet xs) {
                global::System.Xml.Schema.XmlSchemaComplexType type = new global::System.Xml.Schema.XmlSchemaComplexType();
                global::System.Xml.Schema.XmlSchemaSequence sequence = new global::System.Xml.Schema.XmlSchemaSequence();
                // A temporary instance supplies both the serializable schema added to xs and the
                // Namespace value used for the fixed attribute further down.
                NewDataSet ds = new NewDataSet();
                xs.Add(ds.GetSchemaSerializable());
                global::System.Xml.Schema.XmlSchemaAny any1 = new global::System.Xml.Schema.XmlSchemaAny();
                any1.Namespace = "http://www.w3.org/2001/XMLSchema";
                any1.MinOccurs = new decimal(0);
                // decimal.MaxValue is the value an XmlSchemaParticle uses to mean an unbounded
                // maxOccurs.
                any1.MaxOccurs = decimal.MaxValue;
                // Lax processing validates matching elements only where a schema for them is
                // available and skips them otherwise.
                any1.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                global::System.Xml.Schema.XmlSchemaAny any2 = new global::System.Xml.Schema.XmlSchemaAny();
                any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1";
                // MinOccurs is 1 and MaxOccurs is left at its default of 1, so exactly one
                // diffgram element must follow the schema elements.
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                global::System.Xml.Schema.XmlSchemaAttribute attribute1 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute1.Name = "namespace";
                // The fixed value ties the attribute to whatever namespace NewDataSet carries, so
                // a different data set namespace yields a different schema.
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                global::System.Xml.Schema.XmlSchemaAttribute attribute2 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute2.Name = "tableTypeName";
                attribute2.FixedValue = "DIGITALIMAGESRECDataTable";
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                return type;
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public class STWSERVICEREPORTRow : global::System.Data.DataRow {
            /// <summary>
            /// Set once in the constructor by casting this.Table, so every property reaches its
            /// column through the typed table. Building this row on a table of any other type fails
            /// that cast.
            /// </summary>
            private STWSERVICEREPORTDataTable tableSTWSERVICEREPORT;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal STWSERVICEREPORTRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tableSTWSERVICEREPORT = ((STWSERVICEREPORTDataTable)(this.Table));
            }

            /// <summary>
            /// Each text getter on this row turns the InvalidCastException raised by a DBNull cell
            /// into a StrongTypingException that names the column. Callers can test IsversionNull
            /// first to avoid the exception.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string version {
                get {
                    try {
                        return ((string)(this[this.tableSTWSERVICEREPORT.versionColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'version\' in table \'STWSERVICEREPORT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSTWSERVICEREPORT.versionColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string language {
                get {
                    try {
                        return ((string)(this[this.tableSTWSERVICEREPORT.languageColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'language\' in table \'STWSERVICEREPORT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSTWSERVICEREPORT.languageColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string modified {
                get {
                    try {
                        return ((string)(this[this.tableSTWSERVICEREPORT.modifiedColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'modified\' in table \'STWSERVICEREPORT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSTWSERVICEREPORT.modifiedColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string DBSUploaded {
                get {
                    try {
                        return ((string)(this[this.tableSTWSERVICEREPORT.DBSUploadedColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'DBSUploaded\' in table \'STWSERVICEREPORT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSTWSERVICEREPORT.DBSUploadedColumn] = value;
                }
            }

            /// <summary>
            /// Unlike the four text properties, this getter has no catch, so a DBNull cell surfaces
            /// as a plain InvalidCastException. No Is...Null helper exists for this column.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int STWSERVICEREPORT_Id {
                get {
                    return ((int)(this[this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn]));
                }

                set {
                    this[this.tableSTWSERVICEREPORT.STWSERVICEREPORT_IdColumn] = value;
                }
            }

            /// <summary>
            /// IsNull tests whether the cell holds DBNull. The paired Set...Null methods write
            /// Convert.DBNull, after which the matching getter throws StrongTypingException.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsversionNull() {
                return this.IsNull(this.tableSTWSERVICEREPORT.versionColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetversionNull() {
                this[this.tableSTWSERVICEREPORT.versionColumn] = global::System.Convert.DBNull;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IslanguageNull() {
                return this.IsNull(this.tableSTWSERVICEREPORT.languageColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetlanguageNull() {
                this[this.tableSTWSERVICEREPORT.languageColumn] = global::System.Convert.DBNull;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsmodifiedNull() {
                return this.IsNull(this.tableSTWSERVICEREPORT.modifiedColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetmodifiedNull() {
                this[this.tableSTWSERVICEREPORT.modifiedColumn] = global::System.Convert.DBNull;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsDBSUploadedNull() {
                return this.IsNull(this.tableSTWSERVICEREPORT.DBSUploadedColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetDBSUploadedNull() {
                this[this.tableSTWSERVICEREPORT.DBSUploadedColumn] = global::System.Convert.DBNull;
            }

            /// <summary>
            /// Each Get...Rows method looks up its child relation by name on this row's table and
            /// returns the matching child rows, or an empty array when there are none. The array
            /// cast works because the child table creates arrays of its own row type.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public REPHEADERRow[] GetREPHEADERRows() {
                return ((REPHEADERRow[])(this.GetChildRows(this.Table.ChildRelations["STWSERVICEREPORT_REPHEADER"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public SEGMENTSRow[] GetSEGMENTSRows() {
                return ((SEGMENTSRow[])(this.GetChildRows(this.Table.ChildRelations["STWSERVICEREPORT_SEGMENTS"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public WORKORDERCLOSINGRow[] GetWORKORDERCLOSINGRows() {
                return ((WORKORDERCLOSINGRow[])(this.GetChildRows(this.Table.ChildRelations["STWSERVICEREPORT_WORKORDERCLOSING"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public SERVICETOOLINFORow[] GetSERVICETOOLINFORows() {
                return ((SERVICETOOLINFORow[])(this.GetChildRows(this.Table.ChildRelations["STWSERVICEREPORT_SERVICETOOLINFO"])));
            }

            /// <summary>
            /// Gives the DIGITALIMAGES rows under this report. The DIGITALIMAGESREC table above
            /// links to those rows through the first-cell value copied in AddDIGITALIMAGESRECRow.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DIGITALIMAGESRow[] GetDIGITALIMAGESRows() {
                return ((DIGITALIMAGESRow[])(this.GetChildRows(this.Table.ChildRelations["STWSERVICEREPORT_DIGITALIMAGES"])));
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public class REPHEADERRow : global::System.Data.DataRow {
            /// <summary>
            /// Cast from this.Table in the constructor, as in STWSERVICEREPORTRow, and used by
            /// every property to find its column.
            /// </summary>
            private REPHEADERDataTable tableREPHEADER;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal REPHEADERRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tableREPHEADER = ((REPHEADERDataTable)(this.Table));
            }

            /// <summary>
            /// These text getters have no catch, so reading a DBNull cell throws
            /// InvalidCastException directly. No Is...Null helpers exist for these columns, so a
            /// caller cannot test for null first through this class.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string WORKORDER {
                get {
                    return ((string)(this[this.tableREPHEADER.WORKORDERColumn]));
                }

                set {
                    this[this.tableREPHEADER.WORKORDERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string DEALERCODE {
                get {
                    return ((string)(this[this.tableREPHEADER.DEALERCODEColumn]));
                }

                set {
                    this[this.tableREPHEADER.DEALERCODEColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SERVICEDATE {
                get {
                    return ((string)(this[this.tableREPHEADER.SERVICEDATEColumn]));
                }

                set {
                    this[this.tableREPHEADER.SERVICEDATEColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string CUSTOMER {
                get {
                    return ((string)(this[this.tableREPHEADER.CUSTOMERColumn]));
                }

                set {
                    this[this.tableREPHEADER.CUSTOMERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string CUSTEQUIPNUM {
                get {
                    return ((string)(this[this.tableREPHEADER.CUSTEQUIPNUMColumn]));
                }

                set {
                    this[this.tableREPHEADER.CUSTEQUIPNUMColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string MANUFACTURER {
                get {
                    return ((string)(this[this.tableREPHEADER.MANUFACTURERColumn]));
                }

                set {
                    this[this.tableREPHEADER.MANUFACTURERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string MODEL {
                get {
                    return ((string)(this[this.tableREPHEADER.MODELColumn]));
                }

                set {
                    this[this.tableREPHEADER.MODELColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SERIALNUMBER {
                get {
                    return ((string)(this[this.tableREPHEADER.SERIALNUMBERColumn]));
                }

                set {
                    this[this.tableREPHEADER.SERIALNUMBERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SMU {
                get {
                    return ((string)(this[this.tableREPHEADER.SMUColumn]));
                }

                set {
                    this[this.tableREPHEADER.SMUColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SMUUNIT {
                get {
                    return ((string)(this[this.tableREPHEADER.SMUUNITColumn]));
                }

                set {
                    this[this.tableREPHEADER.SMUUNITColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string EQUIPMENTLOCATION {
                get {
                    return ((string)(this[this.tableREPHEADER.EQUIPMENTLOCATIONColumn]));
                }

                set {
                    this[this.tableREPHEADER.EQUIPMENTLOCATIONColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string INSTRUCTIONS {
                get {
                    return ((string)(this[this.tableREPHEADER.INSTRUCTIONSColumn]));
                }

                set {
                    this[this.tableREPHEADER.INSTRUCTIONSColumn] = value;
                }
            }

            /// <summary>
            /// This column holds the link to the parent report. It may be DBNull, in which case the
            /// getter throws StrongTypingException, so test IsSTWSERVICEREPORT_IdNull first.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int STWSERVICEREPORT_Id {
                get {
                    try {
                        return ((int)(this[this.tableREPHEADER.STWSERVICEREPORT_IdColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'STWSERVICEREPORT_Id\' in table \'REPHEADER\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableREPHEADER.STWSERVICEREPORT_IdColumn] = value;
                }
            }

            /// <summary>
            /// The getter returns the parent matched through the STWSERVICEREPORT_REPHEADER
            /// relation, or null when no report row matches. The setter re-links the row through
            /// the same relation, which writes the parent's key into STWSERVICEREPORT_Id.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public STWSERVICEREPORTRow STWSERVICEREPORTRow {
                get {
                    return ((STWSERVICEREPORTRow)(this.GetParentRow(this.Table.ParentRelations["STWSERVICEREPORT_REPHEADER"])));
                }

                set {
                    this.SetParentRow(value, this.Table.ParentRelations["STWSERVICEREPORT_REPHEADER"]);
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsSTWSERVICEREPORT_IdNull() {
                return this.IsNull(this.tableREPHEADER.STWSERVICEREPORT_IdColumn);
            }

            /// <summary>
            /// Clearing the link column detaches the row from its report, so the
            /// STWSERVICEREPORTRow getter then finds no parent.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetSTWSERVICEREPORT_IdNull() {
                this[this.tableREPHEADER.STWSERVICEREPORT_IdColumn] = global::System.Convert.DBNull;
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public class SEGMENTSRow : global::System.Data.DataRow {
            /// <summary>
            /// Cast from this.Table in the constructor and used by each property to find its
            /// column.
            /// </summary>
            private SEGMENTSDataTable tableSEGMENTS;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal SEGMENTSRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tableSEGMENTS = ((SEGMENTSDataTable)(this.Table));
            }

            /// <summary>
            /// This getter has no catch, so a DBNull cell throws InvalidCastException. SEGMENT rows
            /// link to this row through its value, via the SEGMENTS_SEGMENT relation.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int SEGMENTS_Id {
                get {
                    return ((int)(this[this.tableSEGMENTS.SEGMENTS_IdColumn]));
                }

                set {
                    this[this.tableSEGMENTS.SEGMENTS_IdColumn] = value;
                }
            }

            /// <summary>
            /// This is the link to the owning report. A DBNull cell raises StrongTypingException,
            /// so test IsSTWSERVICEREPORT_IdNull first.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int STWSERVICEREPORT_Id {
                get {
                    try {
                        return ((int)(this[this.tableSEGMENTS.STWSERVICEREPORT_IdColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'STWSERVICEREPORT_Id\' in table \'SEGMENTS\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSEGMENTS.STWSERVICEREPORT_IdColumn] = value;
                }
            }

            /// <summary>
            /// Reads and sets the parent through the STWSERVICEREPORT_SEGMENTS relation. Setting
            /// the parent copies the report's key into STWSERVICEREPORT_Id, and reading gives null
            /// when no report row matches.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public STWSERVICEREPORTRow STWSERVICEREPORTRow {
                get {
                    return ((STWSERVICEREPORTRow)(this.GetParentRow(this.Table.ParentRelations["STWSERVICEREPORT_SEGMENTS"])));
                }

                set {
                    this.SetParentRow(value, this.Table.ParentRelations["STWSERVICEREPORT_SEGMENTS"]);
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsSTWSERVICEREPORT_IdNull() {
                return this.IsNull(this.tableSEGMENTS.STWSERVICEREPORT_IdColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetSTWSERVICEREPORT_IdNull() {
                this[this.tableSEGMENTS.STWSERVICEREPORT_IdColumn] = global::System.Convert.DBNull;
            }

            /// <summary>
            /// Returns the SEGMENT rows linked to this row's SEGMENTS_Id, or an empty array when
            /// there are none.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public SEGMENTRow[] GetSEGMENTRows() {
                return ((SEGMENTRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENTS_SEGMENT"])));
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public class SEGMENTRow : global::System.Data.DataRow {
            /// <summary>
            /// Cast from this.Table in the constructor and used by every property below to find its
            /// column.
            /// </summary>
            private SEGMENTDataTable tableSEGMENT;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal SEGMENTRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tableSEGMENT = ((SEGMENTDataTable)(this.Table));
            }

            /// <summary>
            /// SEGMENTNO may be DBNull; the getter then throws StrongTypingException, so test
            /// IsSEGMENTNONull first.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SEGMENTNO {
                get {
                    try {
                        return ((string)(this[this.tableSEGMENT.SEGMENTNOColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'SEGMENTNO\' in table \'SEGMENT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSEGMENT.SEGMENTNOColumn] = value;
                }
            }

            /// <summary>
            /// This getter has no catch, so a DBNull cell throws InvalidCastException. The five
            /// child lists at the end of this class are found through the relations named from
            /// SEGMENT.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int SEGMENT_Id {
                get {
                    return ((int)(this[this.tableSEGMENT.SEGMENT_IdColumn]));
                }

                set {
                    this[this.tableSEGMENT.SEGMENT_IdColumn] = value;
                }
            }

            /// <summary>
            /// This is the link to the owning SEGMENTS row. A DBNull cell raises
            /// StrongTypingException, so test IsSEGMENTS_IdNull first.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int SEGMENTS_Id {
                get {
                    try {
                        return ((int)(this[this.tableSEGMENT.SEGMENTS_IdColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'SEGMENTS_Id\' in table \'SEGMENT\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tableSEGMENT.SEGMENTS_IdColumn] = value;
                }
            }

            /// <summary>
            /// Reads and sets the parent through the SEGMENTS_SEGMENT relation. Setting it writes
            /// the parent's key into SEGMENTS_Id, and reading gives null when nothing matches.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public SEGMENTSRow SEGMENTSRow {
                get {
                    return ((SEGMENTSRow)(this.GetParentRow(this.Table.ParentRelations["SEGMENTS_SEGMENT"])));
                }

                set {
                    this.SetParentRow(value, this.Table.ParentRelations["SEGMENTS_SEGMENT"]);
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsSEGMENTNONull() {
                return this.IsNull(this.tableSEGMENT.SEGMENTNOColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetSEGMENTNONull() {
                this[this.tableSEGMENT.SEGMENTNOColumn] = global::System.Convert.DBNull;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsSEGMENTS_IdNull() {
                return this.IsNull(this.tableSEGMENT.SEGMENTS_IdColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetSEGMENTS_IdNull() {
                this[this.tableSEGMENT.SEGMENTS_IdColumn] = global::System.Convert.DBNull;
            }

            /// <summary>
            /// Each of the five child lists uses its own named relation from SEGMENT and returns an
            /// empty array when the segment has no rows of that kind.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTFAILEDRow[] GetPARTFAILEDRows() {
                return ((PARTFAILEDRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENT_PARTFAILED"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public LABORDETAILSRow[] GetLABORDETAILSRows() {
                return ((LABORDETAILSRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENT_LABORDETAILS"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public MISCCOSTRow[] GetMISCCOSTRows() {
                return ((MISCCOSTRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENT_MISCCOST"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public REPAIRBKGRow[] GetREPAIRBKGRows() {
                return ((REPAIRBKGRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENT_REPAIRBKG"])));
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECSRow[] GetPARTORDERRECSRows() {
                return ((PARTORDERRECSRow[])(this.GetChildRows(this.Table.ChildRelations["SEGMENT_PARTORDERRECS"])));
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public class PARTFAILEDRow : global::System.Data.DataRow {
            /// <summary>
            /// Cast from this.Table in the constructor and used by every property to find its
            /// column.
            /// </summary>
            private PARTFAILEDDataTable tablePARTFAILED;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal PARTFAILEDRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tablePARTFAILED = ((PARTFAILEDDataTable)(this.Table));
            }

            /// <summary>
            /// This getter has no catch, so a DBNull cell throws InvalidCastException.
            /// PARTFAILEDREC rows link to this row through the PARTFAILED_PARTFAILEDREC relation.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int PARTFAILED_Id {
                get {
                    return ((int)(this[this.tablePARTFAILED.PARTFAILED_IdColumn]));
                }

                set {
                    this[this.tablePARTFAILED.PARTFAILED_IdColumn] = value;
                }
            }

            /// <summary>
            /// This is the link to the owning SEGMENT row. A DBNull cell raises
            /// StrongTypingException, so test IsSEGMENT_IdNull first.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public int SEGMENT_Id {
                get {
                    try {
                        return ((int)(this[this.tablePARTFAILED.SEGMENT_IdColumn]));
                    } catch (global::System.InvalidCastException e) {
                        throw new global::System.Data.StrongTypingException("The value for column \'SEGMENT_Id\' in table \'PARTFAILED\' is DBNull.", e);
                    }
                }

                set {
                    this[this.tablePARTFAILED.SEGMENT_IdColumn] = value;
                }
            }

            /// <summary>
            /// Reads and sets the parent through the SEGMENT_PARTFAILED relation. Setting it writes
            /// the segment's key into SEGMENT_Id, and reading gives null when nothing matches.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public SEGMENTRow SEGMENTRow {
                get {
                    return ((SEGMENTRow)(this.GetParentRow(this.Table.ParentRelations["SEGMENT_PARTFAILED"])));
                }

                set {
                    this.SetParentRow(value, this.Table.ParentRelations["SEGMENT_PARTFAILED"]);
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public bool IsSEGMENT_IdNull() {
                return this.IsNull(this.tablePARTFAILED.SEGMENT_IdColumn);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void SetSEGMENT_IdNull() {
                this[this.tablePARTFAILED.SEGMENT_IdColumn] = global::System.Convert.DBNull;
            }

            /// <summary>
            /// Returns the PARTFAILEDREC rows under this failed-part row, or an empty array when
            /// there are none.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTFAILEDRECRow[] GetPARTFAILEDRECRows() {
                return ((PARTFAILEDRECRow[])(this.GetChildRows(this.Table.ChildRelations["PARTFAILED_PARTFAILEDREC"])));
            }
        }
        
        /// <summary>
        ///Represents strongly named DataRow class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        public partial class PARTFAILEDRECRow : global::System.Data.DataRow {
            /// <summary>
            /// Cast from this.Table in the constructor. This row class exposes only string columns
            /// and has no parent property, link column or Is...Null helpers.
            /// </summary>
            private PARTFAILEDRECDataTable tablePARTFAILEDREC;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal PARTFAILEDRECRow(global::System.Data.DataRowBuilder rb) : 
                    base(rb) {
                this.tablePARTFAILEDREC = ((PARTFAILEDRECDataTable)(this.Table));
            }

            /// <summary>
            /// None of the string getters in this class catch exceptions, so a DBNull cell in any
            /// of them throws InvalidCastException directly.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string PARTNUMBER {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.PARTNUMBERColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.PARTNUMBERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string PARTNAME {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.PARTNAMEColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.PARTNAMEColumn] = value;
                }
            }

            /// <summary>
            /// QTY is stored and returned as a string, so callers must parse it themselves before
            /// doing any arithmetic.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string QTY {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.QTYColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.QTYColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string PRIMARY {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.PRIMARYColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.PRIMARYColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string SECONDARY {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.SECONDARYColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.SECONDARYColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string GROUPNUMBER {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.GROUPNUMBERColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.GROUPNUMBERColumn] = value;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string GROUPNAME {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.GROUPNAMEColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.GROUPNAMEColumn] = value;
                }
            }

            /// <summary>
            /// Like the other getters here, this one casts the raw cell to string. The setter
            /// writes straight through the row indexer, so the table's own column rules apply on
            /// assignment.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public string PCFSMCS {
                get {
                    return ((string)(this[this.tablePARTFAILEDREC.PCFSMCSColumn]));
                }

                set {
                    this[this.tablePARTFAILEDREC.PCFSMCSColumn] = value;
                }
            }
        }
    }
}
