/*
 * Declares .NET views of COM interfaces so managed code can reach a COM server's accounts, open
 * orders, order entry, order histories, positions, strategy groups, routes and strategy legs
 * through early binding. The Guid attribute on each interface ties it to its COM counterpart. The
 * collection interfaces (all except IMiroliaPositionStrategyGroup) derive from IEnumerable and
 * expose a DispId -4 enumerator, which EnumeratorToEnumVariantMarshaler turns into an IEnumerator
 * so foreach can walk them. The order client's properties, and the Find-style methods, take and
 * return the Mirolia class types named throughout the file.
 */
namespace TordeRex
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType 0x1040 sets the FDual and FDispatchable bits of TypeLibTypeFlags, so the
    /// interface is dual: the runtime calls its members through vtable slots in the order they are
    /// written, and IDispatch callers use the DispId values. Reordering, inserting or removing a
    /// member changes which server function each call reaches. Every interface here uses the same
    /// flags.
    /// </summary>
    [ComImport, Guid("2A3CFC55-EA4E-4E72-97E6-A8B02723608D"), TypeLibType((short) 0x1040)]
    public interface IMiroliaAccount
    {
        /// <summary>
        /// There is no PreserveSig, so a failing HRESULT from the server is thrown as a
        /// COMException and the int result is the method's retval. The meaning of lIndex is set by
        /// the server.
        /// </summary>
        [DispId(11)]
        int get_CancelsToday([In] int lIndex);
        [DispId(12)]
        int get_SharesToday([In] int lIndex);
        [DispId(0x19)]
        bool IsOmnibusAccount();
        [DispId(0x1a)]
        void Load();
        /// <summary>
        /// The symbol goes across as a BSTR. Here and in every interface in this file, bool results
        /// and arguments marshal by default as VARIANT_BOOL.
        /// </summary>
        [DispId(0x23)]
        bool IsPermedForSymbol([In, MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
        [DispId(0x26)]
        bool IsDemoAccount();

        // Properties callers read; the declarations above list methods only.
        string Account { get; }
        /// <summary>
        /// These properties take vtable slots after the methods above, in the order written, so
        /// adding one in the middle shifts every later slot.
        /// </summary>
        enumAcctState State { get; }
        bool PermedForEquities { get; }
        bool PermedForFutures { get; }
        bool PermedForForex { get; }
    }

    [ComImport, Guid("09E78339-1410-4CBA-BEE2-345A4927534B"), TypeLibType((short) 0x1040)]
    public interface IMiroliaAccounts : IEnumerable
    {
        /// <summary>
        /// All four parts are separate BSTRs passed by position. They are all strings, so swapping
        /// two of them still compiles.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaAccount Find([In, MarshalAs(UnmanagedType.BStr)] string bstrBank, [MarshalAs(UnmanagedType.BStr)] string bstrBranch, [MarshalAs(UnmanagedType.BStr)] string bstrCustomer, [MarshalAs(UnmanagedType.BStr)] string bstrAccount);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaAccount FindBySemiDelimited([In, MarshalAs(UnmanagedType.BStr)] string bstrSemiDelimited);
        /// <summary>
        /// The server fills pNewSel as an out interface pointer, and the bool retval comes back
        /// with it.
        /// </summary>
        [DispId(6)]
        bool ShowSelectAcctDlg([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pInitial, bool bInsertAllItem, [MarshalAs(UnmanagedType.Interface)] out MiroliaAccount pNewSel);
        /// <summary>
        /// DispId -4 is DISPID_NEWENUM. The custom marshaler wraps the server's IEnumVARIANT as an
        /// IEnumerator, which lets foreach run through the IEnumerable base.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        /// <summary>
        /// Every collection interface in this file pairs LockItems and UnlockItems under DispIds
        /// 0xd0 and 0xd1.
        /// </summary>
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
        [DispId(7)]
        void LoadAll();
        [DispId(8)]
        void ClearCache();

        // Properties callers read; the declarations above list methods only.
        MiroliaAccount DefaultAccount { get; set; }
    }

    /// <summary>
    /// ShowChangeOrderDlg is the interface's only method. The order's details are read through the
    /// properties declared after it.
    /// </summary>
    [ComImport, Guid("B0A7492B-98C1-4A1C-BC62-F611EAFF97C6"), TypeLibType((short) 0x1040)]
    public interface IMiroliaOpenOrder
    {
        [DispId(1)]
        void ShowChangeOrderDlg();

        // Properties callers read; the declarations above list methods only.
        string OrderNumber { get; }
        string Symbol { get; }
        MiroliaAccount Account { get; }
        // The order as Submit or Replace gave it (codes of enumOrderValue), the route it went to
        // and the shares filled so far.
        int BuySell { get; }
        int Quantity { get; }
        int SharesFilled { get; }
        double Price { get; }
        double StopPrice { get; }
        int OrderType { get; }
        int TimeInForce { get; }
        string Market { get; }
    }

    /// <summary>
    /// Open orders can be looked up by token, by order number, or as the most recent order for an
    /// account and symbol. The two cancel methods return nothing, so a failure shows up only as a
    /// COMException.
    /// </summary>
    [ComImport, Guid("2397E987-F7AC-4EF1-8959-93299079FEE9"), TypeLibType((short) 0x1040)]
    public interface IMiroliaOpenOrders : IEnumerable
    {
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaOpenOrder FindByToken([In, MarshalAs(UnmanagedType.BStr)] string bstrToken);
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaOpenOrder FindByOrderNumber([In, MarshalAs(UnmanagedType.BStr)] string bstrOrdNum);
        [DispId(5)]
        void CancelAllByAcctSymbol([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct, [MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
        [DispId(6)]
        void CancelAll([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct);
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaOpenOrder FindMostRecentByAcctSymbol([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct, [MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
        /// <summary>
        /// This is the same DISPID_NEWENUM and marshaler pairing used by the account collection.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
    }

    /// <summary>
    /// Order entry goes through Submit, Cancel, Replace and SubmitStrategy. Each returns a bool and
    /// writes a message into a ref string. Accounts, OpenOrders, Positions and Routes hand out the
    /// collection types used elsewhere in the file.
    /// </summary>
    [ComImport, Guid("7B62962A-5706-438E-8D61-CF0E257E1C3E"), TypeLibType((short) 0x1040)]
    public interface IMiroliaOrderClient
    {
        [DispId(1)]
        void Connect();
        [DispId(2)]
        void Disconnect();
        /// <summary>
        /// The arguments are positional and typed only as int, double, string, DateTime and
        /// account, so this declaration must match the COM signature exactly. timeActivate and
        /// timeExpire marshal as OLE DATE values. pbstrRetMsg goes in as a BSTR and comes back
        /// replaced by the server's string, so callers pass a variable and read it after the call.
        /// </summary>
        [DispId(3)]
        bool Submit([In] int lBuySell, int lVolume, [MarshalAs(UnmanagedType.BStr)] string bstrSymbol, double dPrice, double dStopPrice, int lTif, int lCapacity, int lOrdType, int lVolType, int lDisplayQty, [MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct, [MarshalAs(UnmanagedType.BStr)] string bstrMarket, [MarshalAs(UnmanagedType.BStr)] string bstrPrefMMID, double dPriceOther, double dPriceOther2, DateTime timeActivate, DateTime timeExpire, int lExpMonth, int lExpYear, double dStrikePrice, [MarshalAs(UnmanagedType.BStr)] string bstrCondSymbol, int lCondType, double dCondPrice, int lGroupType, [MarshalAs(UnmanagedType.BStr)] string bstrGroupID, bool bManuallyPlaced, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrRetMsg);
        /// <summary>
        /// The order is named by its order-number string. The message is returned through the same
        /// ref BSTR as in Submit.
        /// </summary>
        [DispId(4)]
        bool Cancel([In, MarshalAs(UnmanagedType.BStr)] string bstrOrdNum, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrRetMsg);
        /// <summary>
        /// A single call carries the order number plus the new quantity, display quantity, order
        /// type, time in force, prices and condition. The ref message works as in Submit.
        /// </summary>
        [DispId(5)]
        bool Replace([In, MarshalAs(UnmanagedType.BStr)] string bstrOrdNum, int lQuantity, int lDisplayQty, int lOrdType, int lTif, double dPrice, double dStopPrice, double dPriceOther, double dPriceOther2, int lCondType, double dCondPrice, bool bManuallyPlaced, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrRetMsg);
        [DispId(6)]
        bool IsConnected();
        [DispId(0x11)]
        bool GotInitialLogonSucceed();
        /// <summary>
        /// The legs go across as one interface pointer, pLegs, rather than as separate arguments.
        /// The first argument is lOpenClose where Submit has lBuySell.
        /// </summary>
        [DispId(0x15)]
        bool SubmitStrategy([In] int lOpenClose, int lVolume, [MarshalAs(UnmanagedType.BStr)] string bstrUnderlier, double dPrice, int lTif, int lCapacity, int lOrdType, int lVolType, [MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct, [MarshalAs(UnmanagedType.BStr)] string bstrMarket, [MarshalAs(UnmanagedType.BStr)] string bstrCondSymbol, int lCondType, double dCondPrice, DateTime timeActivate, [MarshalAs(UnmanagedType.Interface)] MiroliaSubmitStrategyLegs pLegs, [MarshalAs(UnmanagedType.BStr), In, Out] ref string pbstrRetMsg);

        // Properties callers read; the declarations above list methods only.
        MiroliaAccounts Accounts { get; }
        MiroliaOpenOrders OpenOrders { get; }
        MiroliaPositions Positions { get; }
        MiroliaRoutes Routes { get; }
    }

    /// <summary>
    /// Only the enumerator and the lock pair are declared, so histories can be walked with foreach
    /// but have no lookup method.
    /// </summary>
    [ComImport, Guid("3AB83090-6DFF-44D8-B85F-F1634E6AAAFB"), TypeLibType((short) 0x1040)]
    public interface IMiroliaOrderHistories : IEnumerable
    {
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
    }

    /// <summary>
    /// Each closing action reports success as a bool retval, and any failing HRESULT still throws.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1040), Guid("B12209AA-62AB-4D7B-95AF-80622717E4F3")]
    public interface IMiroliaPosition
    {
        [DispId(13)]
        bool Close();
        [DispId(14)]
        bool ClosePartial([In] int lQuantity);
        /// <summary>
        /// TypeLibFunc 0x40 is the FHidden flag, which hides the method from type-library browsers
        /// without changing how it is called. The message comes back as an out BSTR next to the
        /// bool retval.
        /// </summary>
        [TypeLibFunc((short) 0x40), DispId(15)]
        bool GetClosingConfirmMsg([MarshalAs(UnmanagedType.BStr)] out string bstrConfirmMsg);
        [DispId(0x10)]
        void ShowClosePartDlg();
        [DispId(20)]
        bool CancelAndClose();

        // Properties callers read; the declarations above list methods only.
        MiroliaAccount Account { get; }
        string Symbol { get; }
        int AggregatePosition { get; }
        int CloseableShares { get; }
        int PendingBuyShares { get; }
        int PendingSellShares { get; }
        double AveragePrice2 { get; }
    }

    /// <summary>
    /// This interface neither derives from IEnumerable nor declares a DispId -4 enumerator, so
    /// foreach cannot run over it. Its legs are reached only through FindByLegSymbol.
    /// </summary>
    [ComImport, Guid("F0C57064-A8D5-4B46-BA18-D010E582A767"), TypeLibType((short) 0x1040)]
    public interface IMiroliaPositionStrategyGroup
    {
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaPositionStrategyLeg FindByLegSymbol([In, MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
    }

    /// <summary>
    /// Groups can be enumerated or found by symbol, with the symbol passed as a BSTR.
    /// </summary>
    [Guid("F0C57064-A8D5-4B46-BA18-D010E582A764"), ComImport, TypeLibType((short) 0x1040)]
    public interface IMiroliaPositionStrategyGroups : IEnumerable
    {
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaPositionStrategyGroup FindBySymbol([In, MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
    }

    [ComImport, Guid("AD195892-60DE-4206-BFDF-C8020512EC19"), TypeLibType((short) 0x1040)]
    public interface IMiroliaPositions : IEnumerable
    {
        /// <summary>
        /// A position is found by an account, passed as an interface pointer rather than its
        /// Account string, together with a symbol.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaPosition Find([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct, [In, MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
        /// <summary>
        /// CloseAll, and CancelAndClose further down, each act on one account per call and return
        /// nothing.
        /// </summary>
        [DispId(5)]
        void CloseAll([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct);
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
        [DispId(6)]
        void CancelAndClose([In, MarshalAs(UnmanagedType.Interface)] MiroliaAccount pAcct);
    }

    /// <summary>
    /// The three int checks take the same int type that Submit takes for lOrdType, lVolType and
    /// lTif. The exchange check takes a BSTR.
    /// </summary>
    [ComImport, Guid("F3EB0BF8-D235-42B5-BBFD-85E6444A615C"), TypeLibType((short) 0x1040)]
    public interface IMiroliaRoute
    {
        [DispId(0x17)]
        bool IsExchangeSupported([In, MarshalAs(UnmanagedType.BStr)] string bstrExchange);
        [DispId(0x18)]
        bool IsAllowableOrderType([In] int lOrdType);
        [DispId(0x19)]
        bool IsAllowableVolType([In] int lVolType);
        [DispId(0x1a)]
        bool IsAllowableTif([In] int lTif);

        // Properties callers read; the declarations above list methods only.
        string Name { get; }
    }

    /// <summary>
    /// A route is found by its name string. Otherwise the interface has only the enumerator and the
    /// lock pair.
    /// </summary>
    [ComImport, TypeLibType((short) 0x1040), Guid("A6049C98-6E53-4911-8B99-5B10C34563B9")]
    public interface IMiroliaRoutes : IEnumerable
    {
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaRoute Find([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
    }

    /// <summary>
    /// Legs can be enumerated, or found by leg symbol or by leg reference ID, both passed as BSTRs.
    /// </summary>
    [ComImport, Guid("F0C57064-A8D5-4B46-BA18-D010E582A772"), TypeLibType((short) 0x1040)]
    public interface IMiroliaStrategyLegs : IEnumerable
    {
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        IEnumerator GetEnumerator();
        [DispId(0xd0)]
        void LockItems();
        [DispId(0xd1)]
        void UnlockItems();
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaStrategyLeg FindByLegSymbol([In, MarshalAs(UnmanagedType.BStr)] string bstrSymbol);
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        MiroliaStrategyLeg FindByLegRefID([In, MarshalAs(UnmanagedType.BStr)] string bstrLegRefID);
    }
}
