/*
 * Declares _DMiroliaPositions, a hidden IDispatch interface that exposes only the export-data
 * call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
[Guid("762D41F2-DBD8-4D9F-B233-4A8CD90036DB")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [ComImport()]
    public interface _DMiroliaPositions
    {
        /// <summary>
        /// DispId 211 matches GetExportData on the other control interfaces, and the BSTR result
        /// becomes a string.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
