/*
 * Imports the COM class for one position strategy group. Its only declared members are the
 * LockItems and UnlockItems pair and a lookup of a leg by symbol, and all three run in the
 * component.
 */
namespace TordeRex {
	[System.Runtime.InteropServices.ComImport, System.Runtime.InteropServices.Guid("F0C57064-A8D5-4B46-BA18-D010E582A766"), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
	public class MiroliaPositionStrategyGroupClass : IMiroliaPositionStrategyGroup, MiroliaPositionStrategyGroup {
		[System.Runtime.InteropServices.DispId(208), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void LockItems();
		[System.Runtime.InteropServices.DispId(209), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
		public virtual extern void UnlockItems();
		/// <summary>
		/// The symbol crosses as a BSTR, and the leg returns as a MiroliaPositionStrategyLeg
		/// interface. That type differs from the MiroliaSubmitStrategyLeg returned by
		/// IMiroliaSubmitStrategyLegs.FindByLegSymbol, so the two leg types cannot be used in place
		/// of each other in C#.
		/// </summary>
		[System.Runtime.InteropServices.DispId(10), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)][return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
		public virtual extern MiroliaPositionStrategyLeg FindByLegSymbol([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.BStr)] string bstrSymbol);
	}
}
