/*
 * Keeps orders and their detail lines in memory as a DataSet with two typed tables, "Orders" and
 * "OrderDetails". A foreign key and a relation, both named "OrdersOrderDetails", link Orders.Id to
 * OrderDetails.OrderId. A new set builds this schema in InitClass. A set rebuilt from serialized
 * data or XML first loads into a plain DataSet, wraps each known table in a typed table, merges
 * everything in, then calls InitVars to rebind the cached table, column and relation fields by
 * name. Typed rows read their columns through these cached fields, and each table turns the
 * DataTable row events into typed events.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Runtime.Serialization;
using System.Xml;
using System.Xml.Schema;

namespace SeltaVia {
    /// <summary>
    /// Exposes the two tables through OrdersBase and OrderDetailsBase. The fields below are caches
    /// that InitVars refreshes by name from Tables and Relations.
    /// </summary>
    [Serializable()]
    [DebuggerStepThrough()]
    [DesignerCategory("code")]
    [ToolboxItem(true)]
    public class OrderSetBase : System.Data.DataSet {

        /// <summary>
        /// Points at the "Orders" table in Tables. SchemaChanged reruns InitVars on removal, so
        /// this becomes null after that table is removed.
        /// </summary>
        protected OrdersBaseDataTable tableOrdersBase;

        protected OrderDetailsBaseDataTable tableOrderDetailsBase;

        /// <summary>
        /// Looked up by name in InitVars, so it is null when a loaded schema has no relation with
        /// that name.
        /// </summary>
        protected DataRelation relationOrdersOrderDetails;

        /// <summary>
        /// Builds the default schema, then subscribes to Tables and Relations changes so that
        /// removals rebind the cached fields.
        /// </summary>
        public OrderSetBase() {
            this.InitClass();
            // Subscribing after InitClass means the Tables.Add and Relations.Add calls made while
            // building the schema never reach SchemaChanged.
            CollectionChangeEventHandler schemaChangedHandler = new CollectionChangeEventHandler(this.SchemaChanged);
            this.Tables.CollectionChanged += schemaChangedHandler;
            this.Relations.CollectionChanged += schemaChangedHandler;
        }

        /// <summary>
        /// Rebuilds the set from a serialization payload. The schema string stored under
        /// "XmlSchema" decides the tables, and GetSerializationData then loads the data into them.
        /// </summary>
        protected OrderSetBase(SerializationInfo info, StreamingContext context) {
            string strSchema = (string)info.GetValue("XmlSchema", typeof(string));
            // With no schema string the default schema from InitClass is used, the same as in the
            // public constructor.
            if (strSchema != null) {
                DataSet ds = new DataSet();
                XmlTextReader schemaReader = new XmlTextReader(new StringReader(strSchema));
                // While the schema text is read, DTDs are rejected and no external references are
                // resolved.
                schemaReader.DtdProcessing = DtdProcessing.Prohibit;
                schemaReader.XmlResolver = null;
                ds.ReadXmlSchema(schemaReader);
                // Only the two known table names get typed wrappers. The wrappers start with no
                // columns, and the Merge below supplies their columns, constraints, relations and
                // any other tables.
                if (ds.Tables["Orders"] != null) {
                    this.Tables.Add(this.CreateOrdersBaseDataTable(ds.Tables["Orders"]));
                }
                if (ds.Tables["OrderDetails"] != null) {
                    this.Tables.Add(this.CreateOrderDetailsBaseDataTable(ds.Tables["OrderDetails"]));
                }
                // On this path the set-level settings come from the loaded schema, because
                // InitClass and its defaults are never run here.
                this.DataSetName = ds.DataSetName;
                this.Prefix = ds.Prefix;
                this.Namespace = ds.Namespace;
                this.Locale = ds.Locale;
                this.CaseSensitive = ds.CaseSensitive;
                this.EnforceConstraints = ds.EnforceConstraints;
                // MissingSchemaAction.Add lets the merge add the columns the typed wrappers still
                // lack.
                this.Merge(ds, false, MissingSchemaAction.Add);
                // Without this call, OrdersBase, OrderDetailsBase and every column property would
                // stay null on this path.
                this.InitVars();
            } else {
                this.InitClass();
            }
            this.GetSerializationData(info, context);
            CollectionChangeEventHandler schemaChangedHandler = new CollectionChangeEventHandler(this.SchemaChanged);
            this.Tables.CollectionChanged += schemaChangedHandler;
            this.Relations.CollectionChanged += schemaChangedHandler;
        }

        /// <summary>
        /// Returns the cached field rather than doing a fresh lookup, so it reflects the last
        /// InitVars run. It is null if the loaded schema had no "Orders" table.
        /// </summary>
        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public virtual OrdersBaseDataTable OrdersBase {
            get {
                return this.tableOrdersBase;
            }
        }

        [Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public virtual OrderDetailsBaseDataTable OrderDetailsBase {
            get {
                return this.tableOrderDetailsBase;
            }
        }

        /// <summary>
        /// InitVars rebinds the copy's fields to the tables that base.Clone placed in its Tables
        /// collection.
        /// </summary>
        public override DataSet Clone() {
            OrderSetBase cln = (OrderSetBase)base.Clone();
            cln.InitVars();
            return cln;
        }

        /// <summary>
        /// Returning false makes design-time serialization skip the Tables collection, since
        /// InitClass rebuilds the schema.
        /// </summary>
        protected override bool ShouldSerializeTables() {
            return false;
        }

        protected override bool ShouldSerializeRelations() {
            return false;
        }

        /// <summary>
        /// Replaces both schema and content from XML. Reset drops the current tables and relations,
        /// and the XML is read into a plain DataSet. Typed wrappers are then made for "Orders" and
        /// "OrderDetails", and Merge copies the schema and rows into them.
        /// </summary>
        protected override void ReadXmlSerializable(XmlReader reader) {
            // Without Reset, the tables built by InitClass would still be in Tables, and adding
            // wrappers with the same names would throw a duplicate-name error.
            this.Reset();
            DataSet ds = new DataSet();
            ds.ReadXml(reader);
            if (ds.Tables["Orders"] != null) {
                this.Tables.Add(this.CreateOrdersBaseDataTable(ds.Tables["Orders"]));
            }
            if (ds.Tables["OrderDetails"] != null) {
                this.Tables.Add(this.CreateOrderDetailsBaseDataTable(ds.Tables["OrderDetails"]));
            }
            this.DataSetName = ds.DataSetName;
            this.Prefix = ds.Prefix;
            this.Namespace = ds.Namespace;
            this.Locale = ds.Locale;
            this.CaseSensitive = ds.CaseSensitive;
            this.EnforceConstraints = ds.EnforceConstraints;
            // Brings in the columns, constraints, relations and rows from the read. Tables other
            // than the two known ones arrive as plain DataTables.
            this.Merge(ds, false, MissingSchemaAction.Add);
            this.InitVars();
        }

        /// <summary>
        /// Writes the set's schema to a memory stream and reads it back as an XmlSchema object.
        /// </summary>
        protected override XmlSchema GetSchemaSerializable() {
            MemoryStream stream = new MemoryStream();
            this.WriteXmlSchema(new XmlTextWriter(stream, null));
            // The stream must be rewound because the writer leaves the position at the end, where
            // reading would find no schema.
            stream.Position = 0;
            return XmlSchema.Read(new XmlTextReader(stream), null);
        }

        /// <summary>
        /// Rebinds the cached fields by name, and for each table present also rebinds its column
        /// fields. A table under either name must be of the typed class, or the cast throws
        /// InvalidCastException.
        /// </summary>
        internal void InitVars() {
            this.tableOrdersBase = (OrdersBaseDataTable)this.Tables["Orders"];
            if (this.tableOrdersBase != null) {
                this.tableOrdersBase.InitVars();
            }
            this.tableOrderDetailsBase = (OrderDetailsBaseDataTable)this.Tables["OrderDetails"];
            if (this.tableOrderDetailsBase != null) {
                this.tableOrderDetailsBase.InitVars();
            }
            this.relationOrdersOrderDetails = this.Relations["OrdersOrderDetails"];
        }

        /// <summary>
        /// Builds the default schema in a fixed order: set settings, then both tables, then the
        /// foreign key and relation. The tables must exist first because the constraint and
        /// relation reference their columns.
        /// </summary>
        protected virtual void InitClass() {
            this.DataSetName = "OrderSetBase";
            this.Prefix = "";
            this.Namespace = "http://tempuri.org/OrderSetBase.xsd";
            this.Locale = new CultureInfo("en-US");
            this.CaseSensitive = false;
            this.EnforceConstraints = true;
            this.tableOrdersBase = this.CreateOrdersBaseDataTable();
            this.Tables.Add(this.tableOrdersBase);
            this.tableOrderDetailsBase = this.CreateOrderDetailsBaseDataTable();
            this.Tables.Add(this.tableOrderDetailsBase);
            // The key is added to the child table. With EnforceConstraints on, adding a detail
            // requires an order with a matching Id.
            ForeignKeyConstraint fkc = new ForeignKeyConstraint("OrdersOrderDetails",
                new DataColumn[] { this.tableOrdersBase.IdColumn },
                new DataColumn[] { this.tableOrderDetailsBase.OrderIdColumn });
            this.tableOrderDetailsBase.Constraints.Add(fkc);
            // AcceptRejectRule.None stops AcceptChanges and RejectChanges on an order from
            // cascading to its details. The Cascade rules make deleting an order delete its
            // details, and make changing an order's Id rewrite their OrderId: if order -1 becomes
            // 17, its details move from OrderId -1 to 17.
            fkc.AcceptRejectRule = AcceptRejectRule.None;
            fkc.DeleteRule = Rule.Cascade;
            fkc.UpdateRule = Rule.Cascade;
            // The final false stops the relation from creating constraints of its own, since the
            // foreign key above already covers these columns. The relation serves navigation
            // through GetChildRows and GetParentRow.
            this.relationOrdersOrderDetails = new DataRelation("OrdersOrderDetails",
                new DataColumn[] { this.tableOrdersBase.IdColumn },
                new DataColumn[] { this.tableOrderDetailsBase.OrderIdColumn }, false);
            this.Relations.Add(this.relationOrdersOrderDetails);
        }

        /// <summary>
        /// Design-time serialization also skips the two typed table properties.
        /// </summary>
        protected virtual bool ShouldSerializeOrdersBase() {
            return false;
        }

        protected virtual bool ShouldSerializeOrderDetailsBase() {
            return false;
        }

        /// <summary>
        /// Only removals rebind. A removed table's field then becomes null instead of pointing at a
        /// detached table. A table added later under a known name is not cached until InitVars
        /// runs.
        /// </summary>
        protected virtual void SchemaChanged(object sender, CollectionChangeEventArgs e) {
            if (e.Action == CollectionChangeAction.Remove) {
                this.InitVars();
            }
        }

        /// <summary>
        /// These overridable factories are used by InitClass (parameterless) and by the
        /// serialization constructor and ReadXmlSerializable (table-copying overloads).
        /// </summary>
        protected virtual OrdersBaseDataTable CreateOrdersBaseDataTable() {
            return new OrdersBaseDataTable();
        }

        protected virtual OrdersBaseDataTable CreateOrdersBaseDataTable(DataTable table) {
            return new OrdersBaseDataTable(table);
        }

        protected virtual OrderDetailsBaseDataTable CreateOrderDetailsBaseDataTable() {
            return new OrderDetailsBaseDataTable();
        }

        protected virtual OrderDetailsBaseDataTable CreateOrderDetailsBaseDataTable(DataTable table) {
            return new OrderDetailsBaseDataTable(table);
        }

        /// <summary>
        /// Typed "Orders" table with a negative auto-increment Id key and typed row events.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrdersBaseDataTable : DataTable, IEnumerable {

            protected DataColumn columnId;

            protected DataColumn columnCustomer;

            protected DataColumn columnOrderDate;

            protected DataColumn columnTimestamp;

            /// <summary>
            /// Raised by the OnRow overrides below, after the base event, with the row cast to
            /// OrderBase.
            /// </summary>
            public event OrderBaseChangeEventHandler OrderBaseChanging;

            public event OrderBaseChangeEventHandler OrderBaseDeleted;

            public event OrderBaseChangeEventHandler OrderBaseDeleting;

            public event OrderBaseChangeEventHandler OrderBaseChanged;

            /// <summary>
            /// Creates an "Orders" table with its columns built by InitClass.
            /// </summary>
            public OrdersBaseDataTable() : base("Orders") {
                this.InitClass();
            }

            /// <summary>
            /// Copies a loaded table's settings but not its columns; Merge adds the columns later
            /// and InitVars binds them. table.DataSet must be non-null because it is read for the
            /// comparisons. Casing, locale and namespace are copied only when they differ from the
            /// set's values, so otherwise the table keeps following the set.
            /// </summary>
            public OrdersBaseDataTable(DataTable table) : base(table.TableName) {
                if (table.CaseSensitive != table.DataSet.CaseSensitive) {
                    this.CaseSensitive = table.CaseSensitive;
                }
                if (table.Locale.ToString() != table.DataSet.Locale.ToString()) {
                    this.Locale = table.Locale;
                }
                if (table.Namespace != table.DataSet.Namespace) {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
                this.DisplayExpression = table.DisplayExpression;
            }

            [Browsable(false)]
            public virtual int Count {
                get {
                    return this.Rows.Count;
                }
            }

            public virtual DataColumn IdColumn {
                get {
                    return this.columnId;
                }
            }

            public virtual DataColumn CustomerColumn {
                get {
                    return this.columnCustomer;
                }
            }

            public virtual DataColumn OrderDateColumn {
                get {
                    return this.columnOrderDate;
                }
            }

            public virtual DataColumn TimestampColumn {
                get {
                    return this.columnTimestamp;
                }
            }

            /// <summary>
            /// Positional access. An index outside 0 to Count - 1 throws IndexOutOfRangeException.
            /// </summary>
            public virtual OrderBase this[int index] {
                get {
                    return (OrderBase)this.Rows[index];
                }
            }

            public virtual void AddOrderBase(OrderBase row) {
                this.Rows.Add(row);
            }

            /// <summary>
            /// Values follow the column order from InitClass. The null for Id lets auto-increment
            /// fill it: on an empty table the first call gets -1 and the next -2. Timestamp is
            /// accepted even though its column is read-only, because the row is still detached when
            /// ItemArray is set.
            /// </summary>
            public virtual OrderBase AddOrderBase(string Customer, DateTime OrderDate, byte[] Timestamp) {
                OrderBase rowOrderBase = (OrderBase)this.NewRow();
                rowOrderBase.ItemArray = new object[] {
                        null,
                        Customer,
                        OrderDate,
                        Timestamp};
                this.Rows.Add(rowOrderBase);
                return rowOrderBase;
            }

            /// <summary>
            /// Rows.Find uses the primary key set by the UniqueConstraint in InitClass, and returns
            /// null when no row has the Id.
            /// </summary>
            public virtual OrderBase FindById(int Id) {
                return (OrderBase)this.Rows.Find(new object[] { Id });
            }

            public virtual IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }

            /// <summary>
            /// base.Clone builds the copy through CreateInstance and then copies the columns, so
            /// InitVars must rebind the copy's column fields.
            /// </summary>
            public override DataTable Clone() {
                OrdersBaseDataTable cln = (OrdersBaseDataTable)base.Clone();
                cln.InitVars();
                return cln;
            }

            /// <summary>
            /// Makes the base Clone and Copy produce this typed class instead of a plain DataTable.
            /// </summary>
            protected override DataTable CreateInstance() {
                return new OrdersBaseDataTable();
            }

            /// <summary>
            /// A missing column leaves its field null, and any row property that reads through that
            /// field then fails.
            /// </summary>
            internal void InitVars() {
                this.columnId = this.Columns["Id"];
                this.columnCustomer = this.Columns["Customer"];
                this.columnOrderDate = this.Columns["OrderDate"];
                this.columnTimestamp = this.Columns["Timestamp"];
            }

            /// <summary>
            /// This column order fixes the ItemArray positions used by AddOrderBase: Id 0, Customer
            /// 1, OrderDate 2, Timestamp 3.
            /// </summary>
            protected virtual void InitClass() {
                this.columnId = new DataColumn("Id", typeof(int), null, MappingType.Element);
                this.Columns.Add(this.columnId);
                this.columnCustomer = new DataColumn("Customer", typeof(string), null, MappingType.Element);
                this.Columns.Add(this.columnCustomer);
                this.columnOrderDate = new DataColumn("OrderDate", typeof(DateTime), null, MappingType.Element);
                this.Columns.Add(this.columnOrderDate);
                this.columnTimestamp = new DataColumn("Timestamp", typeof(byte[]), null, MappingType.Element);
                this.Columns.Add(this.columnTimestamp);
                // The true argument makes Id the primary key, which FindById depends on.
                this.Constraints.Add(new UniqueConstraint("OrderSetBaseKey2", new DataColumn[] { this.columnId }, true));
                this.columnId.AutoIncrement = true;
                // Ids created here count down from -1: -1, -2, -3 and so on.
                this.columnId.AutoIncrementSeed = -1;
                this.columnId.AutoIncrementStep = -1;
                this.columnId.AllowDBNull = false;
                // A read-only column can still be filled on a detached row, but writing it on a
                // row already in the table throws ReadOnlyException.
                this.columnId.ReadOnly = true;
                this.columnId.Unique = true;
                this.columnCustomer.AllowDBNull = false;
                this.columnOrderDate.AllowDBNull = false;
                // Timestamp allows DBNull, which the OrderBase getter handles separately.
                this.columnTimestamp.ReadOnly = true;
            }

            /// <summary>
            /// The returned row is detached; it joins the table only through AddOrderBase or
            /// Rows.Add.
            /// </summary>
            public virtual OrderBase NewOrderBase() {
                return (OrderBase)this.NewRow();
            }

            /// <summary>
            /// Every row this table creates is an OrderBase, which the casts in the indexer, the
            /// finder and the events rely on.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new OrderBase(builder);
            }

            /// <summary>
            /// Arrays the base class builds for this table, for example from Select, are then
            /// created as OrderBase[] and can be cast directly.
            /// </summary>
            protected override Type GetRowType() {
                return typeof(OrderBase);
            }

            /// <summary>
            /// The base handler runs first, so plain RowChanged subscribers see the change before
            /// the typed event. The typed event is raised only when it has subscribers.
            /// </summary>
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if (this.OrderBaseChanged != null) {
                    this.OrderBaseChanged(this, new OrderBaseChangeEvent((OrderBase)e.Row, e.Action));
                }
            }

            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if (this.OrderBaseChanging != null) {
                    this.OrderBaseChanging(this, new OrderBaseChangeEvent((OrderBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// By now the row is Deleted, so reading its current values from the event row throws
            /// DeletedRowInaccessibleException.
            /// </summary>
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if (this.OrderBaseDeleted != null) {
                    this.OrderBaseDeleted(this, new OrderBaseChangeEvent((OrderBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// Runs before the row is marked deleted; an exception from a handler stops the delete.
            /// </summary>
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if (this.OrderBaseDeleting != null) {
                    this.OrderBaseDeleting(this, new OrderBaseChangeEvent((OrderBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// Rows.Remove acts as Delete followed by AcceptChanges on the row, so no pending
            /// delete remains for it.
            /// </summary>
            public virtual void RemoveOrderBase(OrderBase row) {
                this.Rows.Remove(row);
            }
        }

        /// <summary>
        /// Typed order row whose properties read and write through the columns cached on its table.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrderBase : DataRow {

            /// <summary>
            /// Set once, at construction. Columns are still fetched from the table's fields on each
            /// access, so a later InitVars on the table takes effect.
            /// </summary>
            private OrdersBaseDataTable tableOrdersBase;

            public OrderBase(DataRowBuilder rb) : base(rb) {
                this.tableOrdersBase = (OrdersBaseDataTable)this.Table;
            }

            /// <summary>
            /// Id is read-only, so this setter throws ReadOnlyException once the row is in the
            /// table.
            /// </summary>
            public virtual int Id {
                get {
                    return (int)this[this.tableOrdersBase.IdColumn];
                }
                set {
                    this[this.tableOrdersBase.IdColumn] = value;
                }
            }

            /// <summary>
            /// On a fresh row from NewOrderBase the value is still DBNull, and the cast throws
            /// InvalidCastException. Only Timestamp wraps that case.
            /// </summary>
            public virtual string Customer {
                get {
                    return (string)this[this.tableOrdersBase.CustomerColumn];
                }
                set {
                    this[this.tableOrdersBase.CustomerColumn] = value;
                }
            }

            public virtual DateTime OrderDate {
                get {
                    return (DateTime)this[this.tableOrdersBase.OrderDateColumn];
                }
                set {
                    this[this.tableOrdersBase.OrderDateColumn] = value;
                }
            }

            /// <summary>
            /// A DBNull value makes the cast throw InvalidCastException, which is rethrown as
            /// StrongTypingException. Call IsTimestampNull first to avoid it.
            /// </summary>
            public virtual byte[] Timestamp {
                get {
                    try {
                        return (byte[])this[this.tableOrdersBase.TimestampColumn];
                    } catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tableOrdersBase.TimestampColumn] = value;
                }
            }

            public virtual bool IsTimestampNull() {
                return this.IsNull(this.tableOrdersBase.TimestampColumn);
            }

            public virtual void SetTimestampNull() {
                this[this.tableOrdersBase.TimestampColumn] = Convert.DBNull;
            }

            /// <summary>
            /// Looks the relation up by name on every call. The cast works because
            /// OrderDetailsBaseDataTable.GetRowType makes the returned array an OrderDetailBase[].
            /// An order with no details yields an empty array.
            /// </summary>
            public virtual OrderDetailBase[] GetOrderDetailsBase() {
                return (OrderDetailBase[])this.GetChildRows(this.Table.ChildRelations["OrdersOrderDetails"]);
            }
        }

        /// <summary>
        /// Event argument pairing the affected order row with the DataRowAction from the base
        /// event.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrderBaseChangeEvent : EventArgs {

            private OrderBase eventRow;

            private DataRowAction eventAction;

            public OrderBaseChangeEvent(OrderBase row, DataRowAction action) {
                this.eventRow = row;
                this.eventAction = action;
            }

            public virtual OrderBase Row {
                get {
                    return this.eventRow;
                }
            }

            public virtual DataRowAction Action {
                get {
                    return this.eventAction;
                }
            }
        }

        /// <summary>
        /// Typed "OrderDetails" table with the same pattern as the orders table, plus an OrderId
        /// column that refers to an order.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrderDetailsBaseDataTable : DataTable, IEnumerable {

            protected DataColumn columnId;

            protected DataColumn columnOrderId;

            protected DataColumn columnMaterial;

            protected DataColumn columnAmount;

            protected DataColumn columnTimestamp;

            /// <summary>
            /// Raised by the OnRow overrides below, after the base event, with the row cast to
            /// OrderDetailBase.
            /// </summary>
            public event OrderDetailBaseChangeEventHandler OrderDetailBaseChanged;

            public event OrderDetailBaseChangeEventHandler OrderDetailBaseDeleting;

            public event OrderDetailBaseChangeEventHandler OrderDetailBaseChanging;

            public event OrderDetailBaseChangeEventHandler OrderDetailBaseDeleted;

            public OrderDetailsBaseDataTable() : base("OrderDetails") {
                this.InitClass();
            }

            /// <summary>
            /// Same as the orders table: settings are copied and columns arrive later by Merge.
            /// table.DataSet must be non-null.
            /// </summary>
            public OrderDetailsBaseDataTable(DataTable table) : base(table.TableName) {
                if (table.CaseSensitive != table.DataSet.CaseSensitive) {
                    this.CaseSensitive = table.CaseSensitive;
                }
                if (table.Locale.ToString() != table.DataSet.Locale.ToString()) {
                    this.Locale = table.Locale;
                }
                if (table.Namespace != table.DataSet.Namespace) {
                    this.Namespace = table.Namespace;
                }
                this.Prefix = table.Prefix;
                this.MinimumCapacity = table.MinimumCapacity;
                this.DisplayExpression = table.DisplayExpression;
            }

            [Browsable(false)]
            public virtual int Count {
                get {
                    return this.Rows.Count;
                }
            }

            public virtual DataColumn IdColumn {
                get {
                    return this.columnId;
                }
            }

            public virtual DataColumn OrderIdColumn {
                get {
                    return this.columnOrderId;
                }
            }

            public virtual DataColumn MaterialColumn {
                get {
                    return this.columnMaterial;
                }
            }

            public virtual DataColumn AmountColumn {
                get {
                    return this.columnAmount;
                }
            }

            /// <summary>
            /// Timestamp is read-only once a row is attached; see the column setup in InitClass.
            /// </summary>
            public virtual DataColumn TimestampColumn {
                get {
                    return this.columnTimestamp;
                }
            }

            public virtual OrderDetailBase this[int index] {
                get {
                    return (OrderDetailBase)this.Rows[index];
                }
            }

            public virtual void AddOrderDetailBase(OrderDetailBase row) {
                this.Rows.Add(row);
            }

            /// <summary>
            /// parent[0] reads the parent's first column, Id, so an order with Id -1 yields a
            /// detail with OrderId -1. A null parent throws NullReferenceException. With
            /// constraints enforced, the parent must already be in the Orders table when the row is
            /// added.
            /// </summary>
            public virtual OrderDetailBase AddOrderDetailBase(OrderBase parentOrderBaseByOrdersOrderDetails, string Material, int Amount, byte[] Timestamp) {
                OrderDetailBase rowOrderDetailBase = (OrderDetailBase)this.NewRow();
                rowOrderDetailBase.ItemArray = new object[] {
                        null,
                        parentOrderBaseByOrdersOrderDetails[0],
                        Material,
                        Amount,
                        Timestamp};
                this.Rows.Add(rowOrderDetailBase);
                return rowOrderDetailBase;
            }

            /// <summary>
            /// Uses the Id primary key; returns null when no detail has that Id.
            /// </summary>
            public virtual OrderDetailBase FindById(int Id) {
                return (OrderDetailBase)this.Rows.Find(new object[] { Id });
            }

            public virtual IEnumerator GetEnumerator() {
                return this.Rows.GetEnumerator();
            }

            /// <summary>
            /// InitVars rebinds the copy's column fields after base.Clone copies the columns.
            /// </summary>
            public override DataTable Clone() {
                OrderDetailsBaseDataTable cln = (OrderDetailsBaseDataTable)base.Clone();
                cln.InitVars();
                return cln;
            }

            protected override DataTable CreateInstance() {
                return new OrderDetailsBaseDataTable();
            }

            /// <summary>
            /// A missing column leaves its field null, and any OrderDetailBase property that reads
            /// through that field then fails.
            /// </summary>
            internal void InitVars() {
                this.columnId = this.Columns["Id"];
                this.columnOrderId = this.Columns["OrderId"];
                this.columnMaterial = this.Columns["Material"];
                this.columnAmount = this.Columns["Amount"];
                this.columnTimestamp = this.Columns["Timestamp"];
            }

            /// <summary>
            /// This column order fixes the ItemArray positions used by AddOrderDetailBase: Id 0,
            /// OrderId 1, Material 2, Amount 3, Timestamp 4.
            /// </summary>
            protected virtual void InitClass() {
                this.columnId = new DataColumn("Id", typeof(int), null, MappingType.Element);
                this.Columns.Add(this.columnId);
                this.columnOrderId = new DataColumn("OrderId", typeof(int), null, MappingType.Element);
                this.Columns.Add(this.columnOrderId);
                this.columnMaterial = new DataColumn("Material", typeof(string), null, MappingType.Element);
                this.Columns.Add(this.columnMaterial);
                this.columnAmount = new DataColumn("Amount", typeof(int), null, MappingType.Element);
                this.Columns.Add(this.columnAmount);
                this.columnTimestamp = new DataColumn("Timestamp", typeof(byte[]), null, MappingType.Element);
                this.Columns.Add(this.columnTimestamp);
                // The true argument makes Id the primary key for FindById.
                this.Constraints.Add(new UniqueConstraint("OrderSetBaseKey1", new DataColumn[] { this.columnId }, true));
                this.columnId.AutoIncrement = true;
                // Detail Ids count down from -1 on their own, independently of order Ids.
                this.columnId.AutoIncrementSeed = -1;
                this.columnId.AutoIncrementStep = -1;
                this.columnId.AllowDBNull = false;
                this.columnId.ReadOnly = true;
                this.columnId.Unique = true;
                // OrderId, Material and Amount must all be set before Rows.Add, or adding the row
                // fails.
                this.columnOrderId.AllowDBNull = false;
                this.columnMaterial.AllowDBNull = false;
                this.columnAmount.AllowDBNull = false;
                this.columnTimestamp.ReadOnly = true;
            }

            public virtual OrderDetailBase NewOrderDetailBase() {
                return (OrderDetailBase)this.NewRow();
            }

            /// <summary>
            /// Every row this table creates is an OrderDetailBase, which the casts elsewhere rely
            /// on.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
                return new OrderDetailBase(builder);
            }

            /// <summary>
            /// Makes the arrays returned by GetChildRows for this table OrderDetailBase[], which is
            /// what the cast in GetOrderDetailsBase needs.
            /// </summary>
            protected override Type GetRowType() {
                return typeof(OrderDetailBase);
            }

            /// <summary>
            /// The base handler runs first, and the typed event is raised only when it has
            /// subscribers.
            /// </summary>
            protected override void OnRowChanged(DataRowChangeEventArgs e) {
                base.OnRowChanged(e);
                if (this.OrderDetailBaseChanged != null) {
                    this.OrderDetailBaseChanged(this, new OrderDetailBaseChangeEvent((OrderDetailBase)e.Row, e.Action));
                }
            }

            protected override void OnRowChanging(DataRowChangeEventArgs e) {
                base.OnRowChanging(e);
                if (this.OrderDetailBaseChanging != null) {
                    this.OrderDetailBaseChanging(this, new OrderDetailBaseChangeEvent((OrderDetailBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// The row is already Deleted here, so its current values can no longer be read.
            /// </summary>
            protected override void OnRowDeleted(DataRowChangeEventArgs e) {
                base.OnRowDeleted(e);
                if (this.OrderDetailBaseDeleted != null) {
                    this.OrderDetailBaseDeleted(this, new OrderDetailBaseChangeEvent((OrderDetailBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// An exception from a handler stops the delete.
            /// </summary>
            protected override void OnRowDeleting(DataRowChangeEventArgs e) {
                base.OnRowDeleting(e);
                if (this.OrderDetailBaseDeleting != null) {
                    this.OrderDetailBaseDeleting(this, new OrderDetailBaseChangeEvent((OrderDetailBase)e.Row, e.Action));
                }
            }

            /// <summary>
            /// Acts as Delete followed by AcceptChanges on the row, so no pending delete remains.
            /// </summary>
            public virtual void RemoveOrderDetailBase(OrderDetailBase row) {
                this.Rows.Remove(row);
            }
        }

        /// <summary>
        /// Typed detail row whose properties go through the columns cached on its table.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrderDetailBase : DataRow {

            /// <summary>
            /// Set once, at construction; columns are fetched from the table's fields on each
            /// access.
            /// </summary>
            private OrderDetailsBaseDataTable tableOrderDetailsBase;

            public OrderDetailBase(DataRowBuilder rb) : base(rb) {
                this.tableOrderDetailsBase = (OrderDetailsBaseDataTable)this.Table;
            }

            public virtual int Id {
                get {
                    return (int)this[this.tableOrderDetailsBase.IdColumn];
                }
                set {
                    this[this.tableOrderDetailsBase.IdColumn] = value;
                }
            }

            /// <summary>
            /// With constraints enforced, a new OrderId must match an existing order's Id. The
            /// OrderBase property sets it through the relation instead.
            /// </summary>
            public virtual int OrderId {
                get {
                    return (int)this[this.tableOrderDetailsBase.OrderIdColumn];
                }
                set {
                    this[this.tableOrderDetailsBase.OrderIdColumn] = value;
                }
            }

            public virtual string Material {
                get {
                    return (string)this[this.tableOrderDetailsBase.MaterialColumn];
                }
                set {
                    this[this.tableOrderDetailsBase.MaterialColumn] = value;
                }
            }

            public virtual int Amount {
                // On a fresh row the value is DBNull until set, and the cast then throws
                // InvalidCastException.
                get {
                    return (int)this[this.tableOrderDetailsBase.AmountColumn];
                }
                set {
                    this[this.tableOrderDetailsBase.AmountColumn] = value;
                }
            }

            /// <summary>
            /// A DBNull value is rethrown as StrongTypingException; check IsTimestampNull first.
            /// </summary>
            public virtual byte[] Timestamp {
                get {
                    try {
                        return (byte[])this[this.tableOrderDetailsBase.TimestampColumn];
                    } catch (InvalidCastException e) {
                        throw new StrongTypingException("Cannot get value because it is DBNull.", e);
                    }
                }
                set {
                    this[this.tableOrderDetailsBase.TimestampColumn] = value;
                }
            }

            /// <summary>
            /// Looks the relation up by name on each access. The getter returns null when no order
            /// has this row's OrderId, and the setter copies the given order's Id into OrderId.
            /// </summary>
            public virtual OrderSetBase.OrderBase OrderBase {
                get {
                    return (OrderSetBase.OrderBase)this.GetParentRow(this.Table.ParentRelations["OrdersOrderDetails"]);
                }
                set {
                    this.SetParentRow(value, this.Table.ParentRelations["OrdersOrderDetails"]);
                }
            }

            public virtual bool IsTimestampNull() {
                return this.IsNull(this.tableOrderDetailsBase.TimestampColumn);
            }

            /// <summary>
            /// Timestamp is read-only, so this throws ReadOnlyException once the row is attached.
            /// </summary>
            public virtual void SetTimestampNull() {
                this[this.tableOrderDetailsBase.TimestampColumn] = Convert.DBNull;
            }
        }

        /// <summary>
        /// Event argument pairing the affected detail row with the DataRowAction from the base
        /// event.
        /// </summary>
        [DebuggerStepThrough()]
        public class OrderDetailBaseChangeEvent : EventArgs {

            private OrderDetailBase eventRow;

            private DataRowAction eventAction;

            public OrderDetailBaseChangeEvent(OrderDetailBase row, DataRowAction action) {
                this.eventRow = row;
                this.eventAction = action;
            }

            public virtual OrderDetailBase Row {
                get {
                    return this.eventRow;
                }
            }

            public virtual DataRowAction Action {
                get {
                    return this.eventAction;
                }
            }
        }

        /// <summary>
        /// Handler signature for the four typed order events raised by OrdersBaseDataTable.
        /// </summary>
        public delegate void OrderBaseChangeEventHandler(object sender, OrderBaseChangeEvent e);

        /// <summary>
        /// Handler signature for the four typed detail events raised by OrderDetailsBaseDataTable.
        /// </summary>
        public delegate void OrderDetailBaseChangeEventHandler(object sender, OrderDetailBaseChangeEvent e);
    }
}
