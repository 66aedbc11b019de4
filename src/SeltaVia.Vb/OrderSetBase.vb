' Defines a typed ADO.NET DataSet with an Orders table and an OrderDetails table, linked by a
' cascading foreign key from Orders.Id to OrderDetails.OrderId. Each table class builds its
' columns and primary key in InitClass, produces typed row objects through NewRowFromBuilder, and
' re-raises the base row events as typed events with their own argument classes. Table, column and
' relation references are cached in fields. Cloning, XML reading, deserialization with a schema,
' and removal from Tables or Relations all call InitVars to rebind those fields by name. The typed
' table types must be in Tables before schema or data is merged in, because InitVars casts the
' tables named Orders and OrderDetails to them.
Option Strict Off
Option Explicit On

<System.Serializable(), _
 System.ComponentModel.DesignerCategoryAttribute("code"), _
 System.Diagnostics.DebuggerStepThrough(), _
 System.ComponentModel.ToolboxItem(True)> _
Public Class OrderSetBase
Inherits System.Data.DataSet

''' <summary>
''' Cached typed references to the two tables. They are set by InitClass or InitVars, and they
''' become Nothing after InitVars runs once the named table has been removed.
''' </summary>
Protected tableOrdersBase As OrdersBaseDataTable
Protected tableOrderDetailsBase As OrderDetailsBaseDataTable

''' <summary>
''' Cached relation. InitVars looks it up by name, so it reads Nothing once the relation is removed
''' from Relations.
''' </summary>
Protected relationOrdersOrderDetails As System.Data.DataRelation

''' <summary>
''' Builds the default schema first, then subscribes SchemaChanged, so the table and relation adds
''' made by InitClass never reach the handler.
''' </summary>
Public Sub New()
    MyBase.New()
    InitClass
    Dim schemaChangedHandler As System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
    AddHandler Tables.CollectionChanged, schemaChangedHandler
    AddHandler Relations.CollectionChanged, schemaChangedHandler
End Sub

''' <summary>
''' Deserialization constructor. When the stream carries a schema, the schema is rebuilt from it;
''' otherwise the default schema from InitClass is used. Either way, GetSerializationData then loads
''' the remaining serialized content.
''' </summary>
Protected Sub New(info As System.Runtime.Serialization.SerializationInfo, context As System.Runtime.Serialization.StreamingContext)
    MyBase.New()
    Dim strSchema As String = CType(info.GetValue("XmlSchema", GetType(System.String)), String)
    If (Not (strSchema) Is Nothing) Then
        Dim ds As System.Data.DataSet = New System.Data.DataSet()
        ds.ReadXmlSchema(New System.Xml.XmlTextReader(New System.IO.StringReader(strSchema)))
        ' Typed tables are added before the merge so that Merge fills their columns into them,
        ' rather than creating plain DataTables that the cast in InitVars could not accept.
        If (Not (ds.Tables("Orders")) Is Nothing) Then _
            Tables.Add(Me.CreateOrdersBaseDataTable(ds.Tables("Orders")))
        If (Not (ds.Tables("OrderDetails")) Is Nothing) Then _
            Tables.Add(Me.CreateOrderDetailsBaseDataTable(ds.Tables("OrderDetails")))
        Me.DataSetName = ds.DataSetName
        Me.Prefix = ds.Prefix
        Me.Namespace = ds.Namespace
        Me.Locale = ds.Locale
        Me.CaseSensitive = ds.CaseSensitive
        Me.EnforceConstraints = ds.EnforceConstraints
        ' MissingSchemaAction.Add copies the columns, constraints and relations from the parsed
        ' schema into the typed tables, which were created without columns.
        Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
        ' Rebinds the cached fields to the merged columns and relation, because InitClass was not
        ' run on this path.
        InitVars
    Else
        InitClass
    End If
    ' Runs after the schema is in place, so the incoming content is read into the typed tables.
    Me.GetSerializationData(info, context)
    Dim schemaChangedHandler As System.ComponentModel.CollectionChangeEventHandler = AddressOf Me.SchemaChanged
    AddHandler Tables.CollectionChanged, schemaChangedHandler
    AddHandler Relations.CollectionChanged, schemaChangedHandler
End Sub

<System.ComponentModel.Browsable(False), _
 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
Public Overridable ReadOnly Property OrdersBase() As OrdersBaseDataTable
    Get
        Return Me.tableOrdersBase
    End Get
End Property

<System.ComponentModel.Browsable(False), _
 System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)> _
Public Overridable ReadOnly Property OrderDetailsBase() As OrderDetailsBaseDataTable
    Get
        Return Me.tableOrderDetailsBase
    End Get
End Property

''' <summary>
''' The base clone produces a new instance with copied schema objects, so InitVars repoints the
''' cached fields at the clone's own tables and relation.
''' </summary>
Public Overrides Function Clone() As System.Data.DataSet
    Dim ds As OrderSetBase = CType(MyBase.Clone(), OrderSetBase)
    ds.InitVars
    Return ds
End Function

''' <summary>
''' Returning False keeps designer serialization from persisting the tables and relations, which the
''' constructor rebuilds anyway.
''' </summary>
Protected Overrides Function ShouldSerializeTables() As Boolean
    Return False
End Function

Protected Overrides Function ShouldSerializeRelations() As Boolean
    Return False
End Function

''' <summary>
''' Rebuilds the set from XML. The XML is read into a scratch DataSet first, so its table names,
''' schema and data can be merged into freshly added typed tables.
''' </summary>
Protected Overrides Sub ReadXmlSerializable(reader As System.Xml.XmlReader)
    ' Clears the current tables and relations, so the typed tables added below do not collide by
    ' name with existing ones.
    Me.Reset
    Dim ds As System.Data.DataSet = New System.Data.DataSet()
    ' ReadXml on a plain DataSet infers or reads both the schema and the rows, so the later merge
    ' brings in data as well as structure.
    ds.ReadXml(reader)
    If (Not (ds.Tables("Orders")) Is Nothing) Then _
        Tables.Add(Me.CreateOrdersBaseDataTable(ds.Tables("Orders")))
    If (Not (ds.Tables("OrderDetails")) Is Nothing) Then _
        Tables.Add(Me.CreateOrderDetailsBaseDataTable(ds.Tables("OrderDetails")))
    Me.DataSetName = ds.DataSetName
    Me.Prefix = ds.Prefix
    Me.Namespace = ds.Namespace
    Me.Locale = ds.Locale
    Me.CaseSensitive = ds.CaseSensitive
    Me.EnforceConstraints = ds.EnforceConstraints
    Me.Merge(ds, False, System.Data.MissingSchemaAction.Add)
    InitVars
End Sub

''' <summary>
''' Serializes the current schema into memory and parses it back as an XmlSchema object.
''' </summary>
Protected Overrides Function GetSchemaSerializable() As System.Xml.Schema.XmlSchema
    Dim stream As System.IO.MemoryStream = New System.IO.MemoryStream()
    Me.WriteXmlSchema(New System.Xml.XmlTextWriter(stream, Nothing))
    ' Rewinds the stream after writing; without this the reader would start at the end and find no
    ' schema.
    stream.Position = 0
    Return System.Xml.Schema.XmlSchema.Read(New System.Xml.XmlTextReader(stream), Nothing)
End Function

''' <summary>
''' Rebinds every cached table, column and relation field by looking names up in the current
''' collections. A missing name yields Nothing, and a table that is present but not of the typed
''' class makes the cast throw.
''' </summary>
Friend Sub InitVars()
    Me.tableOrdersBase = CType(Me.Tables("Orders"), OrdersBaseDataTable)
    If (Not (Me.tableOrdersBase) Is Nothing) Then _
        Me.tableOrdersBase.InitVars
    Me.tableOrderDetailsBase = CType(Me.Tables("OrderDetails"), OrderDetailsBaseDataTable)
    If (Not (Me.tableOrderDetailsBase) Is Nothing) Then _
        Me.tableOrderDetailsBase.InitVars
    ' The relation is fetched by name, so a set loaded without an OrdersOrderDetails relation
    ' leaves this field Nothing.
    Me.relationOrdersOrderDetails = Me.Relations("OrdersOrderDetails")
End Sub

''' <summary>
''' Builds the default schema: set-level settings, both typed tables, then the foreign key and the
''' relation between them, in an order that requires both tables' columns to exist first.
''' </summary>
Protected Overridable Sub InitClass()
    Me.DataSetName = "OrderSetBase"
    Me.Prefix = ""
    Me.Namespace = "http://tempuri.org/OrderSetBase.xsd"
    Me.Locale = New System.Globalization.CultureInfo("en-US")
    Me.CaseSensitive = False
    Me.EnforceConstraints = True
    Me.tableOrdersBase = Me.CreateOrdersBaseDataTable()
    Tables.Add(Me.tableOrdersBase)
    Me.tableOrderDetailsBase = Me.CreateOrderDetailsBaseDataTable()
    Tables.Add(Me.tableOrderDetailsBase)
    Dim fkc As System.Data.ForeignKeyConstraint
    ' The constraint is placed on the child table, keyed from Orders.Id to OrderDetails.OrderId,
    ' so every detail row's OrderId must match an existing order Id while EnforceConstraints is
    ' True.
    fkc = New System.Data.ForeignKeyConstraint("OrdersOrderDetails", New System.Data.DataColumn() {Me.tableOrdersBase.IdColumn}, New System.Data.DataColumn() {Me.tableOrderDetailsBase.OrderIdColumn})
    Me.tableOrderDetailsBase.Constraints.Add(fkc)
    ' With None, AcceptChanges or RejectChanges on an order is not passed on to its detail rows.
    ' With Cascade, deleting an order deletes its details, and changing an order's Id rewrites
    ' their OrderId.
    fkc.AcceptRejectRule = System.Data.AcceptRejectRule.None
    fkc.DeleteRule = System.Data.Rule.Cascade
    fkc.UpdateRule = System.Data.Rule.Cascade
    ' The last argument is False because the foreign key above already exists, so the relation
    ' does not create a second constraint.
    Me.relationOrdersOrderDetails = New System.Data.DataRelation("OrdersOrderDetails", New System.Data.DataColumn() {Me.tableOrdersBase.IdColumn}, New System.Data.DataColumn() {Me.tableOrderDetailsBase.OrderIdColumn}, False)
    Relations.Add(Me.relationOrdersOrderDetails)
End Sub

Protected Overridable Function ShouldSerializeOrdersBase() As Boolean
    Return False
End Function

Protected Overridable Function ShouldSerializeOrderDetailsBase() As Boolean
    Return False
End Function

''' <summary>
''' Reacts only to removals: after a table or relation is removed, InitVars sets the corresponding
''' field to Nothing instead of leaving it pointing at a detached object. Adds are ignored.
''' </summary>
Protected Overridable Sub SchemaChanged(sender As Object, e As System.ComponentModel.CollectionChangeEventArgs)
    If (e.Action = System.ComponentModel.CollectionChangeAction.Remove) Then _
        InitVars
End Sub

''' <summary>
''' Overridable factories let a derived set supply its own table subclasses. Every path that adds
''' tables goes through these, so an override applies uniformly.
''' </summary>
Protected Overridable Function CreateOrdersBaseDataTable() As OrdersBaseDataTable
    Return New OrdersBaseDataTable()
End Function

Protected Overridable Function CreateOrdersBaseDataTable(table As System.Data.DataTable) As OrdersBaseDataTable
    Return New OrdersBaseDataTable(table)
End Function

Protected Overridable Function CreateOrderDetailsBaseDataTable() As OrderDetailsBaseDataTable
    Return New OrderDetailsBaseDataTable()
End Function

Protected Overridable Function CreateOrderDetailsBaseDataTable(table As System.Data.DataTable) As OrderDetailsBaseDataTable
    Return New OrderDetailsBaseDataTable(table)
End Function

''' <summary>
''' Typed table for orders. It exposes its columns, typed row access and typed change events over
''' the base DataTable machinery.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrdersBaseDataTable
    Inherits System.Data.DataTable
    Implements System.Collections.IEnumerable

    Protected columnId As System.Data.DataColumn

    Protected columnCustomer As System.Data.DataColumn

    Protected columnOrderDate As System.Data.DataColumn

    Protected columnTimestamp As System.Data.DataColumn

    ''' <summary>
    ''' Typed counterparts of the base RowChanged, RowDeleting, RowChanging and RowDeleted events,
    ''' raised by the OnRow overrides below.
    ''' </summary>
    Public Event OrderBaseChanged As OrderBaseChangeEventHandler

    Public Event OrderBaseDeleting As OrderBaseChangeEventHandler

    Public Event OrderBaseChanging As OrderBaseChangeEventHandler

    Public Event OrderBaseDeleted As OrderBaseChangeEventHandler

    Public Sub New()
        MyBase.New("Orders")
        InitClass
    End Sub

    ''' <summary>
    ''' Copies only table-level settings from a parsed table, with no columns; the columns arrive
    ''' later through Merge. CaseSensitive, Locale and Namespace are copied only when they differ
    ''' from the source set's, so that otherwise the table inherits them from the set. The table
    ''' argument must belong to a DataSet, because its DataSet is read.
    ''' </summary>
    Public Sub New(table As System.Data.DataTable)
        MyBase.New(table.TableName)
        If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then _
            Me.CaseSensitive = table.CaseSensitive
        If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then _
            Me.Locale = table.Locale
        If (table.Namespace <> table.DataSet.Namespace) Then _
            Me.Namespace = table.Namespace
        Me.Prefix = table.Prefix
        Me.MinimumCapacity = table.MinimumCapacity
        Me.DisplayExpression = table.DisplayExpression
    End Sub

    ''' <summary>
    ''' Counts every entry in Rows, including rows deleted but not yet accepted.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property Count() As Integer
        Get
            Return Me.Rows.Count
        End Get
    End Property

    Public Overridable ReadOnly Property IdColumn() As System.Data.DataColumn
        Get
            Return Me.columnId
        End Get
    End Property

    Public Overridable ReadOnly Property CustomerColumn() As System.Data.DataColumn
        Get
            Return Me.columnCustomer
        End Get
    End Property

    Public Overridable ReadOnly Property OrderDateColumn() As System.Data.DataColumn
        Get
            Return Me.columnOrderDate
        End Get
    End Property

    Public Overridable ReadOnly Property TimestampColumn() As System.Data.DataColumn
        Get
            Return Me.columnTimestamp
        End Get
    End Property

    ''' <summary>
    ''' The cast holds because NewRowFromBuilder makes every row of this table an OrderBase. An
    ''' index outside 0 to Count - 1 throws from Rows.
    ''' </summary>
    Public Default Overridable ReadOnly Property Item(index As Integer) As OrderBase
        Get
            Return CType(Me.Rows(index), OrderBase)
        End Get
    End Property

    Public Overridable Sub AddOrderBase(row As OrderBase)
        Me.Rows.Add(row)
    End Sub

    ''' <summary>
    ''' Passing Nothing for Id in ItemArray leaves that column to its auto-increment. For example,
    ''' the first order added gets Id -1 and the second gets Id -2.
    ''' </summary>
    Public Overridable Function AddOrderBase(Customer As String, OrderDate As System.DateTime, Timestamp() As Byte) As OrderBase
        Dim rowOrderBase As OrderBase = CType(Me.NewRow, OrderBase)
        rowOrderBase.ItemArray = New Object() {Nothing, Customer, OrderDate, Timestamp}
        Me.Rows.Add(rowOrderBase)
        Return rowOrderBase
    End Function

    ''' <summary>
    ''' Uses the primary key set in InitClass and returns Nothing when no row has that Id.
    ''' </summary>
    Public Overridable Function FindById(Id As Integer) As OrderBase
        Return CType(Me.Rows.Find(New Object() {Id}), OrderBase)
    End Function

    Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.Rows.GetEnumerator
    End Function

    ''' <summary>
    ''' Rebinds the column fields after the base clone, so they refer to the clone's own columns
    ''' rather than the source's.
    ''' </summary>
    Public Overrides Function Clone() As System.Data.DataTable
        Dim cln As OrdersBaseDataTable = CType(MyBase.Clone(), OrdersBaseDataTable)
        cln.InitVars
        Return cln
    End Function

    ''' <summary>
    ''' The base class calls this when it needs a fresh table (for example, during Clone), so the
    ''' copy stays an OrdersBaseDataTable.
    ''' </summary>
    Protected Overrides Function CreateInstance() As System.Data.DataTable
        Return New OrdersBaseDataTable()
    End Function

    ''' <summary>
    ''' Looks columns up by name after a merge or clone. A column absent from the schema leaves its
    ''' field Nothing, and the typed row properties that use it then fail.
    ''' </summary>
    Friend Sub InitVars()
        Me.columnId = Me.Columns("Id")
        Me.columnCustomer = Me.Columns("Customer")
        Me.columnOrderDate = Me.Columns("OrderDate")
        Me.columnTimestamp = Me.Columns("Timestamp")
    End Sub

    Protected Overridable Sub InitClass()
        Me.columnId = New System.Data.DataColumn("Id", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnId)
        Me.columnCustomer = New System.Data.DataColumn("Customer", GetType(System.String), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnCustomer)
        Me.columnOrderDate = New System.Data.DataColumn("OrderDate", GetType(System.DateTime), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnOrderDate)
        Me.columnTimestamp = New System.Data.DataColumn("Timestamp", GetType(System.Byte()), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnTimestamp)
        ' The True argument makes Id the primary key, which is what Rows.Find in FindById relies
        ' on.
        Me.Constraints.Add(New System.Data.UniqueConstraint("OrderSetBaseKey2", New System.Data.DataColumn() {Me.columnId}, True))
        Me.columnId.AutoIncrement = True
        ' Seed -1 and step -1 make locally added rows take descending negative Ids: -1, -2, -3,
        ' and so on.
        Me.columnId.AutoIncrementSeed = -1
        Me.columnId.AutoIncrementStep = -1
        Me.columnId.AllowDBNull = False
        Me.columnId.ReadOnly = True
        Me.columnId.Unique = True
        Me.columnCustomer.AllowDBNull = False
        Me.columnOrderDate.AllowDBNull = False
        ' Customer and OrderDate must be set before a row can be added. Timestamp is the only
        ' column here that may hold DBNull.
        Me.columnTimestamp.ReadOnly = True
    End Sub

    Public Overridable Function NewOrderBase() As OrderBase
        Return CType(Me.NewRow, OrderBase)
    End Function

    ''' <summary>
    ''' Base NewRow calls this, so every row created for this table is an OrderBase.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New OrderBase(builder)
    End Function

    ''' <summary>
    ''' Lets the base class build arrays of OrderBase. That is why casts of returned row arrays,
    ''' such as the one in GetOrderDetailsBase, succeed.
    ''' </summary>
    Protected Overrides Function GetRowType() As System.Type
        Return GetType(OrderBase)
    End Function

    ''' <summary>
    ''' The base handler runs first so ordinary RowChanged subscribers are notified. The typed event
    ''' args are built only when a typed handler is attached.
    ''' </summary>
    Protected Overrides Sub OnRowChanged(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowChanged(e)
        If (Not (Me.OrderBaseChangedEvent) Is Nothing) Then _
            RaiseEvent OrderBaseChanged(Me, New OrderBaseChangeEvent(CType(e.Row, OrderBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowChanging(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowChanging(e)
        If (Not (Me.OrderBaseChangingEvent) Is Nothing) Then _
            RaiseEvent OrderBaseChanging(Me, New OrderBaseChangeEvent(CType(e.Row, OrderBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleted(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowDeleted(e)
        If (Not (Me.OrderBaseDeletedEvent) Is Nothing) Then _
            RaiseEvent OrderBaseDeleted(Me, New OrderBaseChangeEvent(CType(e.Row, OrderBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleting(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowDeleting(e)
        If (Not (Me.OrderBaseDeletingEvent) Is Nothing) Then _
            RaiseEvent OrderBaseDeleting(Me, New OrderBaseChangeEvent(CType(e.Row, OrderBase), e.Action))
    End Sub

    ''' <summary>
    ''' Rows.Remove deletes the row and accepts that at once, so the row leaves Rows instead of
    ''' staying as Deleted. The cascade rule also deletes the order's details.
    ''' </summary>
    Public Overridable Sub RemoveOrderBase(row As OrderBase)
        Me.Rows.Remove(row)
    End Sub
End Class

''' <summary>
''' Typed row for an order. Each property reads or writes the underlying column through the cached
''' table's column fields.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrderBase
    Inherits System.Data.DataRow

    Private tableOrdersBase As OrdersBaseDataTable

    Public Sub New(rb As System.Data.DataRowBuilder)
        MyBase.New(rb)
        ' Caches the owning table as its typed class. The column properties depend on that table's
        ' column fields being bound.
        Me.tableOrdersBase = CType(Me.Table, OrdersBaseDataTable)
    End Sub

    Public Overridable Property Id() As Integer
        Get
            Return CType(Me(Me.tableOrdersBase.IdColumn), Integer)
        End Get
        Set(Value As Integer)
            Me(Me.tableOrdersBase.IdColumn) = Value
        End Set
    End Property

    Public Overridable Property Customer() As String
        Get
            Return CType(Me(Me.tableOrdersBase.CustomerColumn), String)
        End Get
        Set(Value As String)
            Me(Me.tableOrdersBase.CustomerColumn) = Value
        End Set
    End Property

    Public Overridable Property OrderDate() As System.DateTime
        Get
            Return CType(Me(Me.tableOrdersBase.OrderDateColumn), DateTime)
        End Get
        Set(Value As System.DateTime)
            Me(Me.tableOrdersBase.OrderDateColumn) = Value
        End Set
    End Property

    Public Overridable Property Timestamp() As Byte()
        Get
            ' A DBNull value fails the cast to Byte(). The failure is rethrown as
            ' StrongTypingException, so callers should check IsTimestampNull first.
            Try
                Return CType(Me(Me.tableOrdersBase.TimestampColumn), Byte())
            Catch e As System.InvalidCastException
                Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
            End Try
        End Get
        Set(Value As Byte())
            Me(Me.tableOrdersBase.TimestampColumn) = Value
        End Set
    End Property

    Public Overridable Function IsTimestampNull() As Boolean
        Return Me.IsNull(Me.tableOrdersBase.TimestampColumn)
    End Function

    ''' <summary>
    ''' Stores DBNull; Timestamp is the only column of this table that allows it.
    ''' </summary>
    Public Overridable Sub SetTimestampNull()
        Me(Me.tableOrdersBase.TimestampColumn) = System.Convert.DBNull
    End Sub

    Public Overridable Function GetOrderDetailsBase() As OrderDetailBase()
        ' Finds the relation by name on the owning table, so the relation must still exist. An
        ' order with no details yields an empty array.
        Return CType(Me.GetChildRows(Me.Table.ChildRelations("OrdersOrderDetails")), OrderDetailBase())
    End Function
End Class

''' <summary>
''' Event data for the typed order events, carrying the affected row and the DataRowAction reported
''' by the base event.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrderBaseChangeEvent
    Inherits System.EventArgs

    Private eventRow As OrderBase

    Private eventAction As System.Data.DataRowAction

    Public Sub New(row As OrderBase, action As System.Data.DataRowAction)
        MyBase.New
        Me.eventRow = row
        Me.eventAction = action
    End Sub

    Public Overridable ReadOnly Property Row() As OrderBase
        Get
            Return Me.eventRow
        End Get
    End Property

    Public Overridable ReadOnly Property Action() As System.Data.DataRowAction
        Get
            Return Me.eventAction
        End Get
    End Property
End Class

''' <summary>
''' Typed table for order lines. It mirrors the orders table and adds the OrderId column that the
''' foreign key points at.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrderDetailsBaseDataTable
    Inherits System.Data.DataTable
    Implements System.Collections.IEnumerable

    Protected columnId As System.Data.DataColumn

    Protected columnOrderId As System.Data.DataColumn

    Protected columnMaterial As System.Data.DataColumn

    Protected columnAmount As System.Data.DataColumn

    Protected columnTimestamp As System.Data.DataColumn

    Public Event OrderDetailBaseDeleting As OrderDetailBaseChangeEventHandler

    Public Event OrderDetailBaseChanging As OrderDetailBaseChangeEventHandler

    Public Event OrderDetailBaseChanged As OrderDetailBaseChangeEventHandler

    Public Event OrderDetailBaseDeleted As OrderDetailBaseChangeEventHandler

    Public Sub New()
        MyBase.New("OrderDetails")
        InitClass
    End Sub

    ''' <summary>
    ''' Copies only table-level settings from a parsed table. CaseSensitive, Locale and Namespace
    ''' are copied only when they differ from the source set's, so otherwise the table inherits them
    ''' from the set.
    ''' </summary>
    Public Sub New(table As System.Data.DataTable)
        MyBase.New(table.TableName)
        If (table.CaseSensitive <> table.DataSet.CaseSensitive) Then _
            Me.CaseSensitive = table.CaseSensitive
        If (table.Locale.ToString <> table.DataSet.Locale.ToString) Then _
            Me.Locale = table.Locale
        If (table.Namespace <> table.DataSet.Namespace) Then _
            Me.Namespace = table.Namespace
        Me.Prefix = table.Prefix
        Me.MinimumCapacity = table.MinimumCapacity
        Me.DisplayExpression = table.DisplayExpression
    End Sub

    ''' <summary>
    ''' Includes rows deleted but not yet accepted, since those remain in Rows.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overridable ReadOnly Property Count() As Integer
        Get
            Return Me.Rows.Count
        End Get
    End Property

    Public Overridable ReadOnly Property IdColumn() As System.Data.DataColumn
        Get
            Return Me.columnId
        End Get
    End Property

    Public Overridable ReadOnly Property OrderIdColumn() As System.Data.DataColumn
        Get
            Return Me.columnOrderId
        End Get
    End Property

    Public Overridable ReadOnly Property MaterialColumn() As System.Data.DataColumn
        Get
            Return Me.columnMaterial
        End Get
    End Property

    Public Overridable ReadOnly Property AmountColumn() As System.Data.DataColumn
        Get
            Return Me.columnAmount
        End Get
    End Property

    Public Overridable ReadOnly Property TimestampColumn() As System.Data.DataColumn
        Get
            Return Me.columnTimestamp
        End Get
    End Property

    Public Default Overridable ReadOnly Property Item(index As Integer) As OrderDetailBase
        Get
            Return CType(Me.Rows(index), OrderDetailBase)
        End Get
    End Property

    Public Overridable Sub AddOrderDetailBase(row As OrderDetailBase)
        Me.Rows.Add(row)
    End Sub

    Public Overridable Function AddOrderDetailBase(parentOrderBaseByOrdersOrderDetails As OrderBase, Material As String, Amount As Integer, Timestamp() As Byte) As OrderDetailBase
        Dim rowOrderDetailBase As OrderDetailBase = CType(Me.NewRow, OrderDetailBase)
        ' Index 0 of the parent is its Id, the first column OrdersBaseDataTable creates. For
        ' example, a parent with Id -1 gives the new detail OrderId -1. The parent must not be
        ' Nothing.
        rowOrderDetailBase.ItemArray = New Object() {Nothing, parentOrderBaseByOrdersOrderDetails(0), Material, Amount, Timestamp}
        Me.Rows.Add(rowOrderDetailBase)
        Return rowOrderDetailBase
    End Function

    ''' <summary>
    ''' Primary-key lookup on Id; returns Nothing when absent.
    ''' </summary>
    Public Overridable Function FindById(Id As Integer) As OrderDetailBase
        Return CType(Me.Rows.Find(New Object() {Id}), OrderDetailBase)
    End Function

    Public Overridable Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return Me.Rows.GetEnumerator
    End Function

    ''' <summary>
    ''' Rebinds the column fields after the base clone, so they refer to the clone's own columns.
    ''' </summary>
    Public Overrides Function Clone() As System.Data.DataTable
        Dim cln As OrderDetailsBaseDataTable = CType(MyBase.Clone(), OrderDetailsBaseDataTable)
        cln.InitVars
        Return cln
    End Function

    Protected Overrides Function CreateInstance() As System.Data.DataTable
        Return New OrderDetailsBaseDataTable()
    End Function

    ''' <summary>
    ''' Rebinds the column fields by name after a merge or clone; a missing column leaves its field
    ''' Nothing.
    ''' </summary>
    Friend Sub InitVars()
        Me.columnId = Me.Columns("Id")
        Me.columnOrderId = Me.Columns("OrderId")
        Me.columnMaterial = Me.Columns("Material")
        Me.columnAmount = Me.Columns("Amount")
        Me.columnTimestamp = Me.Columns("Timestamp")
    End Sub

    Protected Overridable Sub InitClass()
        Me.columnId = New System.Data.DataColumn("Id", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnId)
        Me.columnOrderId = New System.Data.DataColumn("OrderId", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnOrderId)
        Me.columnMaterial = New System.Data.DataColumn("Material", GetType(System.String), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnMaterial)
        Me.columnAmount = New System.Data.DataColumn("Amount", GetType(System.Int32), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnAmount)
        Me.columnTimestamp = New System.Data.DataColumn("Timestamp", GetType(System.Byte()), Nothing, System.Data.MappingType.Element)
        Me.Columns.Add(Me.columnTimestamp)
        ' Makes Id this table's primary key for Rows.Find. Its negative auto-increment counts down
        ' from -1, independently of the orders table's own sequence.
        Me.Constraints.Add(New System.Data.UniqueConstraint("OrderSetBaseKey1", New System.Data.DataColumn() {Me.columnId}, True))
        Me.columnId.AutoIncrement = True
        Me.columnId.AutoIncrementSeed = -1
        Me.columnId.AutoIncrementStep = -1
        Me.columnId.AllowDBNull = False
        Me.columnId.ReadOnly = True
        Me.columnId.Unique = True
        ' OrderId, Material and Amount are required. OrderId must also satisfy the foreign key to
        ' an existing order when constraints are enforced.
        Me.columnOrderId.AllowDBNull = False
        Me.columnMaterial.AllowDBNull = False
        Me.columnAmount.AllowDBNull = False
        Me.columnTimestamp.ReadOnly = True
    End Sub

    Public Overridable Function NewOrderDetailBase() As OrderDetailBase
        Return CType(Me.NewRow, OrderDetailBase)
    End Function

    ''' <summary>
    ''' Ensures every row created for this table is an OrderDetailBase.
    ''' </summary>
    Protected Overrides Function NewRowFromBuilder(builder As System.Data.DataRowBuilder) As System.Data.DataRow
        Return New OrderDetailBase(builder)
    End Function

    Protected Overrides Function GetRowType() As System.Type
        Return GetType(OrderDetailBase)
    End Function

    ''' <summary>
    ''' Forwards to the base handler, then raises the typed event only if it has subscribers.
    ''' </summary>
    Protected Overrides Sub OnRowChanged(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowChanged(e)
        If (Not (Me.OrderDetailBaseChangedEvent) Is Nothing) Then _
            RaiseEvent OrderDetailBaseChanged(Me, New OrderDetailBaseChangeEvent(CType(e.Row, OrderDetailBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowChanging(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowChanging(e)
        If (Not (Me.OrderDetailBaseChangingEvent) Is Nothing) Then _
            RaiseEvent OrderDetailBaseChanging(Me, New OrderDetailBaseChangeEvent(CType(e.Row, OrderDetailBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleted(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowDeleted(e)
        If (Not (Me.OrderDetailBaseDeletedEvent) Is Nothing) Then _
            RaiseEvent OrderDetailBaseDeleted(Me, New OrderDetailBaseChangeEvent(CType(e.Row, OrderDetailBase), e.Action))
    End Sub

    Protected Overrides Sub OnRowDeleting(e As System.Data.DataRowChangeEventArgs)
        MyBase.OnRowDeleting(e)
        If (Not (Me.OrderDetailBaseDeletingEvent) Is Nothing) Then _
            RaiseEvent OrderDetailBaseDeleting(Me, New OrderDetailBaseChangeEvent(CType(e.Row, OrderDetailBase), e.Action))
    End Sub

    ''' <summary>
    ''' Removes the row outright instead of leaving it marked Deleted.
    ''' </summary>
    Public Overridable Sub RemoveOrderDetailBase(row As OrderDetailBase)
        Me.Rows.Remove(row)
    End Sub
End Class

''' <summary>
''' Typed row for an order line. It reads its columns through the cached table, and it reaches its
''' order through the named relation.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrderDetailBase
    Inherits System.Data.DataRow

    Private tableOrderDetailsBase As OrderDetailsBaseDataTable

    Public Sub New(rb As System.Data.DataRowBuilder)
        MyBase.New(rb)
        ' Caches the owning typed table for the column properties below.
        Me.tableOrderDetailsBase = CType(Me.Table, OrderDetailsBaseDataTable)
    End Sub

    Public Overridable Property Id() As Integer
        Get
            Return CType(Me(Me.tableOrderDetailsBase.IdColumn), Integer)
        End Get
        Set(Value As Integer)
            Me(Me.tableOrderDetailsBase.IdColumn) = Value
        End Set
    End Property

    Public Overridable Property OrderId() As Integer
        Get
            Return CType(Me(Me.tableOrderDetailsBase.OrderIdColumn), Integer)
        End Get
        Set(Value As Integer)
            Me(Me.tableOrderDetailsBase.OrderIdColumn) = Value
        End Set
    End Property

    Public Overridable Property Material() As String
        Get
            Return CType(Me(Me.tableOrderDetailsBase.MaterialColumn), String)
        End Get
        Set(Value As String)
            Me(Me.tableOrderDetailsBase.MaterialColumn) = Value
        End Set
    End Property

    Public Overridable Property Amount() As Integer
        Get
            Return CType(Me(Me.tableOrderDetailsBase.AmountColumn), Integer)
        End Get
        Set(Value As Integer)
            Me(Me.tableOrderDetailsBase.AmountColumn) = Value
        End Set
    End Property

    Public Overridable Property Timestamp() As Byte()
        Get
            ' A DBNull value fails the cast and is rethrown as StrongTypingException; check
            ' IsTimestampNull first.
            Try
                Return CType(Me(Me.tableOrderDetailsBase.TimestampColumn), Byte())
            Catch e As System.InvalidCastException
                Throw New System.Data.StrongTypingException("Cannot get value because it is DBNull.", e)
            End Try
        End Get
        Set(Value As Byte())
            Me(Me.tableOrderDetailsBase.TimestampColumn) = Value
        End Set
    End Property

    Public Overridable Property OrderBase() As OrderBase
        Get
            ' Returns the order whose Id equals this row's OrderId, or Nothing if no such order
            ' exists.
            Return CType(Me.GetParentRow(Me.Table.ParentRelations("OrdersOrderDetails")), OrderBase)
        End Get
        Set(Value As OrderBase)
            ' Setting a parent copies its Id into this row's OrderId through the relation.
            Me.SetParentRow(Value, Me.Table.ParentRelations("OrdersOrderDetails"))
        End Set
    End Property

    Public Overridable Function IsTimestampNull() As Boolean
        Return Me.IsNull(Me.tableOrderDetailsBase.TimestampColumn)
    End Function

    Public Overridable Sub SetTimestampNull()
        Me(Me.tableOrderDetailsBase.TimestampColumn) = System.Convert.DBNull
    End Sub
End Class

''' <summary>
''' Event data for the typed detail events, holding the affected row and its DataRowAction.
''' </summary>
<System.Diagnostics.DebuggerStepThrough()> _
Public Class OrderDetailBaseChangeEvent
    Inherits System.EventArgs

    Private eventRow As OrderDetailBase

    Private eventAction As System.Data.DataRowAction

    Public Sub New(row As OrderDetailBase, action As System.Data.DataRowAction)
        MyBase.New
        Me.eventRow = row
        Me.eventAction = action
    End Sub

    Public Overridable ReadOnly Property Row() As OrderDetailBase
        Get
            Return Me.eventRow
        End Get
    End Property

    Public Overridable ReadOnly Property Action() As System.Data.DataRowAction
        Get
            Return Me.eventAction
        End Get
    End Property
End Class

''' <summary>
''' Handler signatures for the typed row events, with a sender and the matching typed event args.
''' </summary>
Public Delegate Sub OrderBaseChangeEventHandler(sender As Object, e As OrderBaseChangeEvent)

Public Delegate Sub OrderDetailBaseChangeEventHandler(sender As Object, e As OrderDetailBaseChangeEvent)
End Class
