/*
 * Declares the managed side of the preferences component: a ComImport class whose extern methods
 * the runtime forwards to the COM object, a struct of BSTR fields, and the enums these calls take
 * and return. Most getters are indexed property readers keyed by enumSecurityType or by a market
 * name string, so one DispId yields a separate value for each security type or market. Watchlists,
 * baskets and currency boards have rename, remove, name-check, name-list and current-item calls;
 * charts have only rename, remove and name-check. The component reports changes through the events
 * of its IMiroliaPrefsEvents source interface.
 */
namespace TelleRo
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using stdole;


    /// <summary>
    /// COM import of the preferences coclass; every member is an extern routed through the
    /// interface by DispId, so each DispId must match the component's type library or calls reach
    /// the wrong member.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None)]
    [Guid("D511D37B-6A4D-41BB-8F8E-BED0D2141BEC")]
    [ComSourceInterfaces("TelleRo.IMiroliaPrefsEvents\0\0")]
    [ComImport]
    public class MiroliaPrefsClass : IMiroliaPrefs, MiroliaPrefs, IMiroliaPrefsEvents_Event
    {
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void ShowPropertySheet([In] enumPrefsPage page);
        /// <summary>
        /// Only bSave carries [In], but for a by-value bool that attribute changes nothing, so both
        /// flags travel in only. The sole result is the returned bool, marshaled as a COM
        /// VARIANT_BOOL where -1 reads as true and 0 as false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern bool Serialize([In] bool bSave, bool bBlock);
        /// <summary>
        /// Each by-value string is copied into a fresh BSTR for the call and freed afterwards,
        /// whether or not it carries [In]; a null string arrives as a null BSTR. The same holds for
        /// every rename, remove and name-check call below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void RenameWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void AddMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern bool IsMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void RemoveMonitoredMMID([In, MarshalAs(UnmanagedType.BStr)] string bstrMMID);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern bool ValidateNewWatchName([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void RemoveWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// The font comes back as a COM interface pointer, wrapped in a runtime callable wrapper
        /// typed as IFontDisp. The index should lie in the real font range 0 to 16, since fontMAX
        /// (17) and fontILG (-1) are markers, not fonts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.Interface), ComAliasName("stdole.IFontDisp")]
        [DispId(13)]
        public virtual extern IFontDisp get_Font([In] enumFonts index);
        /// <summary>
        /// SpecialName together with the index argument makes this the getter of an indexed
        /// property, which cannot be read with property syntax on this class, so callers call
        /// get_ReserveShowQty(type) directly. The ids here are hex: 0x10 to 0x13 are 16 to 19.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x10)]
        public virtual extern int get_ReserveShowQty([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x11)]
        public virtual extern double get_SpinPrice([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x12)]
        public virtual extern int get_SpinQty([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x13)]
        public virtual extern int get_DefaultQty([In] enumSecurityType type);
        /// <summary>
        /// These three are keyed by a market name string instead of a security type, with ids 0x1b
        /// to 0x1d, that is 27 to 29. The two string results arrive as BSTRs, which the marshaler
        /// turns into managed strings and then frees.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x1b)]
        public virtual extern int get_TimeInForce([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x1c)]
        public virtual extern string get_OrderRoute([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        /// <summary>
        /// Here DispId comes before the return attribute, unlike the getter above; the order of
        /// attributes has no effect on the call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x1d)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_ClosingRoute([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x23)]
        public virtual extern double get_PriceMacro([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x24)]
        public virtual extern double get_PriceMicro([In] enumSecurityType type);
        /// <summary>
        /// The trailing getters use 0x2d to 0x2f, that is 45 to 47.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x2d)]
        public virtual extern double get_TrailingFixed([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x2e)]
        public virtual extern double get_TrailingPercent([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x2f)]
        public virtual extern int get_TrailingFormat([In] enumSecurityType type);
        /// <summary>
        /// Six TTO getters run from 0x36 to 0x3b, that is 54 to 59, each keyed by security type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x36)]
        public virtual extern double get_TTOUpperPercent([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x37)]
        public virtual extern double get_TTOLowerPercent([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x38)]
        public virtual extern double get_TTOUpperFixed([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x39)]
        public virtual extern double get_TTOLowerFixed([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x3a)]
        public virtual extern double get_TTOTargetPercent([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x3b)]
        public virtual extern double get_TTOStopPercent([In] enumSecurityType type);
        /// <summary>
        /// The names arrive as one BSTR, not as a list; the marshaler copies it into a managed
        /// string and frees the native copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x4b)]
        public virtual extern string GetWatchlistNames();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x4c)]
        public virtual extern bool IsCurrentWatchlist([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// Keyed by market like get_TimeInForce, at 0x4d, that is 77.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x4d)]
        public virtual extern int get_OrderType([In, MarshalAs(UnmanagedType.BStr)] string bstrMarket);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x4e)]
        public virtual extern int get_TTOFormat([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x4f)]
        public virtual extern double get_TTOStopFixed([In] enumSecurityType type);
        /// <summary>
        /// This id is written in decimal: 80 is 0x50, between 0x4f (79) above and 0x51 (81) below,
        /// so the ids from 77 to 81 have no gap.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(80)]
        public virtual extern double get_TTOTargetFixed([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x51)]
        public virtual extern int get_QuantityWarning([In] enumSecurityType type);
        /// <summary>
        /// The basket calls hold 0x57 to 0x5d, that is 87 to 93, with RemoveBasket written in
        /// decimal as 90 (0x5a); ids 91 and 92 are not used in this class.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x57)]
        public virtual extern string GetBasketNames();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x58)]
        public virtual extern bool IsCurrentBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x59)]
        public virtual extern void RenameBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(90)]
        public virtual extern void RemoveBasket([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x5d)]
        public virtual extern bool ValidateNewBasketName([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// The currency board calls take 0x5f to 0x63, that is 95 to 99, in a different order from
        /// the basket group, with rename first.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x5f)]
        public virtual extern void RenameFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        /// <summary>
        /// Name check for a new currency board before it is created.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x60)]
        public virtual extern bool ValidateNewFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x61)]
        public virtual extern void RemoveFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        [DispId(0x62)]
        public virtual extern string GetFXBoardNames();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x63)]
        public virtual extern bool IsCurrentFXBoard([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// Indexed by a plain int rather than an enum, so nothing here bounds the index; DispId 100
        /// is 0x64.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(100)]
        public virtual extern double get_FXSpreadLimit([In] int index);
        /// <summary>
        /// The chart calls use 0x73 to 0x75, that is 115 to 117.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x73)]
        public virtual extern void RemoveChart([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x74)]
        public virtual extern void RenameChart([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [MarshalAs(UnmanagedType.BStr)] string bstrNewName);
        /// <summary>
        /// Name check for a new chart name.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x75)]
        public virtual extern bool ValidateNewChart([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        /// <summary>
        /// OLE_COLOR comes back as a uint whose low three bytes hold red, green and blue starting
        /// from the lowest byte, so 0x000000FF is pure red and 0x00FF0000 pure blue. bsAcctName is
        /// the key and is sent as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: ComAliasName("stdole.OLE_COLOR")]
        [DispId(0x7b)]
        public virtual extern uint get_AccountAliasColor([MarshalAs(UnmanagedType.BStr)] string bsAcctName);
        /// <summary>
        /// The setter shares DispId 0x7b with get_AccountAliasColor, so COM treats the pair as one
        /// indexed property keyed by account name; changing either id splits them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x7b)]
        public virtual extern void set_AccountAliasColor([MarshalAs(UnmanagedType.BStr)] string bsAcctName, [ComAliasName("stdole.OLE_COLOR"), In] uint pVal);
        /// <summary>
        /// Keyed by a plain int order value rather than an account name, and returned in the same
        /// OLE_COLOR form; 0x7c is 124, just after the alias colour's 123.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: ComAliasName("stdole.OLE_COLOR")]
        [DispId(0x7c)]
        public virtual extern uint get_OrderColor(int lOrder);
        /// <summary>
        /// The ATR getters fill 0x7e to 0x87, that is 126 to 135, with 130 written in decimal. The
        /// interval value and interval type getters return plain ints.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x7e)]
        public virtual extern double get_TrailingPercentATR([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x7f)]
        public virtual extern int get_TrailingPercentATRIntervalValue([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x80)]
        public virtual extern int get_TrailingPercentATRIntervalType([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x81)]
        public virtual extern double get_TTOPercentATR([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(130)]
        public virtual extern int get_TTOPercentATRIntervalValue([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x83)]
        public virtual extern int get_TTOPercentATRIntervalType([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x84)]
        public virtual extern double get_TTOUpperPercentATR([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x85)]
        public virtual extern double get_TTOLowerPercentATR([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x86)]
        public virtual extern double get_TTOTargetPercentATR([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x87)]
        public virtual extern double get_TTOStopPercentATR([In] enumSecurityType type);
        /// <summary>
        /// 0x8b is 139 and the decimal 140 follows it; the stop-limit getters continue at 0x8d to
        /// 0x8f, that is 141 to 143.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x8b)]
        public virtual extern int get_ITSType([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(140)]
        public virtual extern double get_ITSAmount([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x8d)]
        public virtual extern bool get_UseStopLimitOffsetValue([In] enumSecurityType type);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x8e)]
        public virtual extern double get_StopLimitOffsetValue([In] enumSecurityType type);
        /// <summary>
        /// The enum result is the raw int sent by the component. C# enums accept any int, so a
        /// value outside sluILG to sluPips is not rejected and reaches callers as an unnamed
        /// number.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(0x8f)]
        public virtual extern enumStopLimitUnit get_StopLimitUnit([In] enumSecurityType type);

        // Events of IMiroliaPrefsEvents_Event, raised by the component.
        public virtual extern event IMiroliaPrefsEvents_OnPrefsChangedEventHandler OnPrefsChanged;
        /// <summary>
        /// Like OnPrefsChanged, each event is extern: adding a handler goes to the runtime, which
        /// connects it to the component's IMiroliaPrefsEvents source, and the handler runs when the
        /// component raises that event.
        /// </summary>
        public virtual extern event IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler OnWatchlistRemoved;
        public virtual extern event IMiroliaPrefsEvents_OnWatchlistAddedEventHandler OnWatchlistAdded;
        public virtual extern event IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler OnWatchlistRenamed;
        public virtual extern event IMiroliaPrefsEvents_OnBasketRemovedEventHandler OnBasketRemoved;
        public virtual extern event IMiroliaPrefsEvents_OnBasketAddedEventHandler OnBasketAdded;
        public virtual extern event IMiroliaPrefsEvents_OnBasketRenamedEventHandler OnBasketRenamed;
        /// <summary>
        /// Watchlists, baskets, currency boards and charts each have a removed, an added and a
        /// renamed event, matching the rename and remove calls above.
        /// </summary>
        public virtual extern event IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler OnFXBoardRemoved;
        public virtual extern event IMiroliaPrefsEvents_OnFXBoardAddedEventHandler OnFXBoardAdded;
        public virtual extern event IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler OnFXBoardRenamed;
        public virtual extern event IMiroliaPrefsEvents_OnChartRemovedEventHandler OnChartRemoved;
        public virtual extern event IMiroliaPrefsEvents_OnChartAddedEventHandler OnChartAdded;
        public virtual extern event IMiroliaPrefsEvents_OnChartRenamedEventHandler OnChartRenamed;
    }

    /// <summary>
    /// Sequential layout with Pack = 4 must match the native record; field order and the BStr
    /// marshaling decide how each string crosses the boundary.
    /// </summary>
    [Guid("E873BCF4-FA47-4036-92FC-53D85CAB0628")]
    [StructLayout(LayoutKind.Sequential, Pack = 4)]
    public struct WebData2
    {
        /// <summary>
        /// With three pointer-sized fields, the offsets are 0, 4 and 8 for 12 bytes in a 32-bit
        /// process, and 0, 8 and 16 for 24 bytes in a 64-bit one, since Pack = 4 adds no padding
        /// between fields of equal size.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)]
        public string ParentCaption;
        /// <summary>
        /// Each field is marshaled as its own BSTR, so a null string becomes a null pointer in that
        /// slot.
        /// </summary>
        [MarshalAs(UnmanagedType.BStr)]
        public string Caption;
        [MarshalAs(UnmanagedType.BStr)]
        public string URL;
    }

    /// <summary>
    /// There are only two kinds, 0 and 1, and no MAX bound, so a loop over the kinds ends at
    /// aitDay.
    /// </summary>
    [Guid("2A92F486-3587-4856-8DA1-BF5B56224ED1")]
    public enum enumATRIntervalType
    {
        /// <summary>
        /// The -1 member sits outside the real interval kinds, which start at zero.
        /// </summary>
        aitILG = -1,
        aitMinute = 0,
        aitDay = 1
    }

    [Guid("949B6BA3-B6CB-4B53-99D3-CC2BDAAA60DB")]
    public enum enumAutoCompleteType
    {
        /// <summary>
        /// As with the interval enum, -1 lies below the real kinds.
        /// </summary>
        acILG = -1,
        acSymbols = 0,
        acFXSymbols = 1,
        /// <summary>
        /// Count marker after the last real kind (two kinds, so 2); a new kind goes before it and
        /// bumps it.
        /// </summary>
        acMAX = 2
    }

    /// <summary>
    /// No [Flags] attribute is applied, so ToString on a combined value such as bsfExecutions |
    /// bsfRejects prints 10 rather than names, while 15 prints bsfALL.
    /// </summary>
    [Guid("30525DB0-F222-44BC-AD63-38BD5E4BEB21")]
    public enum enumBookShowFlags
    {
        /// <summary>
        /// Test a single bit with a mask: for a value of 6, (value &amp; bsfCancels) != 0 is true
        /// and (value &amp; bsfLiveEnter) != 0 is false.
        /// </summary>
        bsfLiveEnter = 1,
        bsfExecutions = 2,
        bsfCancels = 4,
        bsfRejects = 8,
        /// <summary>
        /// Union of the four flag bits above: 1 | 2 | 4 | 8 = 0x0F, so a new flag must also be
        /// added here to stay covered.
        /// </summary>
        bsfALL = 0x0F
    }

    [Guid("6E70142C-EE66-486F-B533-680312F4A6BC")]
    public enum enumBookViewOption
    {
        /// <summary>
        /// Members take implicit values 0 to 3 in declaration order, so inserting or reordering
        /// changes the numbers sent across COM.
        /// </summary>
        bvoNormal,
        bvoLiveOnly,
        bvoLiveExecuted,
        bvoSummary
    }
}
