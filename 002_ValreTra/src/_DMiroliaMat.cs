/*
 * Declares _DMiroliaMat, a hidden IDispatch interface that exposes only the export-data call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
[Guid("A17FB247-A846-4C80-84F1-A2413995D3F4")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport()]
    public interface _DMiroliaMat
    {
        /// <summary>
        /// This is invoked under DispId 211, and the BSTR result is returned as a managed string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
