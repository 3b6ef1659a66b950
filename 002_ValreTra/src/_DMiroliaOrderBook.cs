/*
 * Declares _DMiroliaOrderBook, a hidden IDispatch interface that exposes only the export-data
 * call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
[Guid("A304E7B2-B3D2-4AC7-B863-175242221232")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport()]
    public interface _DMiroliaOrderBook
    {
        /// <summary>
        /// This is invoked under DispId 211, and the control's BSTR result becomes a managed
        /// string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
