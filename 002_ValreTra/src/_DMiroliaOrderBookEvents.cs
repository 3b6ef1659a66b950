/*
 * Declares _DMiroliaOrderBookEvents, the IDispatch event interface the control invokes by DispId,
 * with one delegate per method for managed subscribers. Its menu and symbol-item methods repeat
 * the signatures and DispIds 327 to 329 of _DMiroliaOpenOrdersCtrlEvents. A single handler method
 * can therefore be attached for both controls.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
[Guid("39A0EF87-7064-4F39-B34B-35CD85B0770C")]
    [ComImport()]
    public interface _DMiroliaOrderBookEvents
    {
        /// <summary>
        /// DispId 300 matches OnAccountChanged on the other event interfaces here, and pNewAcct
        /// wraps an IDispatch pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
        /// <summary>
        /// lBookView and lBookShowFlags arrive by value as ints under DispIds 315 and 316.
        /// </summary>
        [System.Runtime.InteropServices.DispId(315)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnBookViewChanged([In] int lBookView);
        [System.Runtime.InteropServices.DispId(316)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnBookShowFlagsChanged([In] int lBookShowFlags);
        /// <summary>
        /// The handler must assign pbstrMenuItemList, and the marshaler returns it to the control
        /// as a BSTR.
        /// </summary>
        [System.Runtime.InteropServices.DispId(327)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnInitMenu([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);
        [System.Runtime.InteropServices.DispId(328)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnMenuCommand([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] string MenuItem);
        [System.Runtime.InteropServices.DispId(329)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnSymbolItemChanged([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
    }
}
