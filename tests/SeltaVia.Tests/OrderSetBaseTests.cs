/*
 * Tests OrderSetBase without the back end: temporary negative Ids, the cascade from an order to
 * its items, typed change events, the null Timestamp of unstored rows, Clone, and round trips
 * through XML and binary serialization. TwoOrders builds the sample data, which OrderServiceTests
 * also uses, and AssertTwoOrders checks that it survived.
 */
using System;
using System.Data;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;
using System.Xml.Serialization;
using Xunit;

namespace SeltaVia {
    public class OrderSetBaseTests {
		
		/// <summary>
		/// Builds Miller on the 1st with Oak 12 and Screws 200, and Baker on the 2nd with Pine 4.
		/// As new rows, the orders get Ids -1 and -2 and the items -1 to -3.
		/// </summary>
		internal static OrderSetBase TwoOrders(OrderSetBase set) {
			OrderSetBase.OrderBase order = set.OrdersBase.AddOrderBase("Miller", new DateTime(2026, 3, 1), null);
			set.OrderDetailsBase.AddOrderDetailBase(order, "Oak", 12, null);
			set.OrderDetailsBase.AddOrderDetailBase(order, "Screws", 200, null);
			order = set.OrdersBase.AddOrderBase("Baker", new DateTime(2026, 3, 2), null);
			set.OrderDetailsBase.AddOrderDetailBase(order, "Pine", 4, null);
			return set;
		}
		
		/// <summary>
		/// Finds rows by those negative Ids, so it also shows that a round trip kept the Ids and
		/// the links from orders to items.
		/// </summary>
		private static void AssertTwoOrders(OrderSetBase set) {
			Assert.Equal(2, set.OrdersBase.Count);
			Assert.Equal("Miller", set.OrdersBase.FindById(-1).Customer);
			Assert.Equal(new[] { "Oak", "Screws" }, Array.ConvertAll(set.OrdersBase.FindById(-1).GetOrderDetailsBase(), d => d.Material));
			Assert.Equal("Baker", set.OrderDetailsBase.FindById(-3).OrderBase.Customer);
		}
		
		[Fact]
		public void RecordsOrdersAndItems() {
			OrderSetBase set = TwoOrders(new OrderSetBase());
			Assert.Equal(-2, set.OrdersBase[1].Id);
			Assert.Equal(new DateTime(2026, 3, 2), set.OrdersBase.FindById(-2).OrderDate);
			Assert.Equal(200, set.OrderDetailsBase.FindById(-2).Amount);
			AssertTwoOrders(set);
			// A null Customer is refused, and no row is added.
			Assert.Throws<NoNullAllowedException>(() => set.OrdersBase.AddOrderBase(null, DateTime.Today, null));
			Assert.Equal(2, set.OrdersBase.Count);
		}
		
		[Fact]
		public void DeletingAnOrderDeletesItsItems() {
			OrderSetBase set = TwoOrders(new OrderSetBase());
			// Accepting first leaves deleted rows marked until the second AcceptChanges removes
			// them. Only Baker's item, with OrderId -2, stays.
			set.AcceptChanges();
			set.OrdersBase.FindById(-1).Delete();
			set.AcceptChanges();
			Assert.Equal(1, set.OrderDetailsBase.Count);
			Assert.Equal(-2, set.OrderDetailsBase[0].OrderId);
		}
		
		[Fact]
		public void RaisesTypedEvents() {
			OrderSetBase set = TwoOrders(new OrderSetBase());
			OrderSetBase.OrderBaseChangeEvent changed = null;
			OrderSetBase.OrderDetailBaseChangeEvent deleting = null;
			set.OrdersBase.OrderBaseChanged += (sender, e) => changed = e;
			set.OrderDetailsBase.OrderDetailBaseDeleting += (sender, e) => deleting = e;
			// Baker's Pine item, the third one added.
			OrderSetBase.OrderDetailBase item = set.OrderDetailsBase[2];
			set.OrdersBase[0].Customer = "Smith";
			item.Delete();
			Assert.Same(set.OrdersBase[0], changed.Row);
			Assert.Equal(DataRowAction.Change, changed.Action);
			Assert.Same(item, deleting.Row);
			Assert.Equal(DataRowAction.Delete, deleting.Action);
		}
		
		[Fact]
		public void TimestampNeverSetIsNull() {
			OrderSetBase set = TwoOrders(new OrderSetBase());
			Assert.True(set.OrdersBase[0].IsTimestampNull());
			// Reading a null Timestamp throws, so callers check IsTimestampNull first.
			Assert.Throws<StrongTypingException>(() => set.OrdersBase[0].Timestamp);
			Assert.True(set.OrderDetailsBase[0].IsTimestampNull());
			Assert.Throws<StrongTypingException>(() => set.OrderDetailsBase[0].Timestamp);
		}
		
		[Fact]
		public void CloneHasItsOwnEmptyTables() {
			OrderSetBase set = TwoOrders(new OrderSetBase());
			// Clone copies the schema without the rows, and its typed table properties point at
			// the clone's own tables.
			OrderSetBase clone = (OrderSetBase) set.Clone();
			Assert.NotSame(set.OrdersBase, clone.OrdersBase);
			Assert.Same(clone.Tables["Orders"], clone.OrdersBase);
			Assert.Same(clone.Tables["OrderDetails"], clone.OrderDetailsBase);
			Assert.Equal(0, clone.OrdersBase.Count);
			Assert.Equal(0, clone.OrderDetailsBase.Count);
			Assert.Equal(set.GetXmlSchema(), clone.GetXmlSchema());
		}
		
		[Fact]
		public void XmlRoundTripKeepsOrdersAndItems() {
			// Each serializer must give back the typed set with its negative Ids and its links
			// from orders to items.
			XmlSerializer serializer = new XmlSerializer(typeof(OrderSetBase));
			StringWriter writer = new StringWriter();
			serializer.Serialize(writer, TwoOrders(new OrderSetBase()));
			AssertTwoOrders((OrderSetBase) serializer.Deserialize(new StringReader(writer.ToString())));
		}
		
		[Fact]
		public void BinaryRoundTripKeepsOrdersAndItems() {
			BinaryFormatter formatter = new BinaryFormatter();
			MemoryStream stream = new MemoryStream();
			formatter.Serialize(stream, TwoOrders(new OrderSetBase()));
			stream.Position = 0;
			AssertTwoOrders((OrderSetBase) formatter.Deserialize(stream));
		}
	}
}
