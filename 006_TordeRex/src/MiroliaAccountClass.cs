/*
 * Imports a COM class by its CLSID, so creating it with new asks COM for the component's object.
 * Every member is extern, and its body is supplied by the runtime's COM call path. With
 * ClassInterfaceType.None no class interface is generated, so members are reached through
 * IMiroliaAccount or MiroliaAccount. The class exposes per-index daily counts, account checks, a
 * Load call and read-only account properties.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("12709497-C929-4858-99AC-8D5738AEE42A"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaAccountClass : IMiroliaAccount, MiroliaAccount {
		/// <summary>
		/// SpecialName with the get_ prefix makes this an indexed property accessor that is called
		/// as a method, because C# cannot declare named indexed properties. The caller passes
		/// lIndex on each call and gets an int back.
		/// </summary>
		[System.Runtime.InteropServices.DispId(11), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.CompilerServices.SpecialName]
		public virtual extern int get_CancelsToday([System.Runtime.InteropServices.In] int lIndex);
		[System.Runtime.InteropServices.DispId(12), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall), System.Runtime.CompilerServices.SpecialName]
		public virtual extern int get_SharesToday([System.Runtime.InteropServices.In] int lIndex);
		[System.Runtime.InteropServices.DispId(25), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsOmnibusAccount();
		[System.Runtime.InteropServices.DispId(26), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void Load();
		/// <summary>
		/// The symbol is marshaled as a BSTR, and the bool result crosses COM as a VARIANT_BOOL.
		/// </summary>
		[System.Runtime.InteropServices.DispId(35), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsPermedForSymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
		[System.Runtime.InteropServices.DispId(38), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsDemoAccount();
		/// <summary>
		/// Only getters are declared on these properties, so code cannot assign them through this
		/// class.
		/// </summary>
		public virtual extern string Account { get; }
		public virtual extern enumAcctState State { get; }
		public virtual extern bool PermedForEquities { get; }
		public virtual extern bool PermedForFutures { get; }
		public virtual extern bool PermedForForex { get; }
	}
}
