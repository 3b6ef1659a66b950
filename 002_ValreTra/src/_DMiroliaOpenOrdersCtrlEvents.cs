/*
 * Declares _DMiroliaOpenOrdersCtrlEvents, the IDispatch event interface the control calls by
 * DispId, with one delegate per method for managed subscribers. OnInitMenu returns a string to the
 * control through its out parameter. OnMenuCommand receives a MenuItem string. Both methods also
 * take a symbol and an IDispatch object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [Guid("694E871F-BA33-4228-A487-26DFE686E922")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _DMiroliaOpenOrdersCtrlEvents
    {
        [System.Runtime.InteropServices.DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
        /// <summary>
        /// pbstrMenuItemList is an out BSTR, so the handler must assign it, and the marshaler hands
        /// the string back to the calling control.
        /// </summary>
        [System.Runtime.InteropServices.DispId(327)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnInitMenu([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);
        [System.Runtime.InteropServices.DispId(328)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnMenuCommand([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] string MenuItem);
        /// <summary>
        /// DispIds 327 to 329 are shared with the same three methods on _DMiroliaOrderBookEvents.
        /// </summary>
        [System.Runtime.InteropServices.DispId(329)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnSymbolItemChanged([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
    }
}
