// Stand-in for the GXTrader (Transcend) FIX server, which can't be had here: its book. The users,
// their accounts, opening positions, quotes, routes and easy-to-borrow list come from a settings
// file; orders are kept in memory and filled at the quote when they can be.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Xml.Linq;

namespace GXTraderServer
{
    /// <summary>
    /// The settings file, an ini file:
    /// [Users] user=password; [Accounts] user=ACC1,ACC2; [ACC1] Cash=, DayTradeMultiplier=;
    /// [Positions] ACC1=SYMBOL:quantity:entry price,...; [Quotes] SYMBOL=price;
    /// [Routes] kind=ROUTE,ROUTE; [EasyToBorrow] Symbols=A,B; [Server] Welcome=, Commission=.
    /// </summary>
    internal sealed class Settings
    {
        private readonly Dictionary<string, Dictionary<string, string>> moSections =
            new Dictionary<string, Dictionary<string, string>>(StringComparer.OrdinalIgnoreCase);

        public Settings(string sFile)
        {
            Dictionary<string, string> oSection = null;
            foreach (string sRaw in File.ReadAllLines(sFile))
            {
                string sLine = sRaw.Trim();
                if (sLine.Length == 0 || sLine.StartsWith(";")) continue;
                if (sLine.StartsWith("[") && sLine.EndsWith("]"))
                {
                    string sName = sLine.Substring(1, sLine.Length - 2).Trim();
                    if (!moSections.TryGetValue(sName, out oSection))
                    {
                        oSection = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
                        moSections.Add(sName, oSection);
                    }
                    continue;
                }
                int nEqual = sLine.IndexOf('=');
                if (oSection == null || nEqual <= 0) continue;
                oSection[sLine.Substring(0, nEqual).Trim()] = sLine.Substring(nEqual + 1).Trim();
            }
        }

        public Dictionary<string, string> Section(string sName)
        {
            Dictionary<string, string> oSection;
            return moSections.TryGetValue(sName, out oSection) ? oSection : new Dictionary<string, string>();
        }

        public string Value(string sSection, string sKey, string sDefault)
        {
            string sValue;
            return Section(sSection).TryGetValue(sKey, out sValue) ? sValue : sDefault;
        }
    }

    internal sealed class Fill
    {
        public DateTime dDateUTC;
        public double dPrice;
        public int nQuantity;       // signed: bought above zero, sold below
        public double dCommission;
    }

    internal sealed class Order
    {
        public string sOrderID;      // the client's current number (tag 11)
        public string sServerID;     // the server's number (tag 37)
        public string sAccount;
        public string sSymbol;
        public string sSecurityType;
        public string sDirection;    // BUY, SELL, SHORT, COVER
        public char cOrderType;
        public char cTIF;
        public int nQuantity;
        public double dLimitPrice;
        public double dStopPrice;
        public char cStatus;
        public string sText = "";
        public string sUTCTransactionTime;
        public DateTime dExecutionDate;
        public Position oPosition;
        public readonly List<Fill> colFills = new List<Fill>();

        public bool IsBuy { get { return sDirection == "BUY" || sDirection == "COVER"; } }
        public bool IsLive { get { return cStatus == '0' || cStatus == '1'; } }
        public int Filled { get { return colFills.Sum(f => Math.Abs(f.nQuantity)); } }
        public int Remaining { get { return IsLive ? nQuantity - Filled : 0; } }
        public double AveragePrice
        {
            get { return Filled == 0 ? 0 : colFills.Sum(f => Math.Abs(f.nQuantity) * f.dPrice) / Filled; }
        }
    }

    internal sealed class Position
    {
        public string sHistoricalID;
        public string sAccount;
        public string sSymbol;
        public string sSecurityType;
        public int nQuantity;
        public DateTime dEntryDate;
        public double dEntryPrice;
        public DateTime? dExitDate;
        public double dExitPrice;
        public double dRealized;
        public double dCommissions;
        public readonly List<Order> colOrders = new List<Order>();

        public double Multiplier { get { return sSecurityType == "OPT" ? 100 : 1; } }
        public int PendingBuy { get { return colOrders.Where(o => o.IsBuy).Sum(o => o.Remaining); } }
        public int PendingSell { get { return colOrders.Where(o => !o.IsBuy).Sum(o => o.Remaining); } }
        public bool IsOpen { get { return nQuantity != 0 || PendingBuy != 0 || PendingSell != 0; } }

        /// <summary>A fill of nQuantity (signed) at dPrice: average entry, realized gain, exit.</summary>
        public void Apply(int nFill, double dPrice)
        {
            if (nQuantity == 0 || Math.Sign(nQuantity) == Math.Sign(nFill))
            {
                if (nQuantity == 0) dEntryDate = DateTime.Now;
                dEntryPrice = (dEntryPrice * nQuantity + dPrice * nFill) / (nQuantity + nFill);
                nQuantity += nFill;
                dExitDate = null;
                return;
            }
            int nClosed = Math.Min(Math.Abs(nFill), Math.Abs(nQuantity));
            dRealized += (dPrice - dEntryPrice) * nClosed * Math.Sign(nQuantity) * Multiplier;
            nQuantity += nFill;
            if (nQuantity == 0)
            {
                dExitDate = DateTime.Now;
                dExitPrice = dPrice;
            }
            else if (Math.Sign(nQuantity) == Math.Sign(nFill))
            {
                // Turned from long to short or back: the rest is a new entry.
                dEntryPrice = dPrice;
                dEntryDate = DateTime.Now;
            }
        }
    }

    internal sealed class Account
    {
        public string sID;
        public double dCash;
        public double dStartEquity;
        public double dDayTradeMultiplier;
        public readonly List<Position> colPositions = new List<Position>();
    }

    internal sealed class Book
    {
        private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;

        public readonly object oLock = new object();
        public readonly Dictionary<string, string> colUsers;
        public readonly Dictionary<string, List<string>> colUserAccounts = new Dictionary<string, List<string>>(StringComparer.OrdinalIgnoreCase);
        public readonly Dictionary<string, Account> colAccounts = new Dictionary<string, Account>(StringComparer.OrdinalIgnoreCase);
        public readonly Dictionary<string, double> colQuotes = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        public readonly SortedDictionary<string, string> colRoutes = new SortedDictionary<string, string>();
        public readonly string sEasyToBorrow;
        public readonly string sWelcome;
        public readonly double dCommission;
        private int mnNextHistoricalID = 1;
        private int mnNextServerID = 1;

        public Book(Settings oSettings)
        {
            colUsers = new Dictionary<string, string>(oSettings.Section("Users"), StringComparer.OrdinalIgnoreCase);
            foreach (var oUser in oSettings.Section("Accounts"))
            {
                var colIDs = oUser.Value.Split(',').Select(s => s.Trim()).Where(s => s.Length > 0).ToList();
                colUserAccounts[oUser.Key] = colIDs;
                foreach (string sID in colIDs)
                {
                    var oAccount = new Account
                    {
                        sID = sID,
                        dCash = Number(oSettings.Value(sID, "Cash", "100000")),
                        dDayTradeMultiplier = Number(oSettings.Value(sID, "DayTradeMultiplier", "4"))
                    };
                    colAccounts[sID] = oAccount;
                }
            }
            foreach (var oQuote in oSettings.Section("Quotes")) colQuotes[oQuote.Key] = Number(oQuote.Value);
            foreach (var oRoute in oSettings.Section("Routes")) colRoutes[oRoute.Key] = oRoute.Value;
            foreach (var oHolding in oSettings.Section("Positions"))
            {
                Account oAccount;
                if (!colAccounts.TryGetValue(oHolding.Key, out oAccount)) continue;
                foreach (string sEntry in oHolding.Value.Split(','))
                {
                    string[] asPart = sEntry.Split(':');
                    if (asPart.Length < 3) continue;
                    Position oPosition = NewPosition(oAccount, asPart[0].Trim(), asPart[0].Trim().Length >= 21 ? "OPT" : "CS");
                    oPosition.nQuantity = int.Parse(asPart[1], Invariant);
                    oPosition.dEntryPrice = Number(asPart[2]);
                    oPosition.dEntryDate = DateTime.Today;
                    oAccount.dCash -= oPosition.nQuantity * oPosition.dEntryPrice * oPosition.Multiplier;
                }
            }
            foreach (Account oAccount in colAccounts.Values) oAccount.dStartEquity = Equity(oAccount);
            sEasyToBorrow = oSettings.Value("EasyToBorrow", "Symbols", "");
            sWelcome = oSettings.Value("Server", "Welcome", "");
            dCommission = Number(oSettings.Value("Server", "Commission", "0"));
        }

        private static double Number(string sText)
        {
            return double.Parse(sText, Invariant);
        }

        public double Quote(string sSymbol)
        {
            double dPrice;
            return colQuotes.TryGetValue(sSymbol, out dPrice) ? dPrice : 0;
        }

        public string NextServerID()
        {
            return "GXT" + (mnNextServerID++).ToString(Invariant);
        }

        /// <summary>The symbol's open position in the account, else a new flat one ("IBM-7").</summary>
        public Position FindPosition(Account oAccount, string sSymbol, string sSecurityType)
        {
            Position oFound = oAccount.colPositions.LastOrDefault(p => p.sSymbol == sSymbol && p.IsOpen);
            return oFound ?? NewPosition(oAccount, sSymbol, sSecurityType);
        }

        private Position NewPosition(Account oAccount, string sSymbol, string sSecurityType)
        {
            var oPosition = new Position
            {
                sHistoricalID = sSymbol + "-" + (mnNextHistoricalID++).ToString(Invariant),
                sAccount = oAccount.sID,
                sSymbol = sSymbol,
                sSecurityType = sSecurityType
            };
            oAccount.colPositions.Add(oPosition);
            return oPosition;
        }

        public Order FindOrder(Account oAccount, string sOrderID)
        {
            return oAccount.colPositions.SelectMany(p => p.colOrders).FirstOrDefault(o => o.sOrderID == sOrderID);
        }

        /// <summary>
        /// The price the order fills at now, or null: market orders at the quote, limit orders when
        /// the quote is at the limit or better, stops once the quote reaches the stop.
        /// </summary>
        public double? FillPrice(Order oOrder)
        {
            double dQuote = Quote(oOrder.sSymbol);
            if (dQuote <= 0 || !oOrder.IsLive) return null;
            bool bStopReached = oOrder.IsBuy ? dQuote >= oOrder.dStopPrice : dQuote <= oOrder.dStopPrice;
            bool bLimitReached = oOrder.IsBuy ? dQuote <= oOrder.dLimitPrice : dQuote >= oOrder.dLimitPrice;
            switch (oOrder.cOrderType)
            {
                case '1': case '5': return dQuote;
                case '2': case 'B': return bLimitReached ? dQuote : (double?)null;
                case '3': return bStopReached ? dQuote : (double?)null;
                case '4': return bStopReached && bLimitReached ? dQuote : (double?)null;
                default: return null;
            }
        }

        /// <summary>Fills what is left of the order at dPrice, in its position and account.</summary>
        public Fill FillOrder(Order oOrder, double dPrice)
        {
            Account oAccount = colAccounts[oOrder.sAccount];
            int nQuantity = oOrder.Remaining * (oOrder.IsBuy ? 1 : -1);
            var oFill = new Fill { dDateUTC = DateTime.UtcNow, dPrice = dPrice, nQuantity = nQuantity, dCommission = dCommission };
            oOrder.colFills.Add(oFill);
            oOrder.cStatus = '2';
            oOrder.dExecutionDate = DateTime.Now;
            oOrder.oPosition.Apply(nQuantity, dPrice);
            oOrder.oPosition.dCommissions += dCommission;
            oAccount.dCash -= nQuantity * dPrice * oOrder.oPosition.Multiplier + dCommission;
            return oFill;
        }

        public double Equity(Account oAccount)
        {
            return oAccount.dCash + oAccount.colPositions.Sum(p => p.nQuantity * Last(p) * p.Multiplier);
        }

        private double Last(Position oPosition)
        {
            double dQuote = Quote(oPosition.sSymbol);
            return dQuote > 0 ? dQuote : oPosition.dEntryPrice;
        }

        // The XML of accounts, positions and orders, as the client reads it.

        private static string Num(double dValue)
        {
            return dValue.ToString("0.########", Invariant);
        }

        private static string Time(DateTime dValue)
        {
            return dValue.ToString("yyyy-MM-ddTHH:mm:ss", Invariant);
        }

        public XElement AccountXml(Account oAccount)
        {
            double dEquity = Equity(oAccount);
            return new XElement("Account",
                new XElement("AccountID", oAccount.sID),
                new XElement("OfficeCode", "GXT"),
                new XElement("CorrespondentCode", ""),
                new XElement("CurrencyCode", "USD"),
                new XElement("DayTradeMultiplier", Num(oAccount.dDayTradeMultiplier)),
                new XElement("TotalEquity", Num(dEquity)),
                new XElement("BuyingPowerDayTradingBeginning", Num(oAccount.dStartEquity * oAccount.dDayTradeMultiplier)),
                new XElement("BuyingPowerDayTradingCurrent", Num(dEquity * oAccount.dDayTradeMultiplier)),
                new XElement("CurrentCash", Num(oAccount.dCash)),
                new XElement("Positions", oAccount.colPositions.Select(PositionXml)));
        }

        public XElement PositionXml(Position oPosition)
        {
            var oXml = new XElement("Position",
                new XElement("HistoricalID", oPosition.sHistoricalID),
                new XElement("AccountID", oPosition.sAccount),
                new XElement("Symbol", oPosition.sSymbol),
                new XElement("SecurityType", oPosition.sSecurityType),
                new XElement("Multiplier", Num(oPosition.Multiplier)),
                new XElement("Quantity", oPosition.nQuantity),
                new XElement("EntryPrice", Num(oPosition.dEntryPrice)),
                new XElement("ExitPrice", Num(oPosition.dExitPrice)),
                new XElement("PendingBuyQuantity", oPosition.PendingBuy),
                new XElement("PendingSellQuantity", oPosition.PendingSell),
                new XElement("LastPrice", Num(Last(oPosition))),
                new XElement("LastPriceRT", Num(Last(oPosition))),
                new XElement("RealizedProfitLoss", Num(oPosition.dRealized)),
                new XElement("Commissions", Num(oPosition.dCommissions)),
                new XElement("Orders", oPosition.colOrders.Select(OrderXml)));
            if (oPosition.dEntryDate != default(DateTime)) oXml.Add(new XElement("EntryDate", Time(oPosition.dEntryDate)));
            if (oPosition.dExitDate.HasValue) oXml.Add(new XElement("ExitDate", Time(oPosition.dExitDate.Value)));
            return oXml;
        }

        public XElement OrderXml(Order oOrder)
        {
            var oXml = new XElement("Order",
                new XElement("OrderID", oOrder.sOrderID),
                new XElement("AccountID", oOrder.sAccount),
                new XElement("Symbol", oOrder.sSymbol),
                new XElement("SecurityType", oOrder.sSecurityType),
                new XElement("OrderDirection", oOrder.sDirection),
                new XElement("OrderType", oOrder.cOrderType.ToString()),
                new XElement("TIF", oOrder.cTIF.ToString()),
                new XElement("Quantity", oOrder.nQuantity),
                new XElement("LimitPrice", Num(oOrder.dLimitPrice)),
                new XElement("StopPrice", Num(oOrder.dStopPrice)),
                new XElement("OrderStatus", oOrder.cStatus.ToString()),
                new XElement("OrderMsg", oOrder.sText),
                new XElement("Commission", Num(oOrder.colFills.Sum(f => f.dCommission))),
                new XElement("UTCTransactionTime", oOrder.sUTCTransactionTime),
                new XElement("PositionHistoricalID", oOrder.oPosition.sHistoricalID),
                new XElement("ExecutionReports", oOrder.colFills.Select(f => new XElement("ExecutionReport",
                    new XElement("DateUTC", Time(f.dDateUTC)),
                    new XElement("Price", Num(f.dPrice)),
                    new XElement("Quantity", f.nQuantity),
                    new XElement("Commissions", Num(f.dCommission)),
                    new XElement("Fees", "0")))));
            if (oOrder.dExecutionDate != default(DateTime)) oXml.Add(new XElement("ExecutionDate", Time(oOrder.dExecutionDate)));
            return oXml;
        }
    }
}
