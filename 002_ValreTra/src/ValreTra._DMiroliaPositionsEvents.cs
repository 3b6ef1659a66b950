/*
 * Declares the IDispatch event interface for positions and one delegate per event, eight of each,
 * whose parameters and marshaling match the interface members one to one. Calls arrive late-bound
 * through IDispatch, so the DispId on each member selects the method, not its order in the
 * interface, and the Guid identifies the interface to COM. Five of these DispIds equal those of
 * the same-named events in the watchlist event interface.
 */
namespace ValreTra
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("154CB2E8-6A64-44B0-8E95-B3D2BDB0AB7D"), TypeLibType(TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), ComImport]
    public interface _DMiroliaPositionsEvents
    {
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(300)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
        [DispId(313), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnManualSymbolFocusChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [DispId(303), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnOETemplateChanged(int NewTemplate);
        /// <summary>
        /// 0x143 is 323; hex and decimal DispIds are mixed here, so compare numeric values when
        /// matching members.
        /// </summary>
        [DispId(0x143), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnBrowseTo([MarshalAs(UnmanagedType.BStr)] string URL, [In, Out] ref bool pbHandled);
        /// <summary>
        /// ppDisp is an out parameter, so the handler supplies the dispatch object that is passed
        /// back to the raiser of the event.
        /// </summary>
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x144)]
        void OnOpenOptStrat([MarshalAs(UnmanagedType.IDispatch)] out object ppDisp);
        /// <summary>
        /// OnInitMenu takes the symbol and the selected position and returns the menu item list
        /// through an out BSTR; OnMenuCommand below receives the same two arguments plus a single
        /// MenuItem string.
        /// </summary>
        [DispId(0x147), MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnInitMenu([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelPos, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x148)]
        void OnMenuCommand([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelPos, [MarshalAs(UnmanagedType.BStr)] string MenuItem);
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall), DispId(0x149)]
        void OnSymbolItemChanged([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
    }

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnAccountChangedEventHandler([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnBrowseToEventHandler([MarshalAs(UnmanagedType.BStr)] string URL, [In, Out] ref bool pbHandled);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnInitMenuEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelPos, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnManualSymbolFocusChangedEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnMenuCommandEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelPos, [MarshalAs(UnmanagedType.BStr)] string MenuItem);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnOETemplateChangedEventHandler(int NewTemplate);

    /// <summary>
    /// Because ppDisp is out, every handler must assign it before returning; if several handlers
    /// are combined on one delegate, the caller sees the value from the last one invoked.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnOpenOptStratEventHandler([MarshalAs(UnmanagedType.IDispatch)] out object ppDisp);

    [ComVisible(false)]
    public delegate void _DMiroliaPositionsEvents_OnSymbolItemChangedEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
}
