/*
 * Imports a COM class for one open order: read-only properties expose its fields,
 * ShowChangeOrderDlg is forwarded to the component, and the runtime supplies every body.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.Guid("93454591-EE41-4FF3-9190-33361AF304C4")]
	public class MiroliaOpenOrderClass : IMiroliaOpenOrder, MiroliaOpenOrder {
		[System.Runtime.InteropServices.DispId(1), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void ShowChangeOrderDlg();
		/// <summary>
		/// An OrderNumber read here is a string, so it can be passed as the bstrOrdNum that
		/// FindByOrderNumber, Cancel and Replace take.
		/// </summary>
		public virtual extern string OrderNumber { get; }
		public virtual extern string Symbol { get; }
		/// <summary>
		/// Account returns the same MiroliaAccount interface type that other calls take as pAcct.
		/// </summary>
		public virtual extern MiroliaAccount Account { get; }
		public virtual extern int BuySell { get; }
		public virtual extern int Quantity { get; }
		public virtual extern int SharesFilled { get; }
		public virtual extern double Price { get; }
		public virtual extern double StopPrice { get; }
		public virtual extern int OrderType { get; }
		public virtual extern int TimeInForce { get; }
		public virtual extern string Market { get; }
	}
}
