/*
 * Imports the COM collection of open orders, whose extern members all run inside the component. An
 * order can be found by token, by order number, or as the most recent for an account and symbol,
 * and each lookup returns a MiroliaOpenOrder interface. Cancels work per account or per account
 * and symbol. The collection enumerates with foreach through a custom marshaler. Accounts passed
 * in are MiroliaAccount interface pointers, such as those returned by the accounts collection.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("40B906F2-4BFB-47C7-94F6-C9D30A802A43"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaOpenOrdersClass : IMiroliaOpenOrders, MiroliaOpenOrders, System.Collections.IEnumerable {
		/// <summary>
		/// The token is passed as a BSTR. The result is marshaled as a COM interface pointer and
		/// wrapped as MiroliaOpenOrder.
		/// </summary>
		[System.Runtime.InteropServices.DispId(3), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaOpenOrder FindByToken([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrToken);
		/// <summary>
		/// An OrderNumber read from a MiroliaOpenOrder has the string type this parameter takes, so
		/// it can be passed straight in.
		/// </summary>
		[System.Runtime.InteropServices.DispId(4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaOpenOrder FindByOrderNumber([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrOrdNum);
		/// <summary>
		/// pAcct crosses as an interface pointer and bstrSymbol as a BSTR. The method returns void,
		/// so the caller gets no per-order result from this call.
		/// </summary>
		[System.Runtime.InteropServices.DispId(5), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void CancelAllByAcctSymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pAcct, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
		/// <summary>
		/// Takes only the account, with no symbol argument, and, like CancelAllByAcctSymbol,
		/// returns void.
		/// </summary>
		[System.Runtime.InteropServices.DispId(6), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void CancelAll([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pAcct);
		/// <summary>
		/// Takes the same account and symbol pair as CancelAllByAcctSymbol, but returns one
		/// MiroliaOpenOrder instead of acting on every matching order.
		/// </summary>
		[System.Runtime.InteropServices.DispId(7), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaOpenOrder FindMostRecentByAcctSymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pAcct, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
		/// <summary>
		/// The DispId -4 enumerator is wrapped by the custom marshaler so that foreach works over
		/// the component's IEnumVARIANT.
		/// </summary>
		[System.Runtime.InteropServices.DispId(-4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// LockItems and UnlockItems take no arguments and return nothing. The accounts, positions,
		/// histories and strategy classes declare the same pair under DispIds 208 and 209.
		/// </summary>
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void UnlockItems();
	}
}
