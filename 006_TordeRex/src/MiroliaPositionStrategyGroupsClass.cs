/*
 * Imports the COM collection of position strategy groups: it enumerates with foreach, offers the
 * LockItems and UnlockItems pair, and finds one group by symbol. A group returned by FindBySymbol
 * has its own FindByLegSymbol, so lookups run from this collection to a group and then to a leg.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("F0C57064-A8D5-4B46-BA18-D010E582A763"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaPositionStrategyGroupsClass : IMiroliaPositionStrategyGroups, MiroliaPositionStrategyGroups, System.Collections.IEnumerable {
		/// <summary>
		/// The DispId -4 enumerator goes through the custom marshaler so the component's
		/// IEnumVARIANT can be walked with foreach.
		/// </summary>
		[System.Runtime.InteropServices.DispId(-4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void UnlockItems();
		/// <summary>
		/// Takes one BSTR. Its result is wrapped as MiroliaPositionStrategyGroup, the interface
		/// that MiroliaPositionStrategyGroupClass implements.
		/// </summary>
		[System.Runtime.InteropServices.DispId(2), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaPositionStrategyGroup FindBySymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
	}
}
