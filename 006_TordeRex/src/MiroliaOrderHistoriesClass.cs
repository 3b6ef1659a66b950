/*
 * Imports a COM collection of order histories that offers only enumeration and the LockItems and
 * UnlockItems pair, so callers reach its items through foreach rather than lookups.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("7DC2CC4B-4EF4-4673-A3DB-94BCD84693D6"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaOrderHistoriesClass : IMiroliaOrderHistories, MiroliaOrderHistories, System.Collections.IEnumerable {
		/// <summary>
		/// DispId -4 plus the custom marshaler turns the component's IEnumVARIANT into the
		/// IEnumerator behind foreach.
		/// </summary>
		[System.Runtime.InteropServices.DispId(-4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();
		/// <summary>
		/// Takes no arguments. DispIds 208 and 209 are the same ones every collection class here
		/// uses for this pair.
		/// </summary>
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void UnlockItems();
	}
}
