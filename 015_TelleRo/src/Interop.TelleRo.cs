/*
 * Declares the managed COM views of a native preferences object: IMiroliaPrefs, through which
 * callers query and change settings, and IMiroliaPrefsEvents, a dispatch-only interface of
 * notifications keyed by item name. Neither interface has a managed body. Every member is an
 * InternalCall runtime stub, so each call is marshaled straight to the COM object behind the
 * runtime callable wrapper. Strings cross as BSTRs and most settings getters take an enum or
 * market string as their index. The named items (watchlists, baskets, FX boards, charts) share one
 * pattern of operations here, matched by Removed, Added and Renamed notifications on the event
 * interface.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace TelleRo
{
    /// <summary>
    /// ComImport means instances come only from COM, and the Guid is the IID used when casting a
    /// wrapper to this type. With no InterfaceType attribute the interface is treated as dual.
    /// Calls therefore bind by vtable slot in declaration order, so inserting, removing or
    /// reordering members here shifts every later slot and makes calls land on the wrong native
    /// method. Without PreserveSig, a failing HRESULT from any member is thrown as an exception,
    /// and the native retval becomes the C# return value.
    /// </summary>
    [ComImport, TypeLibType(4160), Guid("94EDCCFF-7C93-4C7A-B1A1-C01E5872663F")]
    public interface IMiroliaPrefs
    {
        /// <summary>
        /// InternalCall with MethodCodeType.Runtime leaves the body to the runtime's COM call stub,
        /// and every member below follows that pattern. The page value is passed by value as the
        /// enum's integer.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(1)]
        void ShowPropertySheet([In] enumPrefsPage page);
        /// <summary>
        /// In COM interop, bool parameters and bool returns marshal as VARIANT_BOOL by default.
        /// [In] on a by-value parameter matches the default, so bSave and bBlock marshal the same
        /// way.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(2)]
        bool Serialize([In] bool bSave, bool bBlock);
        /// <summary>
        /// Each string is copied into a BSTR for the call and freed by the marshaler afterwards.
        /// The old name comes first, the same order the rename notification uses.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(3)]
        void RenameWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(4)]
        void AddMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(5)]
        bool IsMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(6)]
        void RemoveMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(7)]
        bool ValidateNewWatchName([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(8)]
        void RemoveWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// The returned interface pointer is wrapped in a runtime callable wrapper typed as
        /// stdole.IFontDisp. The project therefore needs the stdole interop assembly. The wrapper
        /// keeps a COM reference alive until it is released or collected.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(13)]
        [return: MarshalAs(UnmanagedType.Interface)]
        [return: ComAliasName("stdole.IFontDisp")]
        stdole.IFontDisp get_Font([In] enumFonts index);
        /// <summary>
        /// C# cannot declare a property with a parameter in an interface, so each indexed COM
        /// property getter appears as a plain get_ method taking its index. Most getters from here
        /// on are indexed by enumSecurityType.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(16)]
        int get_ReserveShowQty([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(17)]
        double get_SpinPrice([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(18)]
        int get_SpinQty([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(19)]
        int get_DefaultQty([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(27)]
        int get_TimeInForce([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(28)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_OrderRoute([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(29)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string get_ClosingRoute([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(35)]
        double get_PriceMacro([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(36)]
        double get_PriceMicro([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(45)]
        double get_TrailingFixed([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(46)]
        double get_TrailingPercent([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(47)]
        int get_TrailingFormat([In] enumSecurityType type);
        /// <summary>
        /// The TTO upper and lower values come in percent and fixed variants, all doubles indexed
        /// by security type.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(54)]
        double get_TTOUpperPercent([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(55)]
        double get_TTOLowerPercent([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(56)]
        double get_TTOUpperFixed([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(57)]
        double get_TTOLowerFixed([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(58)]
        double get_TTOTargetPercent([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(59)]
        double get_TTOStopPercent([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(75)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetWatchlistNames();
        /// <summary>
        /// IsCurrentWatchlist, like the other IsCurrent methods, compares by name and returns a
        /// VARIANT_BOOL marshaled to bool.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(76)]
        bool IsCurrentWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(77)]
        int get_OrderType([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        /// <summary>
        /// Returns a raw int. How it maps to a format is not expressed by any enum here.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(78)]
        int get_TTOFormat([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(79)]
        double get_TTOStopFixed([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(80)]
        double get_TTOTargetFixed([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(81)]
        int get_QuantityWarning([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(87)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetBasketNames();
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(88)]
        bool IsCurrentBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(89)]
        void RenameBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(90)]
        void RemoveBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(93)]
        bool ValidateNewBasketName([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// The FX board members repeat the same name-based pattern, with their validation method
        /// named ValidateNewFXBoard.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(95)]
        void RenameFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(96)]
        bool ValidateNewFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(97)]
        void RemoveFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(98)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetFXBoardNames();
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(99)]
        bool IsCurrentFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// Takes a plain int index rather than an enum. Nothing on the managed side checks its
        /// range, so the value reaches the native method unchanged.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(100)]
        double get_FXSpreadLimit([In] int index);
        /// <summary>
        /// Charts have remove, rename and validate members taking BSTR names, in the same argument
        /// order as the other families.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(115)]
        void RemoveChart([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(116)]
        void RenameChart([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(117)]
        bool ValidateNewChart([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// get_AccountAliasColor and set_AccountAliasColor form a property get/put pair sharing
        /// DispId 123, yet they occupy two vtable slots with the getter first. Swapping them would
        /// swap the native calls. U4 passes the uint as an unsigned 32-bit value without
        /// conversion.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(123)]
        [return: MarshalAs(UnmanagedType.U4)]
        uint get_AccountAliasColor([MarshalAs(UnmanagedType.BStr)] string bsAcctName);
        /// <summary>
        /// The account name is the property index and pVal is the value being written.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(123)]
        void set_AccountAliasColor([MarshalAs(UnmanagedType.BStr)] string bsAcctName, [In, MarshalAs(UnmanagedType.U4)] uint pVal);
        /// <summary>
        /// Takes a by-value int without [In], which marshals identically, and returns a 32-bit
        /// unsigned value like the account color.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(124)]
        [return: MarshalAs(UnmanagedType.U4)]
        uint get_OrderColor(int lOrder);
        /// <summary>
        /// The ATR-based trailing settings come as a double amount plus two ints for interval value
        /// and type, and the TTO ATR members use the same shape.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(126)]
        double get_TrailingPercentATR([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(127)]
        int get_TrailingPercentATRIntervalValue([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(128)]
        int get_TrailingPercentATRIntervalType([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(129)]
        double get_TTOPercentATR([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(130)]
        int get_TTOPercentATRIntervalValue([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(131)]
        int get_TTOPercentATRIntervalType([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(132)]
        double get_TTOUpperPercentATR([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(133)]
        double get_TTOLowerPercentATR([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(134)]
        double get_TTOTargetPercentATR([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(135)]
        double get_TTOStopPercentATR([In] enumSecurityType type);
        /// <summary>
        /// ITSType returns a raw int and ITSAmount a double, both indexed by security type.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(139)]
        int get_ITSType([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(140)]
        double get_ITSAmount([In] enumSecurityType type);
        /// <summary>
        /// Returns VARIANT_BOOL marshaled to bool and pairs with the offset value and unit getters
        /// that follow.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(141)]
        bool get_UseStopLimitOffsetValue([In] enumSecurityType type);
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(142)]
        double get_StopLimitOffsetValue([In] enumSecurityType type);
        /// <summary>
        /// The returned value is marshaled by the underlying integer type of enumStopLimitUnit, so
        /// that type must keep the size the native method returns.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(143)]
        enumStopLimitUnit get_StopLimitUnit([In] enumSecurityType type);
    }

    /// <summary>
    /// InterfaceIsIDispatch makes this a pure dispinterface. Each call goes through
    /// IDispatch::Invoke and is routed by its DispId, not by declaration order, so the DispIds 1 to
    /// 13 are what bind each method. The Guid identifies the interface as for IMiroliaPrefs.
    /// </summary>
    [ComImport]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [Guid("228F441E-6FCD-4716-AD82-4ADB06CD8A12")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface IMiroliaPrefsEvents{
        /// <summary>
        /// PreserveSig keeps each void signature as declared, so no HRESULT is translated into an
        /// exception. The general change notice carries no arguments.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(1)]
        void OnPrefsChanged();
        /// <summary>
        /// OnWatchlistRemoved and OnWatchlistAdded receive only the affected name as a BSTR.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(2)]
        void OnWatchlistRemoved([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(3)]
        void OnWatchlistAdded([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// The old name comes first and the new name second, the same order as the Rename methods
        /// on IMiroliaPrefs.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(4)]
        void OnWatchlistRenamed([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        /// <summary>
        /// The basket notifications use DispIds 5 to 7 in the same removed, added, renamed order as
        /// the watchlist ones.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(5)]
        void OnBasketRemoved([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(6)]
        void OnBasketAdded([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(7)]
        void OnBasketRenamed([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        /// <summary>
        /// The FX board notifications continue the pattern with DispIds 8 to 10.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(8)]
        void OnFXBoardRemoved([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(9)]
        void OnFXBoardAdded([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(10)]
        void OnFXBoardRenamed([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        /// <summary>
        /// The chart notifications take DispIds 11 to 13. A renamed notification again passes the
        /// old name before the new one.
        /// </summary>
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(11)]
        void OnChartRemoved([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(12)]
        void OnChartAdded([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [PreserveSig]
        [MethodImpl(MethodImplOptions.PreserveSig | MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(13)]
        void OnChartRenamed([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
    }

    /// <summary>
    /// The parameter and its BStr marshaling match IMiroliaPrefsEvents.OnBasketAdded, so a handler
    /// of this type can receive that event's name unchanged. ComVisible(false) keeps the delegate
    /// out of any exported type library.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnBasketAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
}
