''' <summary>
''' Exercises the typed data set OrderSetBase through a shared fixture. TwoOrders builds two orders
''' with three detail rows, and AssertTwoOrders checks that shape, so the in-memory, XML and binary
''' round-trip tests all verify the same data. Expected ids are negative and follow insertion order:
''' -1 and -2 for orders, -1 to -3 for details. Each test builds its own fixture, so no state is
''' shared between tests.
''' </summary>
Public Class OrderSetBaseTests

''' <summary>
''' Insertion order matters because other tests address rows by index; for example,
''' OrderDetailsBase(2) is Pine.
''' </summary>
Private Shared Function TwoOrders() As OrderSetBase
    Dim ds As OrderSetBase = New OrderSetBase()
    Dim order As OrderSetBase.OrderBase = ds.OrdersBase.AddOrderBase("Miller", New DateTime(2026, 3, 1), Nothing)
    ds.OrderDetailsBase.AddOrderDetailBase(order, "Oak", 12, Nothing)
    ds.OrderDetailsBase.AddOrderDetailBase(order, "Screws", 200, Nothing)
    order = ds.OrdersBase.AddOrderBase("Baker", New DateTime(2026, 3, 2), Nothing)
    ds.OrderDetailsBase.AddOrderDetailBase(order, "Pine", 4, Nothing)
    Return ds
End Function

Private Shared Sub AssertTwoOrders(ds As OrderSetBase)
    Assert.Equal(2, ds.OrdersBase.Count)
    Assert.Equal("Miller", ds.OrdersBase.FindById(-1).Customer)
    Assert.Equal(New String() {"Oak", "Screws"}, Array.ConvertAll(ds.OrdersBase.FindById(-1).GetOrderDetailsBase(), Function(d) d.Material))
    ' Reaching Baker from detail -3 checks the parent relation, not just the stored customer.
    Assert.Equal("Baker", ds.OrderDetailsBase.FindById(-3).OrderBase.Customer)
End Sub

<Fact>
Public Sub RecordsOrdersAndItems()
    Dim ds As OrderSetBase = TwoOrders()
    Assert.Equal(-2, ds.OrdersBase(1).Id)
    Assert.Equal(New DateTime(2026, 3, 2), ds.OrdersBase.FindById(-2).OrderDate)
    Assert.Equal(200, ds.OrderDetailsBase.FindById(-2).Amount)
    AssertTwoOrders(ds)
    ' A rejected add must not leave a partial row, so the count is checked again afterwards.
    Assert.Throws(Of NoNullAllowedException)(Function() ds.OrdersBase.AddOrderBase(Nothing, DateTime.Today, Nothing))
    Assert.Equal(2, ds.OrdersBase.Count)
End Sub

<Fact>
Public Sub DeletingAnOrderDeletesItsItems()
    Dim ds As OrderSetBase = TwoOrders()
    ' Accepting first marks the rows unchanged, so after Delete the second AcceptChanges removes
    ' them from the tables.
    ds.AcceptChanges()
    ds.OrdersBase.FindById(-1).Delete()
    ds.AcceptChanges()
    ' Both of Miller's details were removed with the order. Only Pine remains, still linked to
    ' Baker's id -2.
    Assert.Equal(1, ds.OrderDetailsBase.Count)
    Assert.Equal(-2, ds.OrderDetailsBase(0).OrderId)
End Sub

<Fact>
Public Sub RaisesTypedEvents()
    Dim ds As OrderSetBase = TwoOrders()
    Dim changed As OrderSetBase.OrderBaseChangeEvent = Nothing
    Dim deleting As OrderSetBase.OrderDetailBaseChangeEvent = Nothing
    ' Each handler keeps only the last event arguments it received.
    AddHandler ds.OrdersBase.OrderBaseChanged, Sub(sender, e) changed = e
    AddHandler ds.OrderDetailsBase.OrderDetailBaseDeleting, Sub(sender, e) deleting = e
    Dim item As OrderSetBase.OrderDetailBase = ds.OrderDetailsBase(2)
    ds.OrdersBase(0).Customer = "Smith"
    item.Delete()
    Assert.Same(ds.OrdersBase(0), changed.Row)
    Assert.Equal(DataRowAction.Change, changed.Action)
    Assert.Same(item, deleting.Row)
    Assert.Equal(DataRowAction.Delete, deleting.Action)
End Sub

<Fact>
Public Sub TimestampNeverSetIsNull()
    Dim ds As OrderSetBase = TwoOrders()
    Assert.True(ds.OrdersBase(0).IsTimestampNull())
    ' Reading an unset typed column throws instead of returning a default.
    Assert.Throws(Of StrongTypingException)(Function() ds.OrdersBase(0).Timestamp)
    Assert.True(ds.OrderDetailsBase(0).IsTimestampNull())
    Assert.Throws(Of StrongTypingException)(Function() ds.OrderDetailsBase(0).Timestamp)
End Sub

<Fact>
Public Sub CloneHasItsOwnEmptyTables()
    Dim ds As OrderSetBase = TwoOrders()
    ' Clone copies the schema but no rows, and its typed properties must point at its own tables.
    Dim cln As OrderSetBase = CType(ds.Clone(), OrderSetBase)
    Assert.NotSame(ds.OrdersBase, cln.OrdersBase)
    Assert.Same(cln.Tables("Orders"), cln.OrdersBase)
    Assert.Same(cln.Tables("OrderDetails"), cln.OrderDetailsBase)
    Assert.Equal(0, cln.OrdersBase.Count)
    Assert.Equal(0, cln.OrderDetailsBase.Count)
    Assert.Equal(ds.GetXmlSchema(), cln.GetXmlSchema())
End Sub

<Fact>
Public Sub XmlRoundTripKeepsOrdersAndItems()
    Dim serializer As XmlSerializer = New XmlSerializer(GetType(OrderSetBase))
    Dim writer As StringWriter = New StringWriter()
    serializer.Serialize(writer, TwoOrders())
    AssertTwoOrders(CType(serializer.Deserialize(New StringReader(writer.ToString())), OrderSetBase))
End Sub

<Fact>
Public Sub BinaryRoundTripKeepsOrdersAndItems()
    Dim formatter As BinaryFormatter = New BinaryFormatter()
    Dim stream As MemoryStream = New MemoryStream()
    formatter.Serialize(stream, TwoOrders())
    ' Rewind so Deserialize reads from the start of what was just written.
    stream.Position = 0
    AssertTwoOrders(CType(formatter.Deserialize(stream), OrderSetBase))
End Sub
End Class
