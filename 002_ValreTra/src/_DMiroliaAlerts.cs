/*
 * Declares the hidden IDispatch interface _DMiroliaAlerts, whose only member returns export data
 * as a string.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[Guid("1997D3E5-1C19-44CC-AAE2-FC27881F1BE6")]
    [ComImport()]
    public interface _DMiroliaAlerts
    {
        /// <summary>
        /// This is called late-bound under DispId 211, the same number each interface here uses for
        /// GetExportData.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
