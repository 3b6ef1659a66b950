/*
 * Imports the COM class for a single position. Read-only properties report its account, symbol and
 * share counts. The methods ask the component to close all or part of it, cancel and close, or
 * show a dialog, and each bool result returns as a VARIANT_BOOL.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("39F70D39-AB76-4031-BF93-B7B5BAB787CF"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaPositionClass : IMiroliaPosition, MiroliaPosition {
		[System.Runtime.InteropServices.DispId(13), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool Close();
		/// <summary>
		/// lQuantity is passed by value as an int. It is separate from CloseableShares, which a
		/// caller can read first when choosing a value.
		/// </summary>
		[System.Runtime.InteropServices.DispId(14), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool ClosePartial([System.Runtime.InteropServices.In] int lQuantity);
		/// <summary>
		/// The message comes back through an out BSTR, so the caller passes no initial value and
		/// receives a new string. The bool is returned alongside it.
		/// </summary>
		[System.Runtime.InteropServices.TypeLibFunc((System.Int16)64), System.Runtime.InteropServices.DispId(15), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool GetClosingConfirmMsg([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] out string bstrConfirmMsg);
		[System.Runtime.InteropServices.DispId(16), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void ShowClosePartDlg();
		[System.Runtime.InteropServices.DispId(20), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool CancelAndClose();
		public virtual extern MiroliaAccount Account { get; }
		public virtual extern string Symbol { get; }
		/// <summary>
		/// AggregatePosition, CloseableShares and the pending counts are ints, so share quantities
		/// here are whole numbers. AveragePrice2 is the only double.
		/// </summary>
		public virtual extern int AggregatePosition { get; }
		public virtual extern int CloseableShares { get; }
		public virtual extern int PendingBuyShares { get; }
		public virtual extern int PendingSellShares { get; }
		public virtual extern double AveragePrice2 { get; }
	}
}
