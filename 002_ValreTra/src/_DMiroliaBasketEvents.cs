/*
 * Declares _DMiroliaBasketEvents, the event interface the control calls through IDispatch. Each
 * method's DispId must equal the number the control raises. Four delegate types with matching
 * signatures carry the same arguments on to managed handlers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace ValreTra
{
    [Guid("7DF98137-18EF-4371-8B08-77A533528AD0")]
[InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
[TypeLibType(TypeLibTypeFlags.FDispatchable)]
    [ComImport()]
    public interface _DMiroliaBasketEvents
    {
        [System.Runtime.InteropServices.DispId(314)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnBasketChanged([MarshalAs(UnmanagedType.BStr)] string NewBasket);
        /// <summary>
        /// pNewAccount arrives as a runtime callable wrapper over an IDispatch pointer, and DispId
        /// 300 is the same on every event interface here that declares OnAccountChanged.
        /// </summary>
        [System.Runtime.InteropServices.DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAccount);
        [System.Runtime.InteropServices.DispId(313)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnManualSymbolFocusChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [System.Runtime.InteropServices.DispId(329)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnSymbolItemChanged([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
    }
}
