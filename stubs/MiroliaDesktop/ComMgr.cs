// Stand-in for the broker's desktop software, which can't be had here: its communications manager,
// which logs the user on to the quote and order servers, and its quotes client.
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using MBTQUOTELib;
using TelleRo;

namespace MiroliaDesktop
{
    /// <summary>
    /// Created by ProgId, as the program creates the desktop's COM objects. Each manager owns one
    /// order client and one quotes client; a successful DoLogin makes it the desktop's session.
    /// </summary>
    [ProgId("TelleRo.MiroliaComMgr")]
    public sealed class ComMgr : MiroliaComMgr
    {
        internal readonly OrderClient moOrderClient;
        internal readonly Quotes moQuotes = new Quotes();
        internal string msUserID;

        public ComMgr()
        {
            moOrderClient = new OrderClient(this);
        }

        public TordeRex.MiroliaOrderClient OrderClient { get { return moOrderClient; } }
        public MiroliaQuotes Quotes { get { return moQuotes; } }
        public MiroliaPrefs Prefs { get { throw new NotSupportedException("The desktop stand-in keeps no preferences."); } }

        /// <summary>
        /// True when another manager holds the user's session; the desktop then logs that previous
        /// instance off, so the caller can start its logon over.
        /// </summary>
        public bool IsPreviousInstanceDetected(string bstrUserID)
        {
            lock (Desktop.Lock)
            {
                bool bDetected = Desktop.Session != null && Desktop.Session != this && string.Equals(Desktop.Session.msUserID, bstrUserID, StringComparison.OrdinalIgnoreCase);
                if (bDetected) Desktop.Session.Logoff();
                return bDetected;
            }
        }

        /// <summary>
        /// Checks the user and password against the settings, loads the accounts, routes and
        /// quotes they give, then reports the quote server and the order server logged on.
        /// </summary>
        public bool DoLogin(int lAppID, string bstrUserID, string bstrPassword, string bstrOptions)
        {
            lock (Desktop.Lock)
            {
                var dicSettings = Desktop.ReadSettings();
                if (dicSettings == null)
                {
                    OnLogonDeny?.Invoke("The desktop has no settings at " + Desktop.SettingsPath + ".");
                    return false;
                }
                if (!string.Equals(Desktop.Setting(dicSettings, "Logon", "User"), bstrUserID, StringComparison.OrdinalIgnoreCase) || Desktop.Setting(dicSettings, "Logon", "Password") != bstrPassword)
                {
                    OnLogonDeny?.Invoke("Invalid user ID or password.");
                    return false;
                }
                if (Desktop.Session != null && Desktop.Session != this) Desktop.Session.Logoff();
                Desktop.Session = this;
                msUserID = bstrUserID;

                Desktop.Routes.Clear();
                foreach (string sRoute in Desktop.Setting(dicSettings, "Routes", "Names").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    Desktop.Routes.Add(new DesktopRoute(sRoute.Trim()));
                }
                moOrderClient.moDefaultAccount = null;
                foreach (var oLine in Desktop.Section(dicSettings, "Accounts"))
                {
                    DesktopAccount oAccount;
                    if (!Desktop.Accounts.TryGetValue(oLine.Key, out oAccount))
                    {
                        oAccount = new DesktopAccount(oLine.Key);
                        Desktop.Accounts.Add(oLine.Key, oAccount);
                    }
                    oAccount.msMarkets = oLine.Value;
                    oAccount.State = TordeRex.enumAcctState.asUnloaded;
                    oAccount.moClient = moOrderClient;
                    if (moOrderClient.moDefaultAccount == null) moOrderClient.moDefaultAccount = oAccount;
                }
                DesktopAccount oDefault;
                if (Desktop.Accounts.TryGetValue(Desktop.Setting(dicSettings, "Logon", "DefaultAccount"), out oDefault)) moOrderClient.moDefaultAccount = oDefault;
                foreach (var oQuote in Desktop.Section(dicSettings, "Quotes"))
                {
                    Desktop.GivePrice(oQuote.Key, double.Parse(oQuote.Value, System.Globalization.CultureInfo.InvariantCulture));
                }

                OnHealthUpdate?.Invoke(enumServerIndex.siQuotes, enumConnectionState.csConnected);
                moQuotes.LogOn();
                OnHealthUpdate?.Invoke(enumServerIndex.siQuotes, enumConnectionState.csLoggedIn);
                OnLogonSucceed?.Invoke();
                OnHealthUpdate?.Invoke(enumServerIndex.siOrders, enumConnectionState.csConnected);
                moOrderClient.LogOn();
                OnHealthUpdate?.Invoke(enumServerIndex.siOrders, enumConnectionState.csLoggedIn);
                return true;
            }
        }

        /// <summary>
        /// Ends the session: both servers report closed and the accounts go back to unloaded.
        /// </summary>
        internal void Logoff()
        {
            lock (Desktop.Lock)
            {
                if (Desktop.Session != this) return;
                Desktop.Session = null;
                foreach (DesktopAccount oAccount in Desktop.Accounts.Values.Where(a => a.moClient == moOrderClient)) oAccount.State = TordeRex.enumAcctState.asUnloaded;
                moOrderClient.LogOff();
                OnHealthUpdate?.Invoke(enumServerIndex.siOrders, enumConnectionState.csDisconnected);
                moQuotes.LogOff();
                OnHealthUpdate?.Invoke(enumServerIndex.siQuotes, enumConnectionState.csDisconnected);
            }
        }

        public event IMiroliaComMgrEvents_OnHealthUpdateEventHandler OnHealthUpdate;
        public event IMiroliaComMgrEvents_OnAlertAddedEventHandler OnAlertAdded;
        public event IMiroliaComMgrEvents_OnLogonSucceedEventHandler OnLogonSucceed;
        public event IMiroliaComMgrEvents_OnLogonDenyEventHandler OnLogonDeny;
        public event IMiroliaComMgrEvents_OnCriticalShutdownEventHandler OnCriticalShutdown;
        public event IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler OnMATGroupAccountRemoved;
        public event IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler OnMATGroupAccountAdded;
        public event IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler OnMATGroupsGroupAdded;
        public event IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler OnMATGroupsGroupRemoved;
        public event IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler OnMATGroupsGroupRenamed;
        public event IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler OnMATAccountPercentSet;
        public event IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler OnHotKeysModified;
        public event IMiroliaComMgrEvents_OnAlertsRefreshEventHandler OnAlertsRefresh;
        public event IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler OnSessionTokenUpdate;
    }

    /// <summary>
    /// The quotes client of one manager: it answers quote requests from the prices given to the
    /// desktop.
    /// </summary>
    public sealed class Quotes : MiroliaQuotes
    {
        bool mbLoggedOn;

        internal void LogOn()
        {
            mbLoggedOn = true;
            OnConnect?.Invoke(0);
            OnLogonSucceed?.Invoke();
        }

        internal void LogOff()
        {
            mbLoggedOn = false;
            OnClose?.Invoke(0);
        }

        /// <summary>
        /// Returns the last price of the symbol, waiting up to lTimeout milliseconds for one to be
        /// given; dLast stays 0 when none comes or the quotes client is not logged on.
        /// </summary>
        public QUOTERECORD GetSingleQuote(string bstrSymbol, int lTimeout)
        {
            lock (Desktop.Lock)
            {
                DateTime dtmUntil = DateTime.Now.AddMilliseconds(lTimeout);
                while (mbLoggedOn && Desktop.LastPrice(bstrSymbol) <= 0)
                {
                    TimeSpan tsLeft = dtmUntil - DateTime.Now;
                    if (tsLeft <= TimeSpan.Zero || !Monitor.Wait(Desktop.Lock, tsLeft)) break;
                }
                return new QUOTERECORD { dLast = mbLoggedOn ? Desktop.LastPrice(bstrSymbol) : 0.0 };
            }
        }

        public event _IMiroliaQuotesEvents_OnConnectEventHandler OnConnect;
        public event _IMiroliaQuotesEvents_OnCloseEventHandler OnClose;
        public event _IMiroliaQuotesEvents_OnLogonSucceedEventHandler OnLogonSucceed;
    }
}
