/*
 * Fills one OrderSet with two new orders and their items and stores it through Update. It then
 * reads the whole data file into a second, empty OrderSet and prints each order with its items.
 */
using System;

namespace SeltaVia {
    /// <summary>
    /// Records two orders with their items, stores them through the back end, and prints what
    /// the data file Orders.xml holds then.
    /// </summary>
    public class Program {
		
		public static void Main() {
			OrderSet orders = new OrderSet();
			OrderSetBase.OrderBase order = orders.OrdersBase.AddOrderBase("Miller", DateTime.Today, null);
			orders.OrderDetailsBase.AddOrderDetailBase(order, "Oak boards", 12, null);
			orders.OrderDetailsBase.AddOrderDetailBase(order, "Screws", 200, null);
			order = orders.OrdersBase.AddOrderBase("Baker", DateTime.Today.AddDays(1), null);
			orders.OrderDetailsBase.AddOrderDetailBase(order, "Pine beams", 4, null);
			orders.Update();
			// After Update these rows carry the Ids the back end gave them, counting on from the
			// highest Id already in the file.
			foreach(OrderSetBase.OrderBase stored in orders.OrdersBase) {
				Console.WriteLine("Stored order {0} for {1}", stored.Id, stored.Customer);
			}
			
			// This is a fresh set, so Fill also shows orders left by earlier runs.
			OrderSet read = new OrderSet();
			read.Fill();
			Console.WriteLine("Orders.xml holds {0} orders:", read.OrdersBase.Count);
			foreach(OrderSetBase.OrderBase kept in read.OrdersBase) {
				Console.WriteLine("Order {0}: {1}, {2:d}", kept.Id, kept.Customer, kept.OrderDate);
				foreach(OrderSetBase.OrderDetailBase item in kept.GetOrderDetailsBase()) {
					Console.WriteLine("    Item {0}: {1} x {2}", item.Id, item.Amount, item.Material);
				}
			}
		}
	}
}
