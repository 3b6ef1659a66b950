// Stand-in for the broker's desktop software, which can't be had here: its order client, with the
// accounts, open orders, positions and routes it hands out, and the order life cycle (submit,
// acknowledge, fill against the given prices, reject, cancel, replace) told through its events.
using System;
using System.Linq;
using TordeRex;

namespace MiroliaDesktop
{
    public sealed class OrderClient : MiroliaOrderClient
    {
        readonly ComMgr moMgr;
        bool mbConnected;
        internal DesktopAccount moDefaultAccount;

        internal OrderClient(ComMgr oMgr)
        {
            moMgr = oMgr;
        }

        public MiroliaAccounts Accounts { get { return new DesktopAccounts(this); } }
        public MiroliaOpenOrders OpenOrders { get { return new DesktopList(Desktop.Orders.Where(o => o.mbOpen && o.moAccount.moClient == this)); } }
        public MiroliaPositions Positions { get { return new DesktopList(Desktop.Positions.Where(p => p.moAccount.moClient == this)); } }
        public MiroliaRoutes Routes { get { return new DesktopList(Desktop.Routes); } }

        internal void LogOn()
        {
            mbConnected = true;
            OnConnect?.Invoke(0);
            OnLogonSucceed?.Invoke();
        }

        internal void LogOff()
        {
            mbConnected = false;
            OnClose?.Invoke(0);
        }

        public void Connect()
        {
            if (Desktop.Session == moMgr && !mbConnected) LogOn();
        }

        /// <summary>
        /// Logs the session off: the order and the quote server close.
        /// </summary>
        public void Disconnect()
        {
            moMgr.Logoff();
        }

        public bool IsConnected()
        {
            return mbConnected;
        }

        internal void LoadAccount(DesktopAccount oAccount)
        {
            oAccount.State = enumAcctState.asLoading;
            OnAccountLoading?.Invoke(oAccount);
            oAccount.State = enumAcctState.asLoaded;
            OnAccountLoaded?.Invoke(oAccount);
        }

        internal void SetDefaultAccount(DesktopAccount oAccount)
        {
            if (oAccount == moDefaultAccount) return;
            moDefaultAccount = oAccount;
            OnDefaultAccountChanged?.Invoke(oAccount);
        }

        /// <summary>
        /// Refuses (false) only when not logged on or the account is not one of this session's.
        /// Otherwise the order is told through OnSubmit, then rejected (OnHistoryAdded with the
        /// reason, OnRemove) or acknowledged and matched at once against the last price. An IOC or
        /// FOK order that does not fill at once is cancelled. pbstrRetMsg gets the order number.
        /// </summary>
        public bool Submit(int lBuySell, int lVolume, string bstrSymbol, double dPrice, double dStopPrice, int lTif, int lCapacity, int lOrdType, int lVolType, int lDisplayQty, MiroliaAccount pAcct, string bstrMarket, string bstrPrefMMID, double dPriceOther, double dPriceOther2, DateTime timeActivate, DateTime timeExpire, int lExpMonth, int lExpYear, double dStrikePrice, string bstrCondSymbol, int lCondType, double dCondPrice, int lGroupType, string bstrGroupID, bool bManuallyPlaced, ref string pbstrRetMsg)
        {
            lock (Desktop.Lock)
            {
                DesktopAccount oAccount = pAcct as DesktopAccount;
                if (!mbConnected)
                {
                    pbstrRetMsg = "Not logged on to the order server.";
                    return false;
                }
                if (oAccount == null || oAccount.moClient != this)
                {
                    pbstrRetMsg = "Unknown account.";
                    return false;
                }
                var oOrder = new DesktopOrder(Desktop.NextOrderNumber(), oAccount, bstrSymbol, lBuySell);
                oOrder.Change(lVolume, lOrdType, lTif, dPrice, dStopPrice, dPriceOther);
                oOrder.Market = bstrMarket;
                Desktop.Orders.Add(oOrder);
                pbstrRetMsg = oOrder.OrderNumber;
                string sReject = DesktopOrder.Fault(lBuySell, lVolume, lOrdType, dPrice, dStopPrice, dPriceOther)
                    ?? (oAccount.IsPermedForSymbol(bstrSymbol) ? null : "Account " + oAccount.Account + " may not trade " + bstrSymbol + ".")
                    ?? (Desktop.Routes.Any(r => string.Equals(r.Name, bstrMarket, StringComparison.OrdinalIgnoreCase)) ? null : "Unknown route '" + bstrMarket + "'.");
                if (sReject != null) oOrder.mbOpen = false;
                OnSubmit?.Invoke(oOrder);
                if (sReject != null)
                {
                    OnHistoryAdded?.Invoke(new DesktopHistory(oOrder, enumHistoryEvent.heReject, 0.0, sReject));
                    OnRemove?.Invoke(oOrder);
                    return true;
                }
                OnAcknowledge?.Invoke(oOrder);
                Match(oOrder);
                if (oOrder.mbOpen && (lTif == (int)enumOrderValue.ovIOC || lTif == (int)enumOrderValue.ovFOK)) Close(oOrder, "Not filled at once.");
                return true;
            }
        }

        public bool Cancel(string bstrOrdNum, ref string pbstrRetMsg)
        {
            lock (Desktop.Lock)
            {
                DesktopOrder oOrder = Find(bstrOrdNum);
                if (oOrder == null || !oOrder.mbOpen)
                {
                    pbstrRetMsg = "Order " + bstrOrdNum + " is not open.";
                    if (oOrder != null) OnCancelRejected?.Invoke(oOrder);
                    return false;
                }
                OnCancelPlaced?.Invoke(oOrder);
                Close(oOrder, "Cancelled.");
                return true;
            }
        }

        /// <summary>
        /// Changes quantity, type, time in force and prices of an open order and matches it again;
        /// a closed order or invalid values give OnReplaceRejected and false.
        /// </summary>
        public bool Replace(string bstrOrdNum, int lQuantity, int lDisplayQty, int lOrdType, int lTif, double dPrice, double dStopPrice, double dPriceOther, double dPriceOther2, int lCondType, double dCondPrice, bool bManuallyPlaced, ref string pbstrRetMsg)
        {
            lock (Desktop.Lock)
            {
                DesktopOrder oOrder = Find(bstrOrdNum);
                string sFault = oOrder == null || !oOrder.mbOpen ? "Order " + bstrOrdNum + " is not open." : DesktopOrder.Fault(oOrder.mnBuySell, lQuantity, lOrdType, dPrice, dStopPrice, dPriceOther);
                if (sFault != null)
                {
                    pbstrRetMsg = sFault;
                    if (oOrder != null) OnReplaceRejected?.Invoke(oOrder);
                    return false;
                }
                oOrder.Change(lQuantity, lOrdType, lTif, dPrice, dStopPrice, dPriceOther);
                OnReplacePlaced?.Invoke(oOrder);
                Match(oOrder);
                return true;
            }
        }

        DesktopOrder Find(string sOrderNumber)
        {
            return Desktop.Orders.FirstOrDefault(o => o.OrderNumber == sOrderNumber && o.moAccount.moClient == this);
        }

        void Close(DesktopOrder oOrder, string sReason)
        {
            oOrder.mbOpen = false;
            OnHistoryAdded?.Invoke(new DesktopHistory(oOrder, enumHistoryEvent.heCancel, 0.0, sReason));
            OnRemove?.Invoke(oOrder);
        }

        /// <summary>
        /// Fills the whole order at the last price when that price reaches it: a market order at
        /// once, a limit order at or better than its limit, a stop order once the price reaches the
        /// stop (a stop limit then as a limit order), a trailing stop once the price turns back by
        /// dPriceOther from its best since the order was placed.
        /// </summary>
        internal void Match(DesktopOrder oOrder)
        {
            double dLast = Desktop.LastPrice(oOrder.Symbol);
            if (!oOrder.mbOpen || dLast <= 0) return;
            bool bBuy = oOrder.mnBuySell == (int)enumOrderValue.ovBuy;
            Func<double, bool> bReached = dLevel => bBuy ? dLast >= dLevel : dLast <= dLevel;
            Func<double, bool> bWithin = dLimit => bBuy ? dLast <= dLimit : dLast >= dLimit;
            switch ((enumOrderValue)oOrder.mnOrdType)
            {
                case enumOrderValue.ovLimit:
                    if (!bWithin(oOrder.mdPrice)) return;
                    break;
                case enumOrderValue.ovStop:
                    if (!bReached(oOrder.mdStopPrice)) return;
                    break;
                case enumOrderValue.ovStopLimit:
                    oOrder.mbTriggered = oOrder.mbTriggered || bReached(oOrder.mdStopPrice);
                    if (!oOrder.mbTriggered || !bWithin(oOrder.mdPrice)) return;
                    break;
                case enumOrderValue.ovTrailingStop:
                    oOrder.mdBest = oOrder.mdBest <= 0 ? dLast : (bBuy ? Math.Min(oOrder.mdBest, dLast) : Math.Max(oOrder.mdBest, dLast));
                    if (!bReached(bBuy ? oOrder.mdBest + oOrder.mdPriceOther : oOrder.mdBest - oOrder.mdPriceOther)) return;
                    break;
            }
            Fill(oOrder, dLast);
        }

        void Fill(DesktopOrder oOrder, double dFillPrice)
        {
            oOrder.mbOpen = false;
            oOrder.mnFilled = oOrder.mnQuantity;
            OnExecute?.Invoke(oOrder);

            DesktopPosition oPosition = Desktop.Positions.FirstOrDefault(p => p.moAccount == oOrder.moAccount && string.Equals(p.Symbol, oOrder.Symbol, StringComparison.OrdinalIgnoreCase));
            bool bNew = oPosition == null;
            if (bNew)
            {
                oPosition = new DesktopPosition(oOrder.moAccount, oOrder.Symbol);
                Desktop.Positions.Add(oPosition);
            }
            oPosition.Add(oOrder.mnBuySell == (int)enumOrderValue.ovBuy ? oOrder.mnQuantity : -oOrder.mnQuantity, dFillPrice);
            if (bNew) OnPositionAdded?.Invoke(oPosition); else OnPositionUpdated?.Invoke(oPosition);

            OnHistoryAdded?.Invoke(new DesktopHistory(oOrder, enumHistoryEvent.heExecute, dFillPrice, ""));
            OnRemove?.Invoke(oOrder);
        }

        public bool GotInitialLogonSucceed() { throw Desktop.NotHere(); }
        public bool SubmitStrategy(int lOpenClose, int lVolume, string bstrUnderlier, double dPrice, int lTif, int lCapacity, int lOrdType, int lVolType, MiroliaAccount pAcct, string bstrMarket, string bstrCondSymbol, int lCondType, double dCondPrice, DateTime timeActivate, MiroliaSubmitStrategyLegs pLegs, ref string pbstrRetMsg) { throw Desktop.NotHere(); }

        public event _IMiroliaOrderClientEvents_OnConnectEventHandler OnConnect;
        public event _IMiroliaOrderClientEvents_OnCloseEventHandler OnClose;
        public event _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler OnLogonSucceed;
        public event _IMiroliaOrderClientEvents_OnSubmitEventHandler OnSubmit;
        public event _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler OnAcknowledge;
        public event _IMiroliaOrderClientEvents_OnExecuteEventHandler OnExecute;
        public event _IMiroliaOrderClientEvents_OnRemoveEventHandler OnRemove;
        public event _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler OnHistoryAdded;
        public event _IMiroliaOrderClientEvents_OnPositionAddedEventHandler OnPositionAdded;
        public event _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler OnPositionUpdated;
        public event _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler OnBalanceUpdate;
        public event _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler OnDefaultAccountChanged;
        public event _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler OnAccountLoading;
        public event _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler OnAccountLoaded;
        public event _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler OnCancelPlaced;
        public event _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler OnReplacePlaced;
        public event _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler OnReplaceRejected;
        public event _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler OnCancelRejected;
        public event _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler OnAccountUnavailable;
        public event _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler OnPositionStrategyGroupAdded;
        public event _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler OnPositionStrategyGroupUpdated;
        public event _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler OnPositionStrategyGroupRemoved;
        public event _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler OnJournalSubmit;
        public event _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler OnBeforeAccountsReload;
    }
}
