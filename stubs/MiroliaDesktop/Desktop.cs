// Stand-in for the broker's desktop software, which can't be had here: the state the desktop keeps
// for every client object in the process. It reads the user's settings file (what the desktop keeps
// under HKCU\SOFTWARE\MBTrading\MIROLIA Desktop\SettingsGlobal on Windows), keeps the accounts'
// orders and positions in memory and fills open orders against the prices given to it.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading;

namespace MiroliaDesktop
{
    /// <summary>
    /// The settings file is an ini file:
    /// [Logon] User=, Password=, DefaultAccount= (else the first account);
    /// [Accounts] one line per account: NAME=Equities,Futures,Forex (what it may trade);
    /// [Routes] Names=MBTX,MBTR,...; [Quotes] SYMBOL=last price.
    /// A logon whose user or password differ from [Logon] is refused.
    /// </summary>
    public static class Desktop
    {
        internal static readonly object Lock = new object();
        internal static readonly Dictionary<string, DesktopAccount> Accounts = new Dictionary<string, DesktopAccount>(StringComparer.OrdinalIgnoreCase);
        internal static readonly List<DesktopOrder> Orders = new List<DesktopOrder>();
        internal static readonly List<DesktopPosition> Positions = new List<DesktopPosition>();
        internal static readonly List<DesktopRoute> Routes = new List<DesktopRoute>();
        static readonly Dictionary<string, double> mdicLast = new Dictionary<string, double>(StringComparer.OrdinalIgnoreCase);
        static int mnLastOrderNumber = 1000;

        /// <summary>
        /// The manager whose user is logged on, or null.
        /// </summary>
        internal static ComMgr Session;

        public static string SettingsPath
        {
            get { return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "MBTrading", "MIROLIA Desktop", "SettingsGlobal.ini"); }
        }

        /// <summary>
        /// Gives the desktop the last price of a symbol: quote requests waiting for it return, and
        /// the open orders of the symbol are filled when the price reaches them.
        /// </summary>
        public static void GivePrice(string sSymbol, double dLast)
        {
            lock (Lock)
            {
                mdicLast[sSymbol] = dLast;
                Monitor.PulseAll(Lock);
                if (Session == null) return;
                foreach (DesktopOrder oOrder in Orders.Where(o => o.mbOpen && string.Equals(o.Symbol, sSymbol, StringComparison.OrdinalIgnoreCase)).ToList())
                {
                    Session.moOrderClient.Match(oOrder);
                }
            }
        }

        /// <summary>
        /// Drops one server of the session, as a lost link does: that server reports its close
        /// alone and the other stays logged on.
        /// </summary>
        public static void DropServer(TelleRo.enumServerIndex nServer)
        {
            lock (Lock)
            {
                if (Session == null) return;
                if (nServer == TelleRo.enumServerIndex.siQuotes) Session.moQuotes.LogOff(); else Session.moOrderClient.LogOff();
            }
        }

        internal static double LastPrice(string sSymbol)
        {
            double dLast;
            return mdicLast.TryGetValue(sSymbol, out dLast) ? dLast : 0.0;
        }

        internal static string NextOrderNumber()
        {
            return (++mnLastOrderNumber).ToString();
        }

        /// <summary>
        /// Reads the settings file into sections of key/value pairs in file order, or returns null
        /// when there is no settings file.
        /// </summary>
        internal static Dictionary<string, List<KeyValuePair<string, string>>> ReadSettings()
        {
            if (!File.Exists(SettingsPath)) return null;
            var dicSections = new Dictionary<string, List<KeyValuePair<string, string>>>(StringComparer.OrdinalIgnoreCase);
            List<KeyValuePair<string, string>> colSection = null;
            foreach (string sRaw in File.ReadAllLines(SettingsPath))
            {
                string sLine = sRaw.Trim();
                if (sLine.Length == 0 || sLine.StartsWith(";")) continue;
                if (sLine.StartsWith("[") && sLine.EndsWith("]"))
                {
                    colSection = new List<KeyValuePair<string, string>>();
                    dicSections[sLine.Substring(1, sLine.Length - 2).Trim()] = colSection;
                }
                else if (colSection != null && sLine.IndexOf('=') > 0)
                {
                    int nAt = sLine.IndexOf('=');
                    colSection.Add(new KeyValuePair<string, string>(sLine.Substring(0, nAt).Trim(), sLine.Substring(nAt + 1).Trim()));
                }
            }
            return dicSections;
        }

        internal static List<KeyValuePair<string, string>> Section(Dictionary<string, List<KeyValuePair<string, string>>> dicSettings, string sSection)
        {
            List<KeyValuePair<string, string>> colSection;
            return dicSettings.TryGetValue(sSection, out colSection) ? colSection : new List<KeyValuePair<string, string>>();
        }

        internal static string Setting(Dictionary<string, List<KeyValuePair<string, string>>> dicSettings, string sSection, string sKey)
        {
            return Section(dicSettings, sSection).Where(p => string.Equals(p.Key, sKey, StringComparison.OrdinalIgnoreCase)).Select(p => p.Value).FirstOrDefault() ?? "";
        }

        /// <summary>
        /// The desktop's symbol forms: "EUR/USD" is forex, "/ES..." a future, anything else an
        /// equity.
        /// </summary>
        internal static string MarketOf(string sSymbol)
        {
            if (sSymbol.StartsWith("/")) return "Futures";
            return sSymbol.Contains("/") ? "Forex" : "Equities";
        }

        internal static NotSupportedException NotHere()
        {
            return new NotSupportedException("The desktop stand-in does not provide this member: nothing in the program calls it.");
        }
    }
}
