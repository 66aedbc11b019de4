/*
 * Wraps a typed order dataset so that orders and order details are loaded from and saved through
 * OrderService, with each table built from the derived table and row classes. InitClass gives
 * every table a hidden, auto-incrementing ClientSideID column and hides Timestamp. Fill merges
 * service data into the set. Update sends only the pending changes, merges the service's reply
 * back, and then accepts changes for every row that has no error.
 */
using System;
using System.Data;

namespace SeltaVia {
    public class OrderSet : OrderSetBase {
		
		public OrderSet() {}
		
		protected override void InitClass() {
			base.InitClass();
			
			DataColumn c;
			// Every table must already have a Timestamp column, or indexing Columns["Timestamp"]
			// yields null and setting its mapping throws.
			foreach(DataTable t in this.Tables) {
                t.Columns["Timestamp"].ColumnMapping = MappingType.Hidden;
                c = new DataColumn("ClientSideID", typeof(int), null, MappingType.Attribute);
                // Each table numbers ClientSideID on its own as rows are added, so new rows have a
                // value before the service assigns anything.
                c.AutoIncrement = true;
                c.ColumnMapping = MappingType.Hidden;
                t.Columns.Add(c);
			}
		}
		/// <summary>
		/// The base class calls these factories, so the set holds OrdersDataTable and
		/// OrderDetailsDataTable instead of the plain base tables.
		/// </summary>
		protected override OrderSetBase.OrdersBaseDataTable CreateOrdersBaseDataTable() {
			return new OrdersDataTable();
		}
		
		protected override OrderSetBase.OrdersBaseDataTable CreateOrdersBaseDataTable(DataTable table) {
			return new OrdersDataTable(table);
		}
		
		protected override OrderSetBase.OrderDetailsBaseDataTable CreateOrderDetailsBaseDataTable() {
			return new OrderDetailsDataTable();
		}
		
		protected override OrderSetBase.OrderDetailsBaseDataTable CreateOrderDetailsBaseDataTable(DataTable table) {
			return new OrderDetailsDataTable(table);
		}
		
		public void Fill() {
			this.Merge(OrderService.Service.Fill());
		}
		
		internal void Fill(DateTime StartDate, DateTime EndDate) {
			this.Merge(OrderService.Service.Fill(StartDate, EndDate));
		}
		
		public void Update() {
			// make a copy
			OrderSetBase temp = (OrderSetBase) this.GetChanges();
			if (temp != null) {
				temp = OrderService.Service.Update(temp);
				if (temp != null) {
					this.OrdersBase.PrimaryKey[0] = this.OrdersBase.Columns["ClientSideID"];
	                this.OrderDetailsBase.PrimaryKey[0] = this.OrderDetailsBase.Columns["ClientSideID"];
	                temp.OrdersBase.PrimaryKey[0] = temp.OrdersBase.Columns["ClientSideID"];
	                temp.OrderDetailsBase.PrimaryKey[0] = temp.OrderDetailsBase.Columns["ClientSideID"];
	                // Merge matches returned rows to local rows by primary key.
	                this.Merge(temp);
					this.OrdersBase.PrimaryKey[0] = this.OrdersBase.IdColumn;
	                this.OrderDetailsBase.PrimaryKey[0] = this.OrderDetailsBase.IdColumn;
	                // Accept changes
	                if (!(this.HasErrors)) {
	                    this.AcceptChanges();
	                } else {
	                    DataRow r;
	                    foreach(DataTable t in this.Tables) {
							if (!(t.HasErrors)) {
								t.AcceptChanges();
							} else {
								// Runs from the end because accepting a deleted row removes it
								// from Rows, which would shift later indices.
								for (int i = (t.Rows.Count - 1); i >= 0; i--) {
									r = t.Rows[i];
									if (!(r.HasErrors)) {
										r.AcceptChanges();
									}
								}
							}
						}
					}
				}
			}
		}

        public class OrdersDataTable : OrderSetBase.OrdersBaseDataTable {
            internal OrdersDataTable() {}
			internal OrdersDataTable(DataTable table) : 
					base(table) {}
			
			/// <summary>
			/// Makes every new row in this table an Order.
			/// </summary>
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
				return new Order(builder);
			}
			
			protected override Type GetRowType() {
				return typeof(Order);
			}
		}
		
		public class Order : OrderSetBase.OrderBase {
			internal Order(System.Data.DataRowBuilder rb) : 
					base(rb) {}
		}
		
		public class OrderDetailsDataTable : OrderSetBase.OrderDetailsBaseDataTable {
			
			internal OrderDetailsDataTable() {}
			
			internal OrderDetailsDataTable(DataTable table) : 
					base(table) {}
			
			/// <summary>
			/// Makes every new row in this table an OrderDetail.
			/// </summary>
			protected override DataRow NewRowFromBuilder(DataRowBuilder builder) {
				return new OrderDetail(builder);
			}
			
			protected override Type GetRowType() {
				return typeof(OrderDetail);
			}
		}
		
		public class OrderDetail : OrderSetBase.OrderDetailBase {
			
			internal OrderDetail(System.Data.DataRowBuilder rb) : 
					base(rb) {}
		}
	}
}
