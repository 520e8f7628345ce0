/*
 * Typed in-memory tables for a report data set: PARTFAILED and LABORDETAILS each hold an
 * auto-numbered id plus a SEGMENT_Id, and PARTFAILEDREC holds ten required text fields plus a
 * hidden PARTFAILED_Id that links each record to a PARTFAILED row. Every row is created through
 * NewRow, which calls back into NewRowFromBuilder, so rows in these tables come out as the
 * matching typed row class. Column fields are bound either by InitClass, which builds the columns
 * in the public constructor, or by InitVars, which looks existing columns up by name after
 * deserialization or cloning. Standard row-change notifications are re-raised as typed events, and
 * GetTypedTableSchema describes each table to XML serialization.
 */
using System;

namespace Bellatec.ServiceReport.RptXML
{
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Data;
    using System.Diagnostics;
    using System.Runtime.CompilerServices;
    using System.Runtime.Serialization;
    using System.Xml.Serialization;

    /// <summary>
    ///Represents a strongly typed in-memory cache of data.
    ///</summary>
    public partial class NewDataSet : DataSet
    {
        /// <summary>
        ///Represents the strongly named DataTable class.
        ///</summary>
        public partial class PARTFAILEDDataTable : DataTable, System.Collections.IEnumerable
        {
            /// <summary>
            /// Rebinds the column fields by name to columns already in the table; a name that is
            /// missing leaves its field null, because the DataColumnCollection string indexer
            /// returns null instead of throwing.
            /// </summary>
            [DebuggerNonUserCode()]
            internal void InitVars()
            {
                this.columnPARTFAILED_Id = base.Columns["PARTFAILED_Id"];
                this.columnSEGMENT_Id = base.Columns["SEGMENT_Id"];
            }
            /// <summary>
            /// Creates both integer columns and sets the id column's key rules; the id's constraint
            /// and auto-numbering are set here, so rows built with null for the id still get a
            /// unique value.
            /// </summary>
            [DebuggerNonUserCode()]
            private void InitClass()
            {
                // Hidden mapping keeps these id values apart from the table's ordinary element
                // content when written as XML, since they act as keys rather than report data.
                this.columnPARTFAILED_Id = new DataColumn("PARTFAILED_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTFAILED_Id);
                this.columnSEGMENT_Id = new DataColumn("SEGMENT_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnSEGMENT_Id);
                // The final true makes this unique constraint the table's primary key, so
                // PARTFAILED_Id is also what Rows.Find would search on.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] {
                                this.columnPARTFAILED_Id}, true));
                // With the default seed 0 and step 1, the first three rows added get ids 0, 1 and
                // 2; AllowDBNull false and Unique true repeat what the primary-key constraint
                // already enforces.
                this.columnPARTFAILED_Id.AutoIncrement = true;
                this.columnPARTFAILED_Id.AllowDBNull = false;
                this.columnPARTFAILED_Id.Unique = true;
            }
            /// <summary>
            /// Typed wrapper over NewRow; the cast holds because NewRowFromBuilder below builds
            /// only PARTFAILEDRow, and the returned row is detached until added to Rows.
            /// </summary>
            [DebuggerNonUserCode()]
            public PARTFAILEDRow NewPARTFAILEDRow()
            {
                return ((PARTFAILEDRow)(this.NewRow()));
            }
            /// <summary>
            /// DataTable calls this for every row it creates, including rows loaded from XML, which
            /// is what makes the casts elsewhere in this class valid.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new PARTFAILEDRow(builder);
            }
            /// <summary>
            /// Tells DataTable which row type to use when it allocates row arrays, such as the
            /// results of Select.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override global::System.Type GetRowType()
            {
                return typeof(PARTFAILEDRow);
            }
            /// <summary>
            /// The base call comes first so untyped RowChanged handlers run before the typed
            /// callback, which gets the same row cast to PARTFAILEDRow and the same action.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                if ((this.ad != null))
                {
                    this.ad(this, new PARTFAILEDRowChangeEvent(((PARTFAILEDRow)(e.Row)), e.Action));
                }
            }
            /// <summary>
            /// Runs before the change is committed; an exception thrown by a handler here
            /// propagates out of the edit and stops the change.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanging(DataRowChangeEventArgs e)
            {
                base.OnRowChanging(e);
                if ((this.ac != null))
                {
                    this.ac(this, new PARTFAILEDRowChangeEvent(((PARTFAILEDRow)(e.Row)), e.Action));
                }
            }
            /// <summary>
            /// Called after the row state becomes Deleted, so handlers can read only original
            /// values of a row that had been accepted earlier.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowDeleted(DataRowChangeEventArgs e)
            {
                base.OnRowDeleted(e);
                if ((this.af != null))
                {
                    this.af(this, new PARTFAILEDRowChangeEvent(((PARTFAILEDRow)(e.Row)), e.Action));
                }
            }
            /// <summary>
            /// Called before deletion while the row's current values can still be read.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowDeleting(DataRowChangeEventArgs e)
            {
                base.OnRowDeleting(e);
                if ((this.ae != null))
                {
                    this.ae(this, new PARTFAILEDRowChangeEvent(((PARTFAILEDRow)(e.Row)), e.Action));
                }
            }
            /// <summary>
            /// Rows.Remove takes the row out of the collection outright rather than marking it
            /// Deleted, so no Deleted record is left for change tracking.
            /// </summary>
            [DebuggerNonUserCode()]
            public void RemovePARTFAILEDRow(PARTFAILEDRow row)
            {
                this.Rows.Remove(row);
            }
            /// <summary>
            /// Found by XmlSerializer through the XmlSchemaProvider attribute; it adds the whole
            /// data set schema to xs and returns a type made of any XSD content followed by one
            /// diffgram element, with two fixed attributes naming the namespace and table type.
            /// </summary>
            [DebuggerNonUserCode()]
            public static global::System.Xml.Schema.XmlSchemaComplexType GetTypedTableSchema(global::System.Xml.Schema.XmlSchemaSet xs)
            {
                global::System.Xml.Schema.XmlSchemaComplexType type = new global::System.Xml.Schema.XmlSchemaComplexType();
                global::System.Xml.Schema.XmlSchemaSequence sequence = new global::System.Xml.Schema.XmlSchemaSequence();
                // A fresh NewDataSet is built on every call only to read its serializable schema
                // and namespace, so each call pays for constructing all tables.
                NewDataSet ds = new NewDataSet();
                xs.Add(ds.GetSchemaSerializable());
                global::System.Xml.Schema.XmlSchemaAny any1 = new global::System.Xml.Schema.XmlSchemaAny();
                // Zero to unbounded elements from the XML Schema namespace, where decimal.MaxValue
                // stands for unbounded, allowing an inline schema to come first.
                any1.Namespace = "http://www.w3.org/2001/XMLSchema";
                any1.MinOccurs = new decimal(0);
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                global::System.Xml.Schema.XmlSchemaAny any2 = new global::System.Xml.Schema.XmlSchemaAny();
                // At least one element from the diffgram namespace must follow, carrying the row
                // data with its change state.
                any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1";
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                global::System.Xml.Schema.XmlSchemaAttribute attribute1 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute1.Name = "namespace";
                // Fixing the attribute to the data set namespace lets a reader match the XML to
                // this data set.
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                global::System.Xml.Schema.XmlSchemaAttribute attribute2 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute2.Name = "tableTypeName";
                attribute2.FixedValue = "PARTFAILEDDataTable";
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                return type;
            }
        }

        /// <summary>
        ///Represents the strongly named DataTable class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        [global::System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")]
        [global::System.Serializable()]
        public class PARTFAILEDRECDataTable : DataTable, System.Collections.IEnumerable
        {
            /// <summary>
            /// Each field holds the DataColumn for one column, so the typed accessors avoid a name
            /// lookup; they point at this table's own columns only after InitClass or InitVars has
            /// run.
            /// </summary>
            private DataColumn columnPARTNUMBER;
            private DataColumn columnPARTNAME;
            private DataColumn columnQTY;
            private DataColumn columnPRIMARY;
            private DataColumn columnSECONDARY;
            private DataColumn columnGROUPNUMBER;
            private DataColumn columnGROUPNAME;
            private DataColumn columnPCFSMCS;
            private DataColumn columnPRODUCTINOPERABLE;
            private DataColumn columnCOMMENTS;
            private DataColumn columnPARTFAILED_Id;
            /// <summary>
            /// Backing delegates for the four typed events below; each stays null until a handler
            /// subscribes, which the OnRow overrides test before invoking.
            /// </summary>
            private PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowChangingEvent;
            private PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowChangedEvent;
            private PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowDeletingEvent;
            private PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowDeletedEvent;
            /// <summary>
            /// BeginInit and EndInit bracket InitClass so column and constraint setup is treated as
            /// one initialisation step, with checks deferred until EndInit.
            /// </summary>
            [DebuggerNonUserCode()]
            public PARTFAILEDRECDataTable()
            {
                this.TableName = "PARTFAILEDREC";
                BeginInit();
                InitClass();
                EndInit();
            }
            /// <summary>
            /// Copies table-level settings from an untyped table but creates no columns and binds
            /// no column fields, since neither InitClass nor InitVars runs here; table must belong
            /// to a DataSet, because its DataSet's settings are read.
            /// </summary>
            [DebuggerNonUserCode()]
            internal PARTFAILEDRECDataTable(DataTable table)
            {
                this.TableName = table.TableName;
                // Case sensitivity is copied only when it differs from the data set's, so an equal
                // setting is left to come from the containing data set.
                if ((table.CaseSensitive != table.DataSet.CaseSensitive))
                {
                    this.CaseSensitive = table.CaseSensitive;
                }
                // Locales are compared by their string form, so en-US on both sides counts as
                // equal and is not copied.
                if ((table.Locale.ToString() != table.DataSet.Locale.ToString()))
                {
                    this.Locale = table.Locale;
                }
                if ((table.Namespace != table.DataSet.Namespace))
                {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
            }
            /// <summary>
            /// The base constructor restores columns and rows from the serialized data; InitVars
            /// then points the column fields at those restored columns.
            /// </summary>
            [DebuggerNonUserCode()]
            protected PARTFAILEDRECDataTable(SerializationInfo info, StreamingContext context) : 
                    base(info, context)
            {
                this.InitVars();
            }
            /// <summary>
            /// Each accessor returns the cached column field, which is null if InitVars ran against
            /// a table lacking that column name.
            /// </summary>
            [DebuggerNonUserCode()]
            public DataColumn PARTNUMBERColumn
            {
                get
                {
                    return this.columnPARTNUMBER;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn PARTNAMEColumn
            {
                get
                {
                    return this.columnPARTNAME;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn QTYColumn
            {
                get
                {
                    return this.columnQTY;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn PRIMARYColumn
            {
                get
                {
                    return this.columnPRIMARY;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn SECONDARYColumn
            {
                get
                {
                    return this.columnSECONDARY;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn GROUPNUMBERColumn
            {
                get
                {
                    return this.columnGROUPNUMBER;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn GROUPNAMEColumn
            {
                get
                {
                    return this.columnGROUPNAME;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn PCFSMCSColumn
            {
                get
                {
                    return this.columnPCFSMCS;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn PRODUCTINOPERABLEColumn
            {
                get
                {
                    return this.columnPRODUCTINOPERABLE;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn COMMENTSColumn
            {
                get
                {
                    return this.columnCOMMENTS;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn PARTFAILED_IdColumn
            {
                get
                {
                    return this.columnPARTFAILED_Id;
                }
            }
            
            /// <summary>
            /// Browsable(false) hides this from designer property grids; it simply reports
            /// Rows.Count.
            /// </summary>
            [Browsable(false)]
            [DebuggerNonUserCode()]
            public int Count
            {
                get
                {
                    return this.Rows.Count;
                }
            }
            
            /// <summary>
            /// An index outside 0 to Count minus one throws from Rows; otherwise the row is cast to
            /// the typed row, which NewRowFromBuilder guarantees.
            /// </summary>
            [DebuggerNonUserCode()]
            public PARTFAILEDRECRow this[int index]
            {
                get
                {
                    return ((PARTFAILEDRECRow)(this.Rows[index]));
                }
            }
            
            /// <summary>
            /// Synchronized accessors lock on the table instance, so concurrent subscribe and
            /// unsubscribe calls cannot lose a handler from the delegate chain.
            /// </summary>
            public event PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowChanging
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.PARTFAILEDRECRowChangingEvent += value;
                }
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.PARTFAILEDRECRowChangingEvent -= value;
                }
            }
            
            public event PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowChanged
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.PARTFAILEDRECRowChangedEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.PARTFAILEDRECRowChangedEvent -= value;
                }
            }
            
            public event PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowDeleting
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.PARTFAILEDRECRowDeletingEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.PARTFAILEDRECRowDeletingEvent -= value;
                }
            }
            
            public event PARTFAILEDRECRowChangeEventHandler PARTFAILEDRECRowDeleted
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.PARTFAILEDRECRowDeletedEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.PARTFAILEDRECRowDeletedEvent -= value;
                }
            }
            
            /// <summary>
            /// Adds a row that must already have been created by this table, for example from
            /// NewPARTFAILEDRECRow; adding fires the Changing and Changed notifications with action
            /// Add.
            /// </summary>
            [DebuggerNonUserCode()]
            public void AddPARTFAILEDRECRow(PARTFAILEDRECRow row)
            {
                this.Rows.Add(row);
            }
            
            /// <summary>
            /// Builds, fills and adds a row in one call, copying the key of the given PARTFAILED
            /// row into PARTFAILED_Id; a null parent throws before anything is added.
            /// </summary>
            [DebuggerNonUserCode()]
            public PARTFAILEDRECRow AddPARTFAILEDRECRow(string PARTNUMBER, string PARTNAME, string QTY, string PRIMARY, string SECONDARY, string GROUPNUMBER, string GROUPNAME, string PCFSMCS, string PRODUCTINOPERABLE, string COMMENTS, PARTFAILEDRow parentPARTFAILEDRowByPARTFAILED_PARTFAILEDREC)
            {
                PARTFAILEDRECRow rowPARTFAILEDRECRow = ((PARTFAILEDRECRow)(this.NewRow()));
                // Values must follow the column order set in InitClass; parent[0] is the parent's
                // first column, which PARTFAILED's InitClass adds as PARTFAILED_Id, so a parent
                // with id 2 makes this record's link 2.
                rowPARTFAILEDRECRow.ItemArray = new object[] {
                        PARTNUMBER,
                        PARTNAME,
                        QTY,
                        PRIMARY,
                        SECONDARY,
                        GROUPNUMBER,
                        GROUPNAME,
                        PCFSMCS,
                        PRODUCTINOPERABLE,
                        COMMENTS,
                        parentPARTFAILEDRowByPARTFAILED_PARTFAILEDREC[0]};
                // A null text argument leaves that column at DBNull, which the AllowDBNull false
                // rules reject when the row is added here.
                this.Rows.Add(rowPARTFAILEDRECRow);
                return rowPARTFAILEDRECRow;
            }
            
            /// <summary>
            /// Enumerates the untyped Rows collection, so foreach over the table yields objects
            /// that are PARTFAILEDRECRow instances and need a cast.
            /// </summary>
            [DebuggerNonUserCode()]
            public virtual global::System.Collections.IEnumerator GetEnumerator()
            {
                return this.Rows.GetEnumerator();
            }
            
            /// <summary>
            /// base.Clone builds the copy through CreateInstance, so the cast holds; InitVars then
            /// rebinds the column fields by name to the columns in the copy, so the accessors refer
            /// to the copy's own columns.
            /// </summary>
            [DebuggerNonUserCode()]
            public override DataTable Clone()
            {
                PARTFAILEDRECDataTable cln = ((PARTFAILEDRECDataTable)(base.Clone()));
                cln.InitVars();
                return cln;
            }
            
            /// <summary>
            /// Returning the typed table here is what lets Clone and Copy produce this class rather
            /// than a plain DataTable.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override DataTable CreateInstance()
            {
                return new PARTFAILEDRECDataTable();
            }

            /// <summary>
            /// Name lookups must match the names used in InitClass exactly; a renamed column would
            /// leave its field null.
            /// </summary>
            [DebuggerNonUserCode()]
            internal void InitVars()
            {
                this.columnPARTNUMBER = base.Columns["PARTNUMBER"];
                this.columnPARTNAME = base.Columns["PARTNAME"];
                this.columnQTY = base.Columns["QTY"];
                this.columnPRIMARY = base.Columns["PRIMARY"];
                this.columnSECONDARY = base.Columns["SECONDARY"];
                this.columnGROUPNUMBER = base.Columns["GROUPNUMBER"];
                this.columnGROUPNAME = base.Columns["GROUPNAME"];
                this.columnPCFSMCS = base.Columns["PCFSMCS"];
                this.columnPRODUCTINOPERABLE = base.Columns["PRODUCTINOPERABLE"];
                this.columnCOMMENTS = base.Columns["COMMENTS"];
                this.columnPARTFAILED_Id = base.Columns["PARTFAILED_Id"];
            }
            
            /// <summary>
            /// Adds ten text columns as elements followed by the hidden integer link, an order that
            /// the value-taking AddPARTFAILEDRECRow overload depends on.
            /// </summary>
            [DebuggerNonUserCode()]
            private void InitClass()
            {
                this.columnPARTNUMBER = new DataColumn("PARTNUMBER", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPARTNUMBER);
                this.columnPARTNAME = new DataColumn("PARTNAME", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPARTNAME);
                this.columnQTY = new DataColumn("QTY", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnQTY);
                this.columnPRIMARY = new DataColumn("PRIMARY", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPRIMARY);
                this.columnSECONDARY = new DataColumn("SECONDARY", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnSECONDARY);
                this.columnGROUPNUMBER = new DataColumn("GROUPNUMBER", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnGROUPNUMBER);
                this.columnGROUPNAME = new DataColumn("GROUPNAME", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnGROUPNAME);
                this.columnPCFSMCS = new DataColumn("PCFSMCS", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPCFSMCS);
                this.columnPRODUCTINOPERABLE = new DataColumn("PRODUCTINOPERABLE", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnPRODUCTINOPERABLE);
                this.columnCOMMENTS = new DataColumn("COMMENTS", typeof(string), null, MappingType.Element);
                base.Columns.Add(this.columnCOMMENTS);
                // Unlike the ten text columns, this link allows DBNull, so a record can be added
                // without a parent id.
                this.columnPARTFAILED_Id = new DataColumn("PARTFAILED_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnPARTFAILED_Id);
                // Every text column rejects DBNull, so each row needs a value for all ten before
                // it can be added; an empty string is accepted.
                this.columnPARTNUMBER.AllowDBNull = false;
                this.columnPARTNAME.AllowDBNull = false;
                this.columnQTY.AllowDBNull = false;
                this.columnPRIMARY.AllowDBNull = false;
                this.columnSECONDARY.AllowDBNull = false;
                this.columnGROUPNUMBER.AllowDBNull = false;
                this.columnGROUPNAME.AllowDBNull = false;
                this.columnPCFSMCS.AllowDBNull = false;
                this.columnPRODUCTINOPERABLE.AllowDBNull = false;
                this.columnCOMMENTS.AllowDBNull = false;
            }
            
            /// <summary>
            /// The returned row is detached: it belongs to this table but is not in Rows until
            /// AddPARTFAILEDRECRow is called with it.
            /// </summary>
            [DebuggerNonUserCode()]
            public PARTFAILEDRECRow NewPARTFAILEDRECRow()
            {
                return ((PARTFAILEDRECRow)(this.NewRow()));
            }
            
            /// <summary>
            /// Ensures rows created by NewRow, Load or XML reading are PARTFAILEDRECRow instances.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new PARTFAILEDRECRow(builder);
            }
            
            [DebuggerNonUserCode()]
            protected override global::System.Type GetRowType()
            {
                return typeof(PARTFAILEDRECRow);
            }
            
            /// <summary>
            /// The base event fires first; the typed event carries the same row and action, such as
            /// Add or Change.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                if ((this.PARTFAILEDRECRowChangedEvent != null))
                {
                    this.PARTFAILEDRECRowChangedEvent(this, new PARTFAILEDRECRowChangeEvent(((PARTFAILEDRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// A handler that throws here stops the pending change from being applied.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanging(DataRowChangeEventArgs e)
            {
                base.OnRowChanging(e);
                if ((this.PARTFAILEDRECRowChangingEvent != null))
                {
                    this.PARTFAILEDRECRowChangingEvent(this, new PARTFAILEDRECRowChangeEvent(((PARTFAILEDRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Raised after the row is marked Deleted.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowDeleted(DataRowChangeEventArgs e)
            {
                base.OnRowDeleted(e);
                if ((this.PARTFAILEDRECRowDeletedEvent != null))
                {
                    this.PARTFAILEDRECRowDeletedEvent(this, new PARTFAILEDRECRowChangeEvent(((PARTFAILEDRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Raised before the row is marked Deleted, while its current values are still
            /// readable.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowDeleting(DataRowChangeEventArgs e)
            {
                base.OnRowDeleting(e);
                if ((this.PARTFAILEDRECRowDeletingEvent != null))
                {
                    this.PARTFAILEDRECRowDeletingEvent(this, new PARTFAILEDRECRowChangeEvent(((PARTFAILEDRECRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Removes the row from the collection instead of marking it Deleted.
            /// </summary>
            [DebuggerNonUserCode()]
            public void RemovePARTFAILEDRECRow(PARTFAILEDRECRow row)
            {
                this.Rows.Remove(row);
            }
            
            /// <summary>
            /// Same schema shape as the PARTFAILED table's; only the fixed tableTypeName value
            /// differs.
            /// </summary>
            [DebuggerNonUserCode()]
            public static global::System.Xml.Schema.XmlSchemaComplexType GetTypedTableSchema(global::System.Xml.Schema.XmlSchemaSet xs)
            {
                global::System.Xml.Schema.XmlSchemaComplexType type = new global::System.Xml.Schema.XmlSchemaComplexType();
                global::System.Xml.Schema.XmlSchemaSequence sequence = new global::System.Xml.Schema.XmlSchemaSequence();
                NewDataSet ds = new NewDataSet();
                xs.Add(ds.GetSchemaSerializable());
                global::System.Xml.Schema.XmlSchemaAny any1 = new global::System.Xml.Schema.XmlSchemaAny();
                any1.Namespace = "http://www.w3.org/2001/XMLSchema";
                any1.MinOccurs = new decimal(0);
                any1.MaxOccurs = decimal.MaxValue;
                any1.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any1);
                global::System.Xml.Schema.XmlSchemaAny any2 = new global::System.Xml.Schema.XmlSchemaAny();
                any2.Namespace = "urn:schemas-microsoft-com:xml-diffgram-v1";
                any2.MinOccurs = new decimal(1);
                any2.ProcessContents = global::System.Xml.Schema.XmlSchemaContentProcessing.Lax;
                sequence.Items.Add(any2);
                global::System.Xml.Schema.XmlSchemaAttribute attribute1 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute1.Name = "namespace";
                attribute1.FixedValue = ds.Namespace;
                type.Attributes.Add(attribute1);
                global::System.Xml.Schema.XmlSchemaAttribute attribute2 = new global::System.Xml.Schema.XmlSchemaAttribute();
                attribute2.Name = "tableTypeName";
                // This value tells readers which typed table class the XML belongs to.
                attribute2.FixedValue = "PARTFAILEDRECDataTable";
                type.Attributes.Add(attribute2);
                type.Particle = sequence;
                return type;
            }
        }

        /// <summary>
        ///Represents the strongly named DataTable class.
        ///</summary>
        [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Data.Design.TypedDataSetGenerator", "2.0.0.0")]
        [global::System.Serializable()]
        [global::System.Xml.Serialization.XmlSchemaProviderAttribute("GetTypedTableSchema")]
        public partial class LABORDETAILSDataTable : DataTable, System.Collections.IEnumerable
        {
            /// <summary>
            /// Cached column fields for the auto-numbered id and the hidden SEGMENT_Id link,
            /// followed by the backing delegates for the typed row events.
            /// </summary>
            private DataColumn columnLABORDETAILS_Id;
            private DataColumn columnSEGMENT_Id;
            private LABORDETAILSRowChangeEventHandler LABORDETAILSRowChangingEvent;
            private LABORDETAILSRowChangeEventHandler LABORDETAILSRowChangedEvent;
            private LABORDETAILSRowChangeEventHandler LABORDETAILSRowDeletingEvent;
            private LABORDETAILSRowChangeEventHandler LABORDETAILSRowDeletedEvent;
            /// <summary>
            /// Sets the table name that appears in XML and in the data set, then builds the columns
            /// inside an init bracket.
            /// </summary>
            [DebuggerNonUserCode()]
            public LABORDETAILSDataTable()
            {
                this.TableName = "LABORDETAILS";
                BeginInit();
                InitClass();
                EndInit();
            }
            /// <summary>
            /// Copies only settings that differ from the source's data set; no columns are created
            /// here, and the source must be in a DataSet.
            /// </summary>
            [DebuggerNonUserCode()]
            internal LABORDETAILSDataTable(DataTable table)
            {
                this.TableName = table.TableName;
                if ((table.CaseSensitive != table.DataSet.CaseSensitive))
                {
                    this.CaseSensitive = table.CaseSensitive;
                }
                if ((table.Locale.ToString() != table.DataSet.Locale.ToString()))
                {
                    this.Locale = table.Locale;
                }
                if ((table.Namespace != table.DataSet.Namespace))
                {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
            }
            /// <summary>
            /// Restores the serialized columns through the base, then binds the two column fields
            /// by name.
            /// </summary>
            [DebuggerNonUserCode()]
            protected LABORDETAILSDataTable(SerializationInfo info, StreamingContext context) : 
                    base(info, context)
            {
                this.InitVars();
            }
            [DebuggerNonUserCode()]
            public DataColumn LABORDETAILS_IdColumn
            {
                get
                {
                    return this.columnLABORDETAILS_Id;
                }
            }
            [DebuggerNonUserCode()]
            public DataColumn SEGMENT_IdColumn
            {
                get
                {
                    return this.columnSEGMENT_Id;
                }
            }

            /// <summary>
            /// Same as Rows.Count, hidden from designers.
            /// </summary>
            [Browsable(false)]
            [DebuggerNonUserCode()]
            public int Count
            {
                get
                {
                    return this.Rows.Count;
                }
            }
            
            /// <summary>
            /// Throws for an index outside the row range; otherwise returns the row cast to
            /// LABORDETAILSRow.
            /// </summary>
            [DebuggerNonUserCode()]
            public LABORDETAILSRow this[int index]
            {
                get
                {
                    return ((LABORDETAILSRow)(this.Rows[index]));
                }
            }
            
            /// <summary>
            /// Each add and remove locks on the table instance, so handler lists change one at a
            /// time.
            /// </summary>
            public event LABORDETAILSRowChangeEventHandler LABORDETAILSRowChanging
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.LABORDETAILSRowChangingEvent += value;
                }
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.LABORDETAILSRowChangingEvent -= value;
                }
            }
            
            public event LABORDETAILSRowChangeEventHandler LABORDETAILSRowChanged
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.LABORDETAILSRowChangedEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.LABORDETAILSRowChangedEvent -= value;
                }
            }
            
            public event LABORDETAILSRowChangeEventHandler LABORDETAILSRowDeleting
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.LABORDETAILSRowDeletingEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.LABORDETAILSRowDeletingEvent -= value;
                }
            }
            
            public event LABORDETAILSRowChangeEventHandler LABORDETAILSRowDeleted
            {
                [MethodImpl(MethodImplOptions.Synchronized)]
                add
                {
                    this.LABORDETAILSRowDeletedEvent += value;
                } 
                [MethodImpl(MethodImplOptions.Synchronized)]
                remove
                {
                    this.LABORDETAILSRowDeletedEvent -= value;
                }
            }
            
            /// <summary>
            /// The row must come from this table's NewLABORDETAILSRow and not yet be in another
            /// table.
            /// </summary>
            [DebuggerNonUserCode()]
            public void AddLABORDETAILSRow(LABORDETAILSRow row)
            {
                this.Rows.Add(row);
            }
            
            /// <summary>
            /// Creates and adds a row linked to the given SEGMENT row; a null parent throws before
            /// anything is added.
            /// </summary>
            [DebuggerNonUserCode()]
            public LABORDETAILSRow AddLABORDETAILSRow(SEGMENTRow parentSEGMENTRowBySEGMENT_LABORDETAILS)
            {
                LABORDETAILSRow rowLABORDETAILSRow = ((LABORDETAILSRow)(this.NewRow()));
                // The null in the first slot leaves LABORDETAILS_Id to auto-numbering, so with
                // seed 0 the first row gets 0; the second slot copies the parent's column at
                // ordinal 1 into SEGMENT_Id.
                rowLABORDETAILSRow.ItemArray = new object[] {
                        null,
                        parentSEGMENTRowBySEGMENT_LABORDETAILS[1]};
                this.Rows.Add(rowLABORDETAILSRow);
                return rowLABORDETAILSRow;
            }
            
            /// <summary>
            /// Yields the rows as objects from the untyped collection; each one is a
            /// LABORDETAILSRow.
            /// </summary>
            [DebuggerNonUserCode()]
            public virtual global::System.Collections.IEnumerator GetEnumerator()
            {
                return this.Rows.GetEnumerator();
            }
            
            /// <summary>
            /// Rebinds the column fields by name to the columns in the clone after base.Clone
            /// builds it through CreateInstance.
            /// </summary>
            [DebuggerNonUserCode()]
            public override DataTable Clone()
            {
                LABORDETAILSDataTable cln = ((LABORDETAILSDataTable)(base.Clone()));
                cln.InitVars();
                return cln;
            }
            
            /// <summary>
            /// Lets Clone and Copy create this typed table instead of a plain DataTable.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override DataTable CreateInstance()
            {
                return new LABORDETAILSDataTable();
            }

            /// <summary>
            /// Looks both columns up by name; a missing name leaves its field null.
            /// </summary>
            [DebuggerNonUserCode()]
            internal void InitVars()
            {
                this.columnLABORDETAILS_Id = base.Columns["LABORDETAILS_Id"];
                this.columnSEGMENT_Id = base.Columns["SEGMENT_Id"];
            }
            
            /// <summary>
            /// Both columns are hidden integers; the id carries the primary key and auto-numbering,
            /// while SEGMENT_Id has no null or uniqueness rule.
            /// </summary>
            [DebuggerNonUserCode()]
            private void InitClass()
            {
                this.columnLABORDETAILS_Id = new DataColumn("LABORDETAILS_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnLABORDETAILS_Id);
                this.columnSEGMENT_Id = new DataColumn("SEGMENT_Id", typeof(int), null, MappingType.Hidden);
                base.Columns.Add(this.columnSEGMENT_Id);
                // The true argument makes LABORDETAILS_Id the primary key, so adding a second row
                // with an existing id throws a ConstraintException.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] {
                                this.columnLABORDETAILS_Id}, true));
                // Auto-numbering starts at seed 0 with step 1, giving ids 0, 1, 2 to rows added
                // with a null id.
                this.columnLABORDETAILS_Id.AutoIncrement = true;
                this.columnLABORDETAILS_Id.AllowDBNull = false;
                this.columnLABORDETAILS_Id.Unique = true;
            }
            
            /// <summary>
            /// Returns a detached typed row that only joins the table once it is passed to
            /// AddLABORDETAILSRow.
            /// </summary>
            [DebuggerNonUserCode()]
            public LABORDETAILSRow NewLABORDETAILSRow()
            {
                return ((LABORDETAILSRow)(this.NewRow()));
            }
            
            /// <summary>
            /// Called by DataTable for every new row, which is why the casts in this class hold.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new LABORDETAILSRow(builder);
            }
            
            [DebuggerNonUserCode()]
            protected override global::System.Type GetRowType()
            {
                return typeof(LABORDETAILSRow);
            }
            
            /// <summary>
            /// The base notification runs first; then the typed event, when it has subscribers,
            /// gets the row cast to LABORDETAILSRow with the same action.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanged(DataRowChangeEventArgs e)
            {
                base.OnRowChanged(e);
                if ((this.LABORDETAILSRowChangedEvent != null))
                {
                    this.LABORDETAILSRowChangedEvent(this, new LABORDETAILSRowChangeEvent(((LABORDETAILSRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// A subscriber that throws here stops the pending change.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowChanging(DataRowChangeEventArgs e)
            {
                base.OnRowChanging(e);
                if ((this.LABORDETAILSRowChangingEvent != null))
                {
                    this.LABORDETAILSRowChangingEvent(this, new LABORDETAILSRowChangeEvent(((LABORDETAILSRow)(e.Row)), e.Action));
                }
            }
            
            /// <summary>
            /// Raised after the row has been marked Deleted.
            /// </summary>
            [DebuggerNonUserCode()]
            protected override void OnRowDeleted(DataRowChangeEventArgs e)
            {
                base.OnRowDeleted(e);
                if ((this.LABORDETAILSRowDeletedEvent != null))
                {
                    this.LABORDETAILSRowDeletedEvent(this, new LABORDETAILSRowChangeEvent(((LABORDETAILSRow)(e.Row)), e.Action));
                }
            }
        }
    }
}
#pragma warning restore 1591
