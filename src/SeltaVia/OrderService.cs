using System;
using System.Collections;
using System.Data;
using System.IO;

namespace SeltaVia {
    /// <summary>
    /// The back end. It keeps the orders in a data file, read at each call and written back by
    /// Update, so programs that share the file see each other's changes.
    /// </summary>
    public class OrderService {
		
		public static OrderService Service = new OrderService("Orders.xml");
		
		private string path;
		
		public OrderService(string path) {
			this.path = path;
		}
		
		/// <summary>
		/// Every order and item, as unchanged rows. No file yet means no orders.
		/// </summary>
		public OrderSetBase Fill() {
			OrderSetBase store = new OrderSetBase();
			if (File.Exists(this.path)) {
				// The set already has the schema; the file holds none.
				store.ReadXml(this.path, XmlReadMode.IgnoreSchema);
			}
			store.AcceptChanges();
			return store;
		}
		
		/// <summary>
		/// The orders whose OrderDate lies from StartDate to EndDate, both days included, with
		/// their items.
		/// </summary>
		public OrderSetBase Fill(DateTime StartDate, DateTime EndDate) {
			OrderSetBase store = this.Fill();
			foreach(OrderSetBase.OrderBase order in store.OrdersBase) {
				if (order.OrderDate < StartDate.Date || order.OrderDate >= EndDate.Date.AddDays(1)) {
					// The foreign key's cascade deletes the order's items too.
					order.Delete();
				}
			}
			store.AcceptChanges();
			return store;
		}
		
		/// <summary>
		/// Stores the changes and returns the same set. A row that can't be stored gets a
		/// RowError and is left as it came; every other row is stored and carries its new Id
		/// and Timestamp.
		/// </summary>
		public OrderSetBase Update(OrderSetBase changes) {
			OrderSetBase store = this.Fill();
			foreach(DataSet set in new DataSet[] { store, changes }) {
				foreach(DataTable t in set.Tables) {
					t.Columns["Id"].ReadOnly = false;
					t.Columns["Timestamp"].ReadOnly = false;
				}
			}
			// Orders first, so that a new order's new Id reaches its new items before they are
			// stored.
			this.Update(store.OrdersBase, changes.OrdersBase);
			this.Update(store.OrderDetailsBase, changes.OrderDetailsBase);
			store.WriteXml(this.path, XmlWriteMode.IgnoreSchema);
			return changes;
		}
		
		private void Update(DataTable store, DataTable changes) {
			DataRow row;
			DataRow stored;
			int id = store.Columns["Id"].Ordinal;
			int timestamp = store.Columns["Timestamp"].Ordinal;
			for (int i = 0; i < changes.Rows.Count; i++) {
				row = changes.Rows[i];
				if (row.RowState == DataRowState.Unchanged) {
					continue;
				}
				try {
					stored = null;
					if (row.RowState != DataRowState.Added) {
						stored = store.Rows.Find(row["Id", DataRowVersion.Original]);
						if (stored == null) {
							// A deleted row may have gone with its order.
							if (row.RowState == DataRowState.Modified) {
								row.RowError = "The row is no longer stored.";
							}
							continue;
						}
						if (!StructuralComparisons.StructuralEqualityComparer.Equals(stored["Timestamp"], row["Timestamp", DataRowVersion.Original])) {
							row.RowError = "The row was changed since it was read.";
							continue;
						}
						if (row.RowState == DataRowState.Deleted) {
							stored.Delete();
							continue;
						}
					}
					object[] values = new object[store.Columns.Count];
					foreach(DataColumn c in store.Columns) {
						values[c.Ordinal] = row[c.ColumnName];
					}
					values[timestamp] = Guid.NewGuid().ToByteArray();
					if (stored == null) {
						object max = store.Compute("Max(Id)", null);
						values[id] = (max is DBNull ? 0 : (int) max) + 1;
						store.Rows.Add(values);
						// The caller's Id stays the original value, so its Merge finds the row.
						row.AcceptChanges();
					} else {
						stored.ItemArray = values;
					}
					row["Id"] = values[id];
					row["Timestamp"] = values[timestamp];
				} catch (DataException e) {
					row.RowError = e.Message;
				}
			}
		}
	}
}
