/*
 * Defines typed DataTables for a three-level chain of records: PARTORDERRECS rows point at a
 * SEGMENT row, PARTORDERREC rows at a PARTORDERRECS row, and PART rows at a PARTORDERREC row. The
 * links are plain integer id columns: each parent's id is auto-numbered, and the child's Add...Row
 * overload copies that value out of the parent row by column index. Each table builds its columns
 * and rules in InitClass and re-reads its column fields by name in InitVars after cloning or
 * deserialization. Row events run the base DataTable handling before any typed handler, and
 * GetTypedTableSchema describes each table for XML serialization.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Xml.Serialization;
using System.Xml.Schema;
using System.Runtime.Serialization;
using System.Diagnostics;
using System.ComponentModel;




namespace Bellatec.ServiceReport.RptXML {
    public partial class NewDataSet : DataSet {
        public partial class PARTORDERRECSDataTable : DataTable, System.Collections.IEnumerable {

            /// <summary>
            /// Builds and appends a row in one call: an empty row from NewRow, values through
            /// ItemArray, then Rows.Add. A null parent row throws on the indexer before anything is
            /// added.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECSRow AddPARTORDERRECSRow(SEGMENTRow parentSEGMENTRowBySEGMENT_PARTORDERRECS) {
                PARTORDERRECSRow rowPARTORDERRECSRow = ((PARTORDERRECSRow)(this.NewRow()));
                // The null in the first slot leaves PARTORDERRECS_Id to the auto-increment rule.
                // The second slot copies the value at column index 1 of the given SEGMENT row into
                // SEGMENT_Id, so reordering that table's columns would silently change which value
                // is linked.
                rowPARTORDERRECSRow.ItemArray = new object[] {
                        null,
                        parentSEGMENTRowBySEGMENT_PARTORDERRECS[1]};
                // Constraints are checked here, so a duplicate PARTORDERRECS_Id fails on this line
                // rather than when ItemArray is set.
                this.Rows.Add(rowPARTORDERRECSRow);
                return rowPARTORDERRECSRow;
            }

            /// <summary>
            /// Enumerates the untyped row collection, so callers using foreach get objects that
            /// must be cast to PARTORDERRECSRow.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public virtual System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }

            /// <summary>
            /// base.Clone copies the structure into a new instance obtained through CreateInstance,
            /// without rows.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public override DataTable Clone() {
                PARTORDERRECSDataTable cln = ((PARTORDERRECSDataTable)(base.Clone()));
                // Points the typed column fields at the clone's own columns by name; otherwise
                // they would still hold this table's DataColumn objects.
                cln.InitVars();
                return cln;
            }

            /// <summary>
            /// Overridden so that DataTable operations which make new instances, such as Clone,
            /// produce this typed class rather than a plain DataTable.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataTable CreateInstance() {
                return new PARTORDERRECSDataTable();
            }

            /// <summary>
            /// Binds the fields by looking each column up by name. If a column with that name is
            /// absent, the field is left null instead of throwing.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal void InitVars() {
                this.columnPARTORDERRECS_Id = base.Columns["PARTORDERRECS_Id"];
                this.columnSEGMENT_Id = base.Columns["SEGMENT_Id"];
            }

            /// <summary>
            /// Creates the two integer id columns and their rules. The column order fixes the
            /// ItemArray positions: PARTORDERRECS_Id is 0 and SEGMENT_Id is 1.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            private void InitClass() {
                // MappingType.Hidden keeps the id columns from being written as child elements,
                // unlike the Element columns of the other tables.
                this.columnPARTORDERRECS_Id = new DataColumn("PARTORDERRECS_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTORDERRECS_Id);
                this.columnSEGMENT_Id = new DataColumn("SEGMENT_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnSEGMENT_Id);
                // Passing true makes this unique constraint the table's primary key, so rows can
                // be found by PARTORDERRECS_Id.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] {
                                this.columnPARTORDERRECS_Id}, true));
                // With the default seed 0 and step 1, the first row added gets id 0, the next 1,
                // and so on. Children copy these values to link back.
                this.columnPARTORDERRECS_Id.AutoIncrement = true;
                this.columnPARTORDERRECS_Id.AllowDBNull = false;
                this.columnPARTORDERRECS_Id.Unique = true;
            }

            /// <summary>
            /// Returns a detached row with default values; it belongs to no collection until it is
            /// passed to Rows.Add.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECSRow NewPARTORDERRECSRow() {
                return ((PARTORDERRECSRow)(this.NewRow()));
            }

            /// <summary>
            /// DataTable calls this whenever it needs a row object, which is how NewRow hands back
            /// PARTORDERRECSRow instances.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new PARTORDERRECSRow(builder);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Type GetRowType() {
                return typeof(PARTORDERRECSRow);
            }

            /// <summary>
            /// Runs the base handling first. Then, only when bg is non-null, it passes the row,
            /// cast to PARTORDERRECSRow, and the action to bg.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.bg != null)) {
                    this.bg(this, new PARTORDERRECSRowChangeEvent(((PARTORDERRECSRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Same pattern before a change, using bf. A handler that throws there stops the change
            /// from being applied.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.bf != null)) {
                    this.bf(this, new PARTORDERRECSRowChangeEvent(((PARTORDERRECSRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Same pattern after a delete, using bi. The row is already in the Deleted state by
            /// then.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.bi != null)) {
                    this.bi(this, new PARTORDERRECSRowChangeEvent(((PARTORDERRECSRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Same pattern before a delete, using bh.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.bh != null)) {
                    this.bh(this, new PARTORDERRECSRowChangeEvent(((PARTORDERRECSRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Rows.Remove takes the row out of the collection outright rather than marking it
            /// Deleted, so no deleted version is kept for change tracking.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void RemovePARTORDERRECSRow(PARTORDERRECSRow row) {
                this.Rows.Remove(row);
            }

            /// <summary>
            /// Named by XmlSchemaProviderAttribute, this method gives XML serialization the schema
            /// type of the table. Its result is a sequence of any XSD elements followed by a
            /// diffgram element, plus two fixed attributes naming the namespace and the table type.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public static XmlSchemaComplexType GetTypedTableSchema(XmlSchemaSet xs) {
                XmlSchemaComplexType type = new XmlSchemaComplexType();
                XmlSchemaSequence sequence = new XmlSchemaSequence();
                NewDataSet ds = new NewDataSet();
                // Adds the whole dataset schema to the caller's set so that the table's elements
                // can be resolved against it. A throwaway NewDataSet is created only for this and
                // for its Namespace.
                xs.Add(ds.GetSchemaSerializable());
                XmlSchemaAny any1 = new XmlSchemaAny();
                any1.Namespace = "http://www.w3.org/2001/XMLSchema";
                any1.MinOccurs = new decimal(0);
                // decimal.MaxValue is how the XmlSchema object model expresses
                // maxOccurs="unbounded".
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                XmlSchemaAny any2 = new XmlSchemaAny();
                any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1";
                // At least one diffgram element is required. With no MaxOccurs set, the limit
                // stays at the default of one.
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                XmlSchemaAttribute attribute1 = new XmlSchemaAttribute();
                attribute1.Name = "namespace";
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                XmlSchemaAttribute attribute2 = new XmlSchemaAttribute();
                attribute2.Name = "tableTypeName";
                attribute2.FixedValue = "PARTORDERRECSDataTable";
                type.Attributes.Add(attribute2);
                // The sequence is attached last. Validation is Lax, so unknown content is checked
                // only where a schema for it is known.
                type.Particle = sequence;
                return type;
            }
        }

        /// <summary>
        /// Typed table for PARTORDERREC records, each with four required text fields, its own
        /// auto-numbered id and the id of the PARTORDERRECS row it belongs to.
        /// </summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        [XmlSchemaProviderAttribute("GetTypedTableSchema")]
        [Serializable()]
        public class PARTORDERRECDataTable : DataTable, System.Collections.IEnumerable {
            
            /// <summary>
            /// Column fields are set by InitClass when the table is built and reset by InitVars
            /// after a clone or deserialization. The typed accessors below read them.
            /// </summary>
            private DataColumn columnORDERID;

            private DataColumn columnWORKORDER;

            private DataColumn columnOPERATION;

            private DataColumn columnADDNOTES;

            private DataColumn columnPARTORDERREC_Id;

            private DataColumn columnPARTORDERRECS_Id;

            /// <summary>
            /// Building the columns between BeginInit and EndInit defers initialization work until
            /// all columns and constraints are in place.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECDataTable() {
                this.TableName = "PARTORDERREC";
                this.BeginInit();
                this.InitClass();
                this.EndInit();
            }

            /// <summary>
            /// Copies only table-level settings from another table, not its columns or rows.
            /// table.DataSet must be non-null or the comparisons throw.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal PARTORDERRECDataTable(DataTable table) {
                this.TableName = table.TableName;
                // Each setting is copied only when it differs from the source's DataSet. Otherwise
                // the new table keeps inheriting that value from whichever DataSet it joins.
                if ((table.CaseSensitive != table.DataSet.CaseSensitive)) {
                    this.CaseSensitive = table.CaseSensitive;
                }
                // Locales are compared by their culture names as text, so two different objects
                // for the same culture count as equal.
                if ((table.Locale.ToString() != table.DataSet.Locale.ToString())) {
                    this.Locale = table.Locale;
                }
                if ((table.Namespace != table.DataSet.Namespace)) {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
            }

            /// <summary>
            /// The base constructor rebuilds columns and rows from the serialized state. InitVars
            /// then binds the typed fields to those columns by name.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected PARTORDERRECDataTable(SerializationInfo info, StreamingContext context) : 
                    base(info, context) {
                this.InitVars();
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn ORDERIDColumn {
                get {
                    return this.columnORDERID;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn WORKORDERColumn {
                get {
                    return this.columnWORKORDER;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn OPERATIONColumn {
                get {
                    return this.columnOPERATION;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn ADDNOTESColumn {
                get {
                    return this.columnADDNOTES;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn PARTORDERREC_IdColumn {
                get {
                    return this.columnPARTORDERREC_Id;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn PARTORDERRECS_IdColumn {
                get {
                    return this.columnPARTORDERRECS_Id;
                }
            }

            /// <summary>
            /// Hidden from designers through Browsable(false). It simply forwards to Rows.Count.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [Browsable(false)]
            public int Count {
                get {
                    return this.Rows.Count;
                }
            }

            /// <summary>
            /// Casts the untyped row. An index outside 0 to Count-1 throws from the row collection.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECRow this[int index] {
                get {
                    return ((PARTORDERRECRow)(this.Rows[index]));
                }
            }

            /// <summary>
            /// Raised from the matching On... overrides, always after the base DataTable event for
            /// the same change.
            /// </summary>
            public event PARTORDERRECRowChangeEventHandler PARTORDERRECRowChanging;

            public event PARTORDERRECRowChangeEventHandler PARTORDERRECRowChanged;

            public event PARTORDERRECRowChangeEventHandler PARTORDERRECRowDeleting;

            public event PARTORDERRECRowChangeEventHandler PARTORDERRECRowDeleted;

            /// <summary>
            /// Adds a row that the caller built, for example one from NewPARTORDERRECRow. It throws
            /// if the row already belongs to a table.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void AddPARTORDERRECRow(PARTORDERRECRow row) {
                this.Rows.Add(row);
            }

            /// <summary>
            /// Each string fills a column that rejects nulls, so passing null for ORDERID,
            /// WORKORDER, OPERATION or ADDNOTES makes Rows.Add fail.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECRow AddPARTORDERRECRow(string ORDERID, string WORKORDER, string OPERATION, string ADDNOTES, PARTORDERRECSRow parentPARTORDERRECSRowByPARTORDERRECS_PARTORDERREC) {
                PARTORDERRECRow rowPARTORDERRECRow = ((PARTORDERRECRow)(this.NewRow()));
                // Slot 4 is null so that PARTORDERREC_Id auto-numbers. Slot 5 takes index 0 of the
                // parent, which by the PARTORDERRECS column order is its PARTORDERRECS_Id: a
                // parent whose id is 3 yields a row with PARTORDERRECS_Id 3.
                rowPARTORDERRECRow.ItemArray = new object[] {
                        ORDERID,
                        WORKORDER,
                        OPERATION,
                        ADDNOTES,
                        null,
                        parentPARTORDERRECSRowByPARTORDERRECS_PARTORDERREC[0]};
                this.Rows.Add(rowPARTORDERRECRow);
                return rowPARTORDERRECRow;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public virtual System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public override DataTable Clone() {
                PARTORDERRECDataTable cln = ((PARTORDERRECDataTable)(base.Clone()));
                // Without this rebinding, the clone's column properties would return columns owned
                // by the source table.
                cln.InitVars();
                return cln;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataTable CreateInstance() {
                return new PARTORDERRECDataTable();
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal void InitVars() {
                this.columnORDERID = base.Columns["ORDERID"];
                this.columnWORKORDER = base.Columns["WORKORDER"];
                this.columnOPERATION = base.Columns["OPERATION"];
                this.columnADDNOTES = base.Columns["ADDNOTES"];
                this.columnPARTORDERREC_Id = base.Columns["PARTORDERREC_Id"];
                this.columnPARTORDERRECS_Id = base.Columns["PARTORDERRECS_Id"];
            }

            /// <summary>
            /// Column order fixes the ItemArray layout used above: ORDERID 0, WORKORDER 1,
            /// OPERATION 2, ADDNOTES 3, PARTORDERREC_Id 4 and PARTORDERRECS_Id 5. PART rows rely on
            /// index 4.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            private void InitClass() {
                // The text columns are Element-mapped, so each appears as a child element of the
                // row when written as XML.
                this.columnORDERID = new DataColumn("ORDERID", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnORDERID);
                this.columnWORKORDER = new DataColumn("WORKORDER", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnWORKORDER);
                this.columnOPERATION = new DataColumn("OPERATION", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnOPERATION);
                this.columnADDNOTES = new DataColumn("ADDNOTES", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnADDNOTES);
                this.columnPARTORDERREC_Id = new DataColumn("PARTORDERREC_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTORDERREC_Id);
                this.columnPARTORDERRECS_Id = new DataColumn("PARTORDERRECS_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTORDERRECS_Id);
                // Makes PARTORDERREC_Id the primary key. The constraint name matches the one used
                // in the PARTORDERRECS table, but each name is held within its own table.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] {
                                this.columnPARTORDERREC_Id}, true));
                // Only the four text columns and the own id are required; PARTORDERRECS_Id may
                // stay null, so a row can exist without a link.
                this.columnORDERID.AllowDBNull = false;
                this.columnWORKORDER.AllowDBNull = false;
                this.columnOPERATION.AllowDBNull = false;
                this.columnADDNOTES.AllowDBNull = false;
                // Auto-numbered from 0 in steps of 1, so the first three rows get 0, 1 and 2.
                this.columnPARTORDERREC_Id.AutoIncrement = true;
                this.columnPARTORDERREC_Id.AllowDBNull = false;
                this.columnPARTORDERREC_Id.Unique = true;
            }

            /// <summary>
            /// Returns a detached typed row for filling in field by field before
            /// AddPARTORDERRECRow(row) is called.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTORDERRECRow NewPARTORDERRECRow() {
                return ((PARTORDERRECRow)(this.NewRow()));
            }

            /// <summary>
            /// Makes every row this table creates a PARTORDERRECRow, which is what the casts in the
            /// indexer and the event overrides rely on.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new PARTORDERRECRow(builder);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Type GetRowType() {
                return typeof(PARTORDERRECRow);
            }

            /// <summary>
            /// Runs the base notification first, then raises the typed event with the row cast to
            /// PARTORDERRECRow and the same action.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.PARTORDERRECRowChanged != null)) {
                    this.PARTORDERRECRowChanged(this, new PARTORDERRECRowChangeEvent(((PARTORDERRECRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Raised before a change is committed. A handler that throws here cancels the change.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if ((this.PARTORDERRECRowChanging != null)) {
                    this.PARTORDERRECRowChanging(this, new PARTORDERRECRowChangeEvent(((PARTORDERRECRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Raised after deletion. The row is in the Deleted state, so reading its current
            /// values throws.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if ((this.PARTORDERRECRowDeleted != null)) {
                    this.PARTORDERRECRowDeleted(this, new PARTORDERRECRowChangeEvent(((PARTORDERRECRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Raised before deletion, while the row's values can still be read.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if ((this.PARTORDERRECRowDeleting != null)) {
                    this.PARTORDERRECRowDeleting(this, new PARTORDERRECRowChangeEvent(((PARTORDERRECRow)(e.Row)), e.Action));
                }
            }

            /// <summary>
            /// Removes the row from the collection instead of marking it Deleted, so it leaves no
            /// trace for diffgram output.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void RemovePARTORDERRECRow(PARTORDERRECRow row) {
                this.Rows.Remove(row);
            }

            /// <summary>
            /// Has the same shape as the PARTORDERRECS version; only the fixed tableTypeName value
            /// differs.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public static XmlSchemaComplexType GetTypedTableSchema(XmlSchemaSet xs) {
                XmlSchemaComplexType type = new XmlSchemaComplexType();
                XmlSchemaSequence sequence = new XmlSchemaSequence();
                NewDataSet ds = new NewDataSet();
                // Loads the full dataset schema into the caller's set on every call, through a
                // newly created NewDataSet.
                xs.Add(ds.GetSchemaSerializable());
                XmlSchemaAny any1 = new XmlSchemaAny();
                any1.Namespace = "http://www.w3.org/2001/XMLSchema";
                any1.MinOccurs = new decimal(0);
                // Any number of schema elements, including none, may come first.
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                XmlSchemaAny any2 = new XmlSchemaAny();
                any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1";
                // Exactly one diffgram element must follow.
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                XmlSchemaAttribute attribute1 = new XmlSchemaAttribute();
                attribute1.Name = "namespace";
                // Fixing the attribute to the dataset namespace ties the serialized table to that
                // namespace.
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                XmlSchemaAttribute attribute2 = new XmlSchemaAttribute();
                attribute2.Name = "tableTypeName";
                attribute2.FixedValue = "PARTORDERRECDataTable";
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                return type;
            }
        }

        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        [XmlSchemaProviderAttribute("GetTypedTableSchema")]
        [Serializable()]
        public partial class PARTDataTable : DataTable, System.Collections.IEnumerable {
            
            /// <summary>
            /// Typed table for PART records: seven required text fields and the PARTORDERREC_Id of
            /// the record they belong to. Unlike the other two tables it has no id of its own and
            /// no key.
            /// </summary>
            private DataColumn columnPARTNUMBER;

            private DataColumn columnQUANTITY;

            private DataColumn columnTYPE;

            private DataColumn columnSMCS;

            private DataColumn columnNOTE;

            private DataColumn columnGROUPID;

            private DataColumn columnGROUPNAME;

            /// <summary>
            /// The only PART column that accepts null, so a part row may stand without a parent
            /// record.
            /// </summary>
            private DataColumn columnPARTORDERREC_Id;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTDataTable() {
                this.TableName = "PART";
                this.BeginInit();
                this.InitClass();
                this.EndInit();
            }

            /// <summary>
            /// Copies table settings only, under the same rule as the PARTORDERREC copy
            /// constructor: values equal to the DataSet's are left inherited.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal PARTDataTable(DataTable table) {
                this.TableName = table.TableName;
                if ((table.CaseSensitive != table.DataSet.CaseSensitive)) {
                    this.CaseSensitive = table.CaseSensitive;
                }
                if ((table.Locale.ToString() != table.DataSet.Locale.ToString())) {
                    this.Locale = table.Locale;
                }
                if ((table.Namespace != table.DataSet.Namespace)) {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected PARTDataTable(SerializationInfo info, StreamingContext context) : 
                    base(info, context) {
                // Binds the fields by name to the columns restored from the stream. Any missing
                // name leaves its field null.
                this.InitVars();
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn PARTNUMBERColumn {
                get {
                    return this.columnPARTNUMBER;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn QUANTITYColumn {
                get {
                    return this.columnQUANTITY;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn TYPEColumn {
                get {
                    return this.columnTYPE;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn SMCSColumn {
                get {
                    return this.columnSMCS;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn NOTEColumn {
                get {
                    return this.columnNOTE;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn GROUPIDColumn {
                get {
                    return this.columnGROUPID;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn GROUPNAMEColumn {
                get {
                    return this.columnGROUPNAME;
                }
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public DataColumn PARTORDERREC_IdColumn {
                get {
                    return this.columnPARTORDERREC_Id;
                }
            }

            /// <summary>
            /// Counts rows in every state, including rows that are marked Deleted but not yet
            /// accepted.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            [Browsable(false)]
            public int Count {
                get {
                    return this.Rows.Count;
                }
            }

            /// <summary>
            /// Returns a PARTRow by position. The order is that of the underlying row collection.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTRow this[int index] {
                get {
                    return ((PARTRow)(this.Rows[index]));
                }
            }

            /// <summary>
            /// The four PART events are declared together. Only PARTRowChanged has a raising
            /// override in this class.
            /// </summary>
            public event PARTRowChangeEventHandler PARTRowChanging;

            public event PARTRowChangeEventHandler PARTRowChanged;

            public event PARTRowChangeEventHandler PARTRowDeleting;

            public event PARTRowChangeEventHandler PARTRowDeleted;

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public void AddPARTRow(PARTRow row) {
                this.Rows.Add(row);
            }

            /// <summary>
            /// QUANTITY is stored as text like every other PART field, so numbers passed here need
            /// no parsing, and none is done. All seven strings are required.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTRow AddPARTRow(string PARTNUMBER, string QUANTITY, string TYPE, string SMCS, string NOTE, string GROUPID, string GROUPNAME, PARTORDERRECRow parentPARTORDERRECRowByPARTORDERREC_PART) {
                PARTRow rowPARTRow = ((PARTRow)(this.NewRow()));
                // The last slot copies index 4 of the given record, which in PARTORDERREC is
                // PARTORDERREC_Id: a record numbered 7 produces a part with PARTORDERREC_Id 7.
                rowPARTRow.ItemArray = new object[] {
                        PARTNUMBER,
                        QUANTITY,
                        TYPE,
                        SMCS,
                        NOTE,
                        GROUPID,
                        GROUPNAME,
                        parentPARTORDERRECRowByPARTORDERREC_PART[4]};
                // The seven non-null rules are enforced when the row is added, not when ItemArray
                // is assigned.
                this.Rows.Add(rowPARTRow);
                return rowPARTRow;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public virtual System.Collections.IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }

            /// <summary>
            /// The clone gets the same columns and no rows. InitVars then re-points the fields at
            /// the clone's columns.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public override DataTable Clone() {
                PARTDataTable cln = ((PARTDataTable)(base.Clone()));
                cln.InitVars();
                return cln;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataTable CreateInstance() {
                return new PARTDataTable();
            }

            /// <summary>
            /// Must list every column created in InitClass. A renamed column left out here would
            /// leave its typed property null after a clone.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            internal void InitVars() {
                this.columnPARTNUMBER = base.Columns["PARTNUMBER"];
                this.columnQUANTITY = base.Columns["QUANTITY"];
                this.columnTYPE = base.Columns["TYPE"];
                this.columnSMCS = base.Columns["SMCS"];
                this.columnNOTE = base.Columns["NOTE"];
                this.columnGROUPID = base.Columns["GROUPID"];
                this.columnGROUPNAME = base.Columns["GROUPNAME"];
                this.columnPARTORDERREC_Id = base.Columns["PARTORDERREC_Id"];
            }

            /// <summary>
            /// Order gives the ItemArray positions 0 to 7, with PARTORDERREC_Id last at index 7.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            private void InitClass() {
                this.columnPARTNUMBER = new DataColumn("PARTNUMBER", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPARTNUMBER);
                this.columnQUANTITY = new DataColumn("QUANTITY", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnQUANTITY);
                this.columnTYPE = new DataColumn("TYPE", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnTYPE);
                this.columnSMCS = new DataColumn("SMCS", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnSMCS);
                this.columnNOTE = new DataColumn("NOTE", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnNOTE);
                this.columnGROUPID = new DataColumn("GROUPID", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnGROUPID);
                this.columnGROUPNAME = new DataColumn("GROUPNAME", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnGROUPNAME);
                // Hidden, like the other link ids, and left without a unique constraint, since
                // many parts may share one record.
                this.columnPARTORDERREC_Id = new DataColumn("PARTORDERREC_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTORDERREC_Id);
                // Every text column is required. An empty string is accepted, but DBNull is not.
                this.columnPARTNUMBER.AllowDBNull = false;
                this.columnQUANTITY.AllowDBNull = false;
                this.columnTYPE.AllowDBNull = false;
                this.columnSMCS.AllowDBNull = false;
                this.columnNOTE.AllowDBNull = false;
                this.columnGROUPID.AllowDBNull = false;
                this.columnGROUPNAME.AllowDBNull = false;
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            public PARTRow NewPARTRow() {
                return ((PARTRow)(this.NewRow()));
            }

            /// <summary>
            /// Produces PARTRow objects for NewRow, so the casts used by the indexer and the events
            /// succeed.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new PARTRow(builder);
            }

            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override global::System.Type GetRowType() {
                return typeof(PARTRow);
            }

            /// <summary>
            /// Runs the base handling first, then raises PARTRowChanged, if anything is subscribed,
            /// with the typed row and action.
            /// </summary>
            [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if ((this.PARTRowChanged != null)) {
                    this.PARTRowChanged(this, new PARTRowChangeEvent(((PARTRow)(e.Row)), e.Action));
                }
            }
        }
    }
}
