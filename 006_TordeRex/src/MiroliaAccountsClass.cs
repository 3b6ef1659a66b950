/*
 * Imports the COM account collection class, whose members all run in the component. Callers can
 * find one account by four separate string parts or by a single combined string, and can ask the
 * component to show an account picker. They can also enumerate every account with foreach and read
 * or set DefaultAccount. The MiroliaAccount objects returned here are the same interface type that
 * the order client, open-orders and positions classes take as pAcct, so lookups here feed those
 * calls.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.Guid("9EC950D3-3339-44DA-967F-A197866095BD")]
	public class MiroliaAccountsClass : IMiroliaAccounts, MiroliaAccounts, System.Collections.IEnumerable {
		/// <summary>
		/// The four strings are passed by value as BSTRs, so the component cannot change the
		/// caller's strings. The result is a COM interface pointer wrapped as MiroliaAccount.
		/// </summary>
		[System.Runtime.InteropServices.DispId(4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaAccount Find([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrBank, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrBranch, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrCustomer, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrAccount);
		[System.Runtime.InteropServices.DispId(5), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaAccount FindBySemiDelimited([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSemiDelimited);
		/// <summary>
		/// pInitial goes in as an interface pointer, and pNewSel is an out parameter, so C# callers
		/// must write out and receive whatever account the component assigns. The bool result is a
		/// separate value from pNewSel.
		/// </summary>
		[System.Runtime.InteropServices.DispId(6), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool ShowSelectAcctDlg([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] MiroliaAccount pInitial, bool bInsertAllItem, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] out MiroliaAccount pNewSel);
		/// <summary>
		/// DispId -4 with EnumeratorToEnumVariantMarshaler turns the component's IEnumVARIANT into
		/// an IEnumerator. That is how this class satisfies System.Collections.IEnumerable and
		/// supports foreach.
		/// </summary>
		[System.Runtime.InteropServices.DispId(-4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void UnlockItems();
		[System.Runtime.InteropServices.DispId(7), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LoadAll();
		[System.Runtime.InteropServices.DispId(8), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void ClearCache();
		/// <summary>
		/// DefaultAccount is the only member here that declares a setter, so assigning it passes a
		/// MiroliaAccount interface pointer back to the component.
		/// </summary>
		public virtual extern MiroliaAccount DefaultAccount { get; set; }
	}
}
