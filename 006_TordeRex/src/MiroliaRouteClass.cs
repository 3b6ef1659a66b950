/*
 * Imports the COM class for one route, with a read-only Name and four checks that each return a
 * bool from the component: one for an exchange, order type, volume type or time in force.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None), System.Runtime.InteropServices.Guid("CAAC5814-AD35-405A-9AF2-F62EE78E8CFA")]
	public class MiroliaRouteClass : IMiroliaRoute, MiroliaRoute {
		[System.Runtime.InteropServices.DispId(23), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsExchangeSupported([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrExchange);
		/// <summary>
		/// lOrdType, lVolType and lTif are ints like the arguments of the same names on Submit, so
		/// a value meant for Submit can be checked here first.
		/// </summary>
		[System.Runtime.InteropServices.DispId(24), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsAllowableOrderType([System.Runtime.InteropServices.In] int lOrdType);
		[System.Runtime.InteropServices.DispId(25), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsAllowableVolType([System.Runtime.InteropServices.In] int lVolType);
		[System.Runtime.InteropServices.DispId(26), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern bool IsAllowableTif([System.Runtime.InteropServices.In] int lTif);
		public virtual extern string Name { get; }
	}
}
