/*
 * Declares two dispatch interfaces: the six watchlist events, which the delegates declared
 * alongside the view flags match, and a hidden interface of five watchlist operations called
 * late-bound by DispId. Event DispIds 300, 303, 313, 0x143 and 0x149 match those of the same-named
 * position events, while 314 for OnWatchlistChanged appears only here.
 */
namespace ValreTra
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("5CF9247A-0F55-4F48-A202-075DAAA3AB7D"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable), ComImport]
    public interface _DMiroliaWatchEvents
    {
        [DispId(314)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnWatchlistChanged([MarshalAs(UnmanagedType.BStr)] string NewList);
        [DispId(313)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnManualSymbolFocusChanged([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [DispId(300)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnAccountChanged([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
        [DispId(303)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnOETemplateChanged(int NewTemplate);
        [DispId(0x143)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnBrowseTo([MarshalAs(UnmanagedType.BStr)] string URL, [In, Out] ref bool pbHandled);
        /// <summary>
        /// bMouse is a plain bool with no MarshalAs, so it uses the default marshaling for bool
        /// parameters.
        /// </summary>
        [DispId(0x149)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void OnSymbolItemChanged([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);
    }

    /// <summary>
    /// FHidden marks the interface as hidden in the type library, but calls still go through
    /// IDispatch using the DispIds below.
    /// </summary>
    [TypeLibType(TypeLibTypeFlags.FHidden | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), Guid("0D12AA0E-DC7A-46C5-AAAC-980C875B9DD0"), ComImport]
    public interface _DMiroliaWatch
    {
        [DispId(202)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void AddSymbol([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [DispId(203)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RemoveSymbol([MarshalAs(UnmanagedType.BStr)] string Symbol);
        [DispId(204)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void SetDefaultWatchlist();
        [DispId(205)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        void RenameWatchlist([MarshalAs(UnmanagedType.BStr)] string NewName);
        /// <summary>
        /// The return value is marshaled from a BSTR into a managed string, and GetExportData is
        /// the only member of this interface that returns a value.
        /// </summary>
        [DispId(211)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall)]
        string GetExportData();
    }
}
