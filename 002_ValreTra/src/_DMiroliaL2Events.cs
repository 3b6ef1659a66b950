/*
 * Declares _DMiroliaL2Events, the IDispatch event interface whose methods the control invokes by
 * DispId. Seven _DMiroliaL2Events_*EventHandler delegates repeat each signature for managed
 * subscribers. The [In] int and enumECNViewFlags parameters arrive by value, so handlers cannot
 * pass changes back to the control.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
[Guid("25132704-1921-4A84-B375-16B75AC420A7")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _DMiroliaL2Events
    {
        /// <summary>
        /// DispId 300 matches OnAccountChanged on the other event interfaces here.
        /// </summary>
        [System.Runtime.InteropServices.DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
/// <summary>
/// DispId 301 is shared with OnSymbolChanged on _DMiroliaMatEvents.
/// </summary>
[System.Runtime.InteropServices.DispId(301)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnSymbolChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
/// <summary>
/// DispId 303 is shared with OnOETemplateChanged on _DMiroliaOptChainEvents.
/// </summary>
[System.Runtime.InteropServices.DispId(303)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnOETemplateChanged([In] int NewTemplate);
[System.Runtime.InteropServices.DispId(307)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnECNViewChanged([In] enumECNViewFlags NewFlags);
/// <summary>
/// DispIds 308 to 310 identify the three size notifications, and changing any one of them misroutes
/// calls from the control.
/// </summary>
[System.Runtime.InteropServices.DispId(308)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnQQHeightChanged([In] int NewHeight);
[System.Runtime.InteropServices.DispId(309)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnOEHeightChanged([In] int NewHeight);
[System.Runtime.InteropServices.DispId(310)]
[MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
void OnTickerWidthChanged([In] int NewWidth);
    }
}
