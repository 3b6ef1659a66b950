// Stand-in for the broker's desktop software, which can't be had here: the accounts, orders,
// histories, positions and routes its order client hands out, and the lists that hold them.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using TordeRex;

namespace MiroliaDesktop
{
    public sealed class DesktopAccount : MiroliaAccount
    {
        /// <summary>
        /// What the account may trade, from the settings: Equities, Futures, Forex.
        /// </summary>
        internal string msMarkets = "";
        internal OrderClient moClient;

        internal DesktopAccount(string sAccount)
        {
            Account = sAccount;
        }

        public string Account { get; private set; }
        public enumAcctState State { get; internal set; }
        public bool PermedForEquities { get { return Permed("Equities"); } }
        public bool PermedForFutures { get { return Permed("Futures"); } }
        public bool PermedForForex { get { return Permed("Forex"); } }

        bool Permed(string sMarket)
        {
            return msMarkets.Split(',').Any(m => string.Equals(m.Trim(), sMarket, StringComparison.OrdinalIgnoreCase));
        }

        public bool IsPermedForSymbol(string bstrSymbol)
        {
            return Permed(Desktop.MarketOf(bstrSymbol));
        }

        /// <summary>
        /// Loads the account: OnAccountLoading, then OnAccountLoaded once it is open for trading.
        /// </summary>
        public void Load()
        {
            lock (Desktop.Lock)
            {
                moClient.LoadAccount(this);
            }
        }

        public int get_CancelsToday(int lIndex) { throw Desktop.NotHere(); }
        public int get_SharesToday(int lIndex) { throw Desktop.NotHere(); }
        public bool IsOmnibusAccount() { throw Desktop.NotHere(); }
        public bool IsDemoAccount() { throw Desktop.NotHere(); }
    }

    /// <summary>
    /// The accounts of one order client's session, in the order of the settings.
    /// </summary>
    public sealed class DesktopAccounts : MiroliaAccounts
    {
        readonly OrderClient moClient;

        internal DesktopAccounts(OrderClient oClient)
        {
            moClient = oClient;
        }

        List<DesktopAccount> Items()
        {
            lock (Desktop.Lock)
            {
                return Desktop.Accounts.Values.Where(a => a.moClient == moClient).ToList();
            }
        }

        public MiroliaAccount DefaultAccount
        {
            get { return moClient.moDefaultAccount; }
            set { lock (Desktop.Lock) { moClient.SetDefaultAccount((DesktopAccount)value); } }
        }

        /// <summary>
        /// Finds an account by its name, alone or as the last part of a semicolon-delimited
        /// bank;branch;customer;account string; null when there is none.
        /// </summary>
        public MiroliaAccount FindBySemiDelimited(string bstrSemiDelimited)
        {
            string sAccount = (bstrSemiDelimited ?? "").Split(';').Last().Trim();
            return Items().FirstOrDefault(a => string.Equals(a.Account, sAccount, StringComparison.OrdinalIgnoreCase));
        }

        public IEnumerator GetEnumerator()
        {
            return Items().GetEnumerator();
        }

        public MiroliaAccount Find(string bstrBank, string bstrBranch, string bstrCustomer, string bstrAccount) { throw Desktop.NotHere(); }
        public bool ShowSelectAcctDlg(MiroliaAccount pInitial, bool bInsertAllItem, out MiroliaAccount pNewSel) { throw Desktop.NotHere(); }
        public void LockItems() { throw Desktop.NotHere(); }
        public void UnlockItems() { throw Desktop.NotHere(); }
        public void LoadAll() { throw Desktop.NotHere(); }
        public void ClearCache() { throw Desktop.NotHere(); }
    }

    public sealed class DesktopOrder : MiroliaOpenOrder
    {
        internal readonly DesktopAccount moAccount;
        internal readonly int mnBuySell;
        internal int mnQuantity, mnOrdType, mnTif, mnFilled;
        internal double mdPrice, mdStopPrice, mdPriceOther;
        /// <summary>
        /// A stop limit order whose stop was reached; the best price a trailing stop has seen.
        /// </summary>
        internal bool mbTriggered;
        internal double mdBest;
        internal bool mbOpen = true;

        internal DesktopOrder(string sOrderNumber, DesktopAccount oAccount, string sSymbol, int nBuySell)
        {
            OrderNumber = sOrderNumber;
            moAccount = oAccount;
            Symbol = sSymbol;
            mnBuySell = nBuySell;
        }

        public string OrderNumber { get; private set; }
        public string Symbol { get; private set; }
        public MiroliaAccount Account { get { return moAccount; } }
        public int BuySell { get { return mnBuySell; } }
        public int Quantity { get { return mnQuantity; } }
        public int SharesFilled { get { return mnFilled; } }
        public double Price { get { return mdPrice; } }
        public double StopPrice { get { return mdStopPrice; } }
        public int OrderType { get { return mnOrdType; } }
        public int TimeInForce { get { return mnTif; } }
        public string Market { get; internal set; }

        internal void Change(int nQuantity, int nOrdType, int nTif, double dPrice, double dStopPrice, double dPriceOther)
        {
            mnQuantity = nQuantity;
            mnOrdType = nOrdType;
            mnTif = nTif;
            mdPrice = dPrice;
            mdStopPrice = dStopPrice;
            mdPriceOther = dPriceOther;
            mbTriggered = false;
            mdBest = 0.0;
        }

        /// <summary>
        /// Why the desktop refuses an order with these values, or null: the side and type must be
        /// known, the quantity above zero, and the prices the type needs above zero.
        /// </summary>
        internal static string Fault(int nBuySell, int nQuantity, int nOrdType, double dPrice, double dStopPrice, double dPriceOther)
        {
            if (nBuySell != (int)enumOrderValue.ovBuy && nBuySell != (int)enumOrderValue.ovSell && nBuySell != (int)enumOrderValue.ovSellShort) return "Unknown side " + nBuySell + ".";
            if (nQuantity <= 0) return "The quantity must be above zero.";
            switch ((enumOrderValue)nOrdType)
            {
                case enumOrderValue.ovMarket: return null;
                case enumOrderValue.ovLimit: return dPrice > 0 ? null : "A limit order needs a limit price.";
                case enumOrderValue.ovStop: return dStopPrice > 0 ? null : "A stop order needs a stop price.";
                case enumOrderValue.ovStopLimit: return dPrice > 0 && dStopPrice > 0 ? null : "A stop limit order needs a stop and a limit price.";
                case enumOrderValue.ovTrailingStop: return dPriceOther > 0 ? null : "A trailing stop needs a trailing distance.";
                default: return "Unknown order type " + nOrdType + ".";
            }
        }

        public void ShowChangeOrderDlg() { throw Desktop.NotHere(); }
    }

    public sealed class DesktopHistory : MiroliaOrderHistory
    {
        internal DesktopHistory(DesktopOrder oOrder, enumHistoryEvent nEvent, double dPrice, string sMessage)
        {
            OrderNumber = oOrder.OrderNumber;
            BuySell = nEvent == enumHistoryEvent.heCancel ? 0 : oOrder.mnBuySell;
            Event = (int)nEvent;
            Price = dPrice;
            Quantity = oOrder.mnQuantity;
            SharesFilled = oOrder.mnFilled;
            Message = sMessage;
        }

        public string OrderNumber { get; private set; }
        public int BuySell { get; private set; }
        public int Event { get; private set; }
        public double Price { get; private set; }
        public int Quantity { get; private set; }
        public int SharesFilled { get; private set; }
        public string Message { get; private set; }
    }

    public sealed class DesktopPosition : MiroliaPosition
    {
        internal readonly DesktopAccount moAccount;
        int mnQuantity;
        double mdAveragePrice;

        internal DesktopPosition(DesktopAccount oAccount, string sSymbol)
        {
            moAccount = oAccount;
            Symbol = sSymbol;
        }

        public MiroliaAccount Account { get { return moAccount; } }
        public string Symbol { get; private set; }
        public int AggregatePosition { get { return mnQuantity; } }
        public int CloseableShares { get { return mnQuantity; } }
        public double AveragePrice2 { get { return mdAveragePrice; } }
        public int PendingBuyShares { get { return Pending(true); } }
        public int PendingSellShares { get { return Pending(false); } }

        int Pending(bool bBuy)
        {
            return Desktop.Orders.Where(o => o.mbOpen && o.moAccount == moAccount && string.Equals(o.Symbol, Symbol, StringComparison.OrdinalIgnoreCase)
                                           && (o.mnBuySell == (int)enumOrderValue.ovBuy) == bBuy).Sum(o => o.mnQuantity);
        }

        /// <summary>
        /// Adds a signed fill: the average price moves while the position grows, stays while it
        /// shrinks, and starts at the fill price when the position turns from long to short or back.
        /// </summary>
        internal void Add(int nQuantity, double dPrice)
        {
            int nNew = mnQuantity + nQuantity;
            if (mnQuantity == 0 || Math.Sign(nNew) != Math.Sign(mnQuantity))
            {
                mdAveragePrice = nNew == 0 ? 0.0 : dPrice;
            }
            else if (Math.Abs(nNew) > Math.Abs(mnQuantity))
            {
                mdAveragePrice = (mdAveragePrice * mnQuantity + dPrice * nQuantity) / nNew;
            }
            mnQuantity = nNew;
        }

        public bool Close() { throw Desktop.NotHere(); }
        public bool ClosePartial(int lQuantity) { throw Desktop.NotHere(); }
        public bool GetClosingConfirmMsg(out string bstrConfirmMsg) { throw Desktop.NotHere(); }
        public void ShowClosePartDlg() { throw Desktop.NotHere(); }
        public bool CancelAndClose() { throw Desktop.NotHere(); }
    }

    public sealed class DesktopRoute : MiroliaRoute
    {
        internal DesktopRoute(string sName)
        {
            Name = sName;
        }

        public string Name { get; private set; }

        public bool IsExchangeSupported(string bstrExchange) { throw Desktop.NotHere(); }
        public bool IsAllowableVolType(int lVolType) { throw Desktop.NotHere(); }

        /// <summary>
        /// Every route takes the order types the desktop fills (market, limit, stop, stop limit,
        /// trailing stop) and its four times in force.
        /// </summary>
        public bool IsAllowableOrderType(int lOrdType)
        {
            return lOrdType >= (int)enumOrderValue.ovMarket && lOrdType <= (int)enumOrderValue.ovTrailingStop;
        }

        public bool IsAllowableTif(int lTif)
        {
            return lTif >= (int)enumOrderValue.ovDay && lTif <= (int)enumOrderValue.ovFOK;
        }
    }

    /// <summary>
    /// A snapshot of open orders, positions or routes, taken when the order client hands it out.
    /// </summary>
    public sealed class DesktopList : MiroliaOpenOrders, MiroliaPositions, MiroliaRoutes
    {
        readonly List<object> mcolItems;

        internal DesktopList(IEnumerable<object> colItems)
        {
            lock (Desktop.Lock)
            {
                mcolItems = colItems.ToList();
            }
        }

        public IEnumerator GetEnumerator()
        {
            return mcolItems.GetEnumerator();
        }

        public MiroliaOpenOrder FindByToken(string bstrToken) { throw Desktop.NotHere(); }
        public MiroliaOpenOrder FindByOrderNumber(string bstrOrdNum) { throw Desktop.NotHere(); }
        public void CancelAllByAcctSymbol(MiroliaAccount pAcct, string bstrSymbol) { throw Desktop.NotHere(); }
        public void CancelAll(MiroliaAccount pAcct) { throw Desktop.NotHere(); }
        public MiroliaOpenOrder FindMostRecentByAcctSymbol(MiroliaAccount pAcct, string bstrSymbol) { throw Desktop.NotHere(); }
        public MiroliaPosition Find(MiroliaAccount pAcct, string bstrSymbol) { throw Desktop.NotHere(); }
        public void CloseAll(MiroliaAccount pAcct) { throw Desktop.NotHere(); }
        public void CancelAndClose(MiroliaAccount pAcct) { throw Desktop.NotHere(); }
        public MiroliaRoute Find(string bstrName) { throw Desktop.NotHere(); }
        public void LockItems() { throw Desktop.NotHere(); }
        public void UnlockItems() { throw Desktop.NotHere(); }
    }
}
