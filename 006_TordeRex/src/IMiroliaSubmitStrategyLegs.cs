/*
 * Declares a COM interface that the runtime binds to an existing component through its GUID, so
 * each call runs in that component and not in .NET. It enumerates like a .NET collection, offers a
 * LockItems and UnlockItems pair, adds a leg from a symbol, side, ratio, expiry and strike, and
 * finds a leg by its symbol. No InterfaceType is set, so the interface is imported as dual. Its
 * members therefore map to vtable slots in the order they are declared, and must not be reordered.
 * Each DispId must also match the component's for late-bound callers.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.TypeLibType((System.Int16)4160), System.Runtime.InteropServices.Guid("F0C57064-A8D5-4B46-BA18-D010E582A777")]
	public interface IMiroliaSubmitStrategyLegs : System.Collections.IEnumerable {
		/// <summary>
		/// DispId -4 is the standard id for a new enumerator. The custom marshaler wraps the
		/// component's IEnumVARIANT in an IEnumerator, and that wrapping is what lets foreach walk
		/// the legs.
		/// </summary>
		[System.Runtime.InteropServices.DispId(-4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		System.Collections.IEnumerator GetEnumerator();
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		void UnlockItems();
		/// <summary>
		/// The symbol goes across as a BSTR and the leg comes back as a COM interface pointer. The
		/// numeric arguments pass by value, so the caller's variables are not changed.
		/// </summary>
		[System.Runtime.InteropServices.DispId(2), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		MiroliaSubmitStrategyLeg AddLeg([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol, int lBuySell, double dRatio, int lExpMonth, int lExpYear, double dStrikePrice);
		[System.Runtime.InteropServices.DispId(3), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		void Normalize();
		[System.Runtime.InteropServices.DispId(4), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		MiroliaSubmitStrategyLeg FindByLegSymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
	}
}
