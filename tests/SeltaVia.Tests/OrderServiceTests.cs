/*
 * Tests OrderService through OrderSet: storing and reading back, filtering by dates, conflicting
 * changes from two readers, cascading deletes, and failing rows next to stored ones. Each test
 * stores rows first, then reads fresh sets with Filled and checks both the updated set and what
 * the file holds.
 */
using System;
using System.Data;
using System.IO;
using Xunit;

namespace SeltaVia {
    /// <summary>
    /// OrderSet reaches the back end through the static OrderService.Service, so every test that
    /// sets it stays in this class, and each has a data file of its own.
    /// </summary>
    public class OrderServiceTests {
		
		public OrderServiceTests() {
			// xUnit builds one instance per test, so each test starts with a file that does not
			// exist yet, and its first stored Ids are 1, 2 and 3.
			OrderService.Service = new OrderService(Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml"));
		}
		
		/// <summary>
		/// Stores one order per date, named by the day of the month, each with one Oak item whose
		/// Amount is that day.
		/// </summary>
		private static OrderSet Stored(params DateTime[] dates) {
			OrderSet set = new OrderSet();
			foreach(DateTime date in dates) {
				OrderSetBase.OrderBase order = set.OrdersBase.AddOrderBase("Customer " + date.Day, date, null);
				set.OrderDetailsBase.AddOrderDetailBase(order, "Oak", date.Day, null);
			}
			set.Update();
			return set;
		}
		
		private static OrderSet Filled() {
			OrderSet set = new OrderSet();
			set.Fill();
			return set;
		}
		
		[Fact]
		public void UpdateThenFill() {
			OrderSet set = new OrderSet();
			OrderSetBaseTests.TwoOrders(set);
			set.Update();
			foreach(OrderSet result in new OrderSet[] { set, Filled() }) {
				Assert.Equal(2, result.OrdersBase.Count);
				Assert.Equal(3, result.OrderDetailsBase.Count);
				Assert.Null(result.GetChanges());
				Assert.IsType<OrderSet.Order>(result.OrdersBase.FindById(1));
				Assert.IsType<OrderSet.OrderDetail>(result.OrderDetailsBase.FindById(3));
				// The orders' new Ids reached their items, both in the updated set and in the
				// file.
				Assert.Equal(new[] { 1, 1, 2 }, new[] { result.OrderDetailsBase[0].OrderId, result.OrderDetailsBase[1].OrderId, result.OrderDetailsBase[2].OrderId });
				Assert.Equal("Baker", result.OrdersBase.FindById(2).Customer);
				Assert.False(result.OrderDetailsBase.FindById(2).IsTimestampNull());
			}
		}
		
		[Fact]
		public void FillByDatesIncludesBothEnds() {
			Stored(new DateTime(2026, 3, 1), new DateTime(2026, 3, 2), new DateTime(2026, 3, 4, 18, 0, 0));
			OrderSet set = new OrderSet();
			// The orders fall on the 1st, the 2nd and the 4th at 18:00, with Ids 1 to 3. The range
			// runs from the 2nd at 0:00 up to just before the 5th, so Id 3 stays despite its time,
			// and Id 1 goes with its item.
			set.Fill(new DateTime(2026, 3, 2), new DateTime(2026, 3, 4));
			Assert.Equal(new[] { 2, 3 }, new[] { set.OrdersBase[0].Id, set.OrdersBase[1].Id });
			Assert.Equal(new[] { 2, 3 }, new[] { set.OrderDetailsBase[0].OrderId, set.OrderDetailsBase[1].OrderId });
		}
		
		[Fact]
		public void ConflictKeepsTheRowPending() {
			Stored(new DateTime(2026, 3, 1), new DateTime(2026, 3, 2));
			OrderSet first = Filled();
			OrderSet second = Filled();
			first.OrdersBase.FindById(1).Customer = "First";
			first.Update();
			second.OrdersBase.FindById(1).Customer = "Second";
			second.OrdersBase.FindById(2).Customer = "Second";
			// Both sets read the same Timestamps, but first's Update gave order 1 a new one. So
			// second's order 1 fails, while its order 2 is stored.
			second.Update();
			Assert.Equal(DataRowState.Modified, second.OrdersBase.FindById(1).RowState);
			Assert.NotEqual("", second.OrdersBase.FindById(1).RowError);
			Assert.Equal(DataRowState.Unchanged, second.OrdersBase.FindById(2).RowState);
			OrderSet stored = Filled();
			Assert.Equal("First", stored.OrdersBase.FindById(1).Customer);
			Assert.Equal("Second", stored.OrdersBase.FindById(2).Customer);
		}
		
		[Fact]
		public void DeletingAnOrderRemovesItsItems() {
			OrderSet set = Stored(new DateTime(2026, 3, 1), new DateTime(2026, 3, 2));
			// The local delete cascades to order 1's item. The back end then finds that item
			// already gone with its order and raises no error for it.
			set.OrdersBase.FindById(1).Delete();
			set.Update();
			OrderSet stored = Filled();
			Assert.Equal(2, stored.OrdersBase[0].Id);
			Assert.Equal(1, stored.OrdersBase.Count);
			Assert.Equal(2, stored.OrderDetailsBase[0].OrderId);
			Assert.Equal(1, stored.OrderDetailsBase.Count);
		}
		
		[Fact]
		public void RowsThatCanNotBeStoredGetErrors() {
			Stored(new DateTime(2026, 3, 1), new DateTime(2026, 3, 2));
			OrderSet set = Filled();
			OrderSet other = Filled();
			other.OrdersBase.FindById(1).Delete();
			other.Update();
			// Order 1 and its item are gone: the item's delete is no error, the change to the
			// order is, and so is a new item for it.
			set.OrderDetailsBase.FindById(1).Delete();
			set.OrdersBase.FindById(1).Customer = "Gone";
			set.OrderDetailsBase.AddOrderDetailBase(set.OrdersBase.FindById(1), "Nails", 5, null);
			set.OrdersBase.FindById(2).Customer = "Kept";
			set.Update();
			// Rows.Count includes deleted rows, so 2 means item 1's delete was accepted. The two
			// rows left are item 2 and the new item, whose OrderId 1 is missing from the file, so
			// the new item was not stored and kept Id -1.
			Assert.Equal(2, set.OrderDetailsBase.Rows.Count);
			Assert.True(set.OrdersBase.FindById(1).HasErrors);
			Assert.True(set.OrderDetailsBase.FindById(-1).HasErrors);
			Assert.Equal(DataRowState.Unchanged, set.OrdersBase.FindById(2).RowState);
			OrderSet stored = Filled();
			Assert.Equal("Kept", stored.OrdersBase.FindById(2).Customer);
			Assert.Equal(1, stored.OrderDetailsBase.Count);
		}
	}
}
