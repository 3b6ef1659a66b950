/*
 * Declares _DMiroliaOpenOrdersCtrl, a hidden IDispatch interface that exposes only the export-data
 * call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[Guid("428FD4C1-CB82-4197-95C6-84A3DA31BF05")]
    [ComImport()]
    public interface _DMiroliaOpenOrdersCtrl
    {
        /// <summary>
        /// DispId 211 matches GetExportData on the other control interfaces in this namespace.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
