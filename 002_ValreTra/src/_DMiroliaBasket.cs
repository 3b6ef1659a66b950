/*
 * Declares _DMiroliaBasket, a hidden IDispatch interface with three members called late-bound by
 * DispId: rename it with a new name, remove it, and fetch its export data as a string.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[Guid("F377C133-0146-4CE8-BB20-22D6DA89ED42")]
[TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FHidden)]
    [ComImport()]
    public interface _DMiroliaBasket
    {
        /// <summary>
        /// NewName travels as a BSTR, so a null managed string reaches the control as a null BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Rename([MarshalAs(UnmanagedType.BStr)] string NewName);
        [System.Runtime.InteropServices.DispId(3)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove();
        /// <summary>
        /// DispId 211 is shared with GetExportData on the other control interfaces in this
        /// namespace.
        /// </summary>
        [System.Runtime.InteropServices.DispId(211)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetExportData();
    }
}
