/*
 * Declares the managed side of the communications manager COM component and of its preferences
 * object. The method and property interface is IMiroliaComMgr, and IMiroliaComMgrEvents lists the
 * callbacks it raises. Each callback has a delegate, and each _Event interface turns those
 * callbacks into .NET events. MiroliaComMgr and MiroliaPrefs each join a method interface with an
 * event interface, so one reference serves both calls and subscriptions. The two event providers
 * implement the _Event interfaces by passing every subscribe and unsubscribe on to their add_ and
 * remove_ methods. When they are released, they lock themselves, unadvise every sink cookie from
 * the connection point and then release the connection point.
 */
namespace TelleRo
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The communications manager: it logs the desktop on to its servers and holds the user's
    /// preferences. Only the members callers use are declared.
    /// </summary>
    public interface IMiroliaComMgr
    {
        /// <summary>
        /// True when another session of this user is already running on the desktop.
        /// </summary>
        bool IsPreviousInstanceDetected(string bstrUserID);
        /// <summary>
        /// Logs the user on to the quote and order servers for the calling application (lAppID).
        /// False when the logon is refused (OnLogonDeny tells why); after True the quotes and
        /// order clients report their logon through their events.
        /// </summary>
        bool DoLogin(int lAppID, string bstrUserID, string bstrPassword, string bstrOptions);
        /// <summary>
        /// Typed as the MiroliaPrefs coclass interface, so the returned reference also carries the
        /// IMiroliaPrefsEvents_Event events, such as OnPrefsChanged and the watchlist, basket, FX
        /// board and chart add, remove and rename events, and these can be hooked directly.
        /// </summary>
        MiroliaPrefs Prefs { get; }
        /// <summary>
        /// The order and quotes clients of this manager's session.
        /// </summary>
        TordeRex.MiroliaOrderClient OrderClient { get; }
        /// <summary>
        /// Comes from MBTQUOTELib, the same library whose enumConnectionState type OnHealthUpdate
        /// reports.
        /// </summary>
        MBTQUOTELib.MiroliaQuotes Quotes { get; }
    }

    /// <summary>
    /// The communications manager's source interface, which IMiroliaComMgrEvents_SinkHelper
    /// implements.
    /// </summary>
    public interface IMiroliaComMgrEvents
    {
        /// <summary>
        /// Each method here has an event of the same name in IMiroliaComMgrEvents_Event and a
        /// delegate with the same parameter list. This one passes a server index together with that
        /// server's connection state.
        /// </summary>
        void OnHealthUpdate(enumServerIndex index, MBTQUOTELib.enumConnectionState state);
        void OnAlertAdded(MiroliaAlert pAlert);
        void OnLogonSucceed();
        /// <summary>
        /// bstrReason is the refusal text, the same reason DoLogin's False result refers to.
        /// </summary>
        void OnLogonDeny(string bstrReason);
        void OnCriticalShutdown();
        void OnMATGroupAccountRemoved(string bstrGroup, string bstrAccount);
        /// <summary>
        /// dPercent is the share given to the account when it is added. OnMATAccountPercentSet
        /// carries the same three values when that share changes later.
        /// </summary>
        void OnMATGroupAccountAdded(string bstrGroup, string bstrAccount, double dPercent);
        void OnMATGroupsGroupAdded(string bstrGroup);
        void OnMATGroupsGroupRemoved(string bstrGroup);
        /// <summary>
        /// The group's previous name comes first and its new name second, the same order the
        /// preferences rename events use.
        /// </summary>
        void OnMATGroupsGroupRenamed(string bstrOldName, string bstrNewName);
        void OnMATAccountPercentSet(string bstrGroup, string bstrAccount, double dPercent);
        void OnHotKeysModified();
        void OnAlertsRefresh();
        /// <summary>
        /// Carries the new token together with the time it expires.
        /// </summary>
        void OnSessionTokenUpdate(string bstrToken, DateTime dtExpires);
    }

    /// <summary>
    /// ComVisible(false) keeps this delegate out of what COM sees; it exists only to type .NET
    /// handlers. Its parameters match IMiroliaComMgrEvents.OnHealthUpdate one for one, and the
    /// delegates below follow the same pattern for their own callbacks.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnHealthUpdateEventHandler(enumServerIndex index, MBTQUOTELib.enumConnectionState state);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnAlertAddedEventHandler(MiroliaAlert pAlert);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnLogonSucceedEventHandler();
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnLogonDenyEventHandler(string bstrReason);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnCriticalShutdownEventHandler();
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler(string bstrGroup, string bstrAccount);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler(string bstrGroup, string bstrAccount, double dPercent);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler(string bstrGroup);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler(string bstrGroup);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler(string bstrOldName, string bstrNewName);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler(string bstrGroup, string bstrAccount, double dPercent);
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler();
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnAlertsRefreshEventHandler();
    [ComVisible(false)]
    public delegate void IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler(string bstrToken, DateTime dtExpires);

    /// <summary>
    /// Hidden from COM like the delegates. It is the .NET counterpart of IMiroliaComMgrEvents, with
    /// one event per callback method, each under the same name and typed by the matching delegate.
    /// </summary>
    [ComVisible(false)]
    public interface IMiroliaComMgrEvents_Event
    {
        event IMiroliaComMgrEvents_OnHealthUpdateEventHandler OnHealthUpdate;
        event IMiroliaComMgrEvents_OnAlertAddedEventHandler OnAlertAdded;
        event IMiroliaComMgrEvents_OnLogonSucceedEventHandler OnLogonSucceed;
        event IMiroliaComMgrEvents_OnLogonDenyEventHandler OnLogonDeny;
        event IMiroliaComMgrEvents_OnCriticalShutdownEventHandler OnCriticalShutdown;
        event IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler OnMATGroupAccountRemoved;
        event IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler OnMATGroupAccountAdded;
        event IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler OnMATGroupsGroupAdded;
        event IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler OnMATGroupsGroupRemoved;
        event IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler OnMATGroupsGroupRenamed;
        event IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler OnMATAccountPercentSet;
        event IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler OnHotKeysModified;
        event IMiroliaComMgrEvents_OnAlertsRefreshEventHandler OnAlertsRefresh;
        event IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler OnSessionTokenUpdate;
    }

    /// <summary>
    /// Coclass interfaces, the types callers hold; the broker software's stand-in
    /// (stubs/MiroliaDesktop) implements them.
    /// </summary>
    public interface MiroliaComMgr : IMiroliaComMgr, IMiroliaComMgrEvents_Event { }
    /// <summary>
    /// Joins IMiroliaPrefs with IMiroliaPrefsEvents_Event, which is why the Prefs property can hand
    /// out one reference that can be both called and subscribed to.
    /// </summary>
    public interface MiroliaPrefs : IMiroliaPrefs, IMiroliaPrefsEvents_Event { }
    /// <summary>
    /// Adds nothing to IMiroliaAlert, which is empty, so an alert received through OnAlertAdded has
    /// no members this code can call.
    /// </summary>
    public interface MiroliaAlert : IMiroliaAlert { }

    /// <summary>
    /// One alert, as OnAlertAdded hands it over; nothing here reads it.
    /// </summary>
    public interface IMiroliaAlert { }

    /// <summary>
    /// The preferences event delegates are hidden from COM in the same way. The string ones mark
    /// each name [In, MarshalAs(UnmanagedType.BStr)], so it is marshaled in one direction only, as
    /// a BSTR, the COM string type.
    /// </summary>
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnPrefsChangedEventHandler();
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnWatchlistAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnBasketRemovedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnBasketRenamedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnFXBoardAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnChartRemovedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnChartAddedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrName);
    [ComVisible(false)]
    public delegate void IMiroliaPrefsEvents_OnChartRenamedEventHandler([In, MarshalAs(UnmanagedType.BStr)] string bstrOldName, [In, MarshalAs(UnmanagedType.BStr)] string bstrNewName);

    /// <summary>
    /// One event per preferences callback. The Removed and Added events carry the item's name, and
    /// the Renamed events carry the old name and then the new one.
    /// </summary>
    [ComVisible(false)]
    public interface IMiroliaPrefsEvents_Event
    {
        event IMiroliaPrefsEvents_OnPrefsChangedEventHandler OnPrefsChanged;
        event IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler OnWatchlistRemoved;
        event IMiroliaPrefsEvents_OnWatchlistAddedEventHandler OnWatchlistAdded;
        event IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler OnWatchlistRenamed;
        event IMiroliaPrefsEvents_OnBasketRemovedEventHandler OnBasketRemoved;
        event IMiroliaPrefsEvents_OnBasketAddedEventHandler OnBasketAdded;
        event IMiroliaPrefsEvents_OnBasketRenamedEventHandler OnBasketRenamed;
        event IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler OnFXBoardRemoved;
        event IMiroliaPrefsEvents_OnFXBoardAddedEventHandler OnFXBoardAdded;
        event IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler OnFXBoardRenamed;
        event IMiroliaPrefsEvents_OnChartRemovedEventHandler OnChartRemoved;
        event IMiroliaPrefsEvents_OnChartAddedEventHandler OnChartAdded;
        event IMiroliaPrefsEvents_OnChartRenamedEventHandler OnChartRenamed;
    }

    /// <summary>
    /// Joins the provider's add_/remove_ methods to the events of IMiroliaComMgrEvents_Event, which a
    /// type-library import does in IL under those method names.
    /// </summary>
    internal sealed partial class IMiroliaComMgrEvents_EventProvider
    {
        /// <summary>
        /// Explicit interface implementation, so these events can be reached only through an
        /// IMiroliaComMgrEvents_Event reference, such as a MiroliaComMgr. Each accessor passes the
        /// handler unchanged to the add_ or remove_ method of the same event name.
        /// </summary>
        event IMiroliaComMgrEvents_OnHealthUpdateEventHandler IMiroliaComMgrEvents_Event.OnHealthUpdate { add { add_OnHealthUpdate(value); } remove { remove_OnHealthUpdate(value); } }
        event IMiroliaComMgrEvents_OnAlertAddedEventHandler IMiroliaComMgrEvents_Event.OnAlertAdded { add { add_OnAlertAdded(value); } remove { remove_OnAlertAdded(value); } }
        event IMiroliaComMgrEvents_OnLogonSucceedEventHandler IMiroliaComMgrEvents_Event.OnLogonSucceed { add { add_OnLogonSucceed(value); } remove { remove_OnLogonSucceed(value); } }
        event IMiroliaComMgrEvents_OnLogonDenyEventHandler IMiroliaComMgrEvents_Event.OnLogonDeny { add { add_OnLogonDeny(value); } remove { remove_OnLogonDeny(value); } }
        event IMiroliaComMgrEvents_OnCriticalShutdownEventHandler IMiroliaComMgrEvents_Event.OnCriticalShutdown { add { add_OnCriticalShutdown(value); } remove { remove_OnCriticalShutdown(value); } }
        event IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler IMiroliaComMgrEvents_Event.OnMATGroupAccountRemoved { add { add_OnMATGroupAccountRemoved(value); } remove { remove_OnMATGroupAccountRemoved(value); } }
        event IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler IMiroliaComMgrEvents_Event.OnMATGroupAccountAdded { add { add_OnMATGroupAccountAdded(value); } remove { remove_OnMATGroupAccountAdded(value); } }
        event IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler IMiroliaComMgrEvents_Event.OnMATGroupsGroupAdded { add { add_OnMATGroupsGroupAdded(value); } remove { remove_OnMATGroupsGroupAdded(value); } }
        event IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler IMiroliaComMgrEvents_Event.OnMATGroupsGroupRemoved { add { add_OnMATGroupsGroupRemoved(value); } remove { remove_OnMATGroupsGroupRemoved(value); } }
        event IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler IMiroliaComMgrEvents_Event.OnMATGroupsGroupRenamed { add { add_OnMATGroupsGroupRenamed(value); } remove { remove_OnMATGroupsGroupRenamed(value); } }
        event IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler IMiroliaComMgrEvents_Event.OnMATAccountPercentSet { add { add_OnMATAccountPercentSet(value); } remove { remove_OnMATAccountPercentSet(value); } }
        event IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler IMiroliaComMgrEvents_Event.OnHotKeysModified { add { add_OnHotKeysModified(value); } remove { remove_OnHotKeysModified(value); } }
        event IMiroliaComMgrEvents_OnAlertsRefreshEventHandler IMiroliaComMgrEvents_Event.OnAlertsRefresh { add { add_OnAlertsRefresh(value); } remove { remove_OnAlertsRefresh(value); } }
        event IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler IMiroliaComMgrEvents_Event.OnSessionTokenUpdate { add { add_OnSessionTokenUpdate(value); } remove { remove_OnSessionTokenUpdate(value); } }

        /// <summary>
        /// Unadvises every sink still advised and releases the connection point. Dispose and the
        /// finalizer both run it; a failure here is swallowed, as nothing is left to report to.
        /// </summary>
        private void ReleaseEventSinks()
        {
            // Entered before the try, so the finally only exits a lock that was actually taken.
            // Locking on the provider itself serializes the release with any other code that locks
            // the same object.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Both fields are cleared once the release succeeds, so a second call, for example
                // from the finalizer after Dispose, finds null here and does nothing.
                if (m_ConnectionPoint != null)
                {
                    // Depends on m_aEventSinkHelpers being set whenever m_ConnectionPoint is. A
                    // null list would throw here, the catch would swallow it, and the connection
                    // point would not be released.
                    foreach (IMiroliaComMgrEvents_SinkHelper sinkHelper in m_aEventSinkHelpers)
                    {
                        // m_dwCookie is the value the connection point gave back when that sink
                        // was advised. Unadvise needs it to detach that one sink.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                    }
                    // Comes after the loop because every Unadvise call goes through this wrapper.
                    // ReleaseComObject then drops the runtime callable wrapper's hold on the COM
                    // connection point.
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                    // If any Unadvise threw, the catch skips this line and the next, so both
                    // fields stay set and a later call runs the whole loop again.
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Runs even when an exception was swallowed above, so the lock on the provider is
                // never left held.
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Runs on the finalizer thread when the provider is collected, releasing the connection
        /// point for a provider nobody disposed.
        /// </summary>
        ~IMiroliaComMgrEvents_EventProvider()
        {
            ReleaseEventSinks();
        }
    }

    /// <summary>
    /// Joins the provider's add_/remove_ methods to the events of IMiroliaPrefsEvents_Event, which a
    /// type-library import does in IL under those method names.
    /// </summary>
    internal sealed partial class IMiroliaPrefsEvents_EventProvider
    {
        /// <summary>
        /// Same forwarding as the communications manager provider: explicit implementations that
        /// pass each handler to the add_ or remove_ method of the same preferences event name.
        /// </summary>
        event IMiroliaPrefsEvents_OnPrefsChangedEventHandler IMiroliaPrefsEvents_Event.OnPrefsChanged { add { add_OnPrefsChanged(value); } remove { remove_OnPrefsChanged(value); } }
        event IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler IMiroliaPrefsEvents_Event.OnWatchlistRemoved { add { add_OnWatchlistRemoved(value); } remove { remove_OnWatchlistRemoved(value); } }
        event IMiroliaPrefsEvents_OnWatchlistAddedEventHandler IMiroliaPrefsEvents_Event.OnWatchlistAdded { add { add_OnWatchlistAdded(value); } remove { remove_OnWatchlistAdded(value); } }
        event IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler IMiroliaPrefsEvents_Event.OnWatchlistRenamed { add { add_OnWatchlistRenamed(value); } remove { remove_OnWatchlistRenamed(value); } }
        event IMiroliaPrefsEvents_OnBasketRemovedEventHandler IMiroliaPrefsEvents_Event.OnBasketRemoved { add { add_OnBasketRemoved(value); } remove { remove_OnBasketRemoved(value); } }
        event IMiroliaPrefsEvents_OnBasketAddedEventHandler IMiroliaPrefsEvents_Event.OnBasketAdded { add { add_OnBasketAdded(value); } remove { remove_OnBasketAdded(value); } }
        event IMiroliaPrefsEvents_OnBasketRenamedEventHandler IMiroliaPrefsEvents_Event.OnBasketRenamed { add { add_OnBasketRenamed(value); } remove { remove_OnBasketRenamed(value); } }
        event IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler IMiroliaPrefsEvents_Event.OnFXBoardRemoved { add { add_OnFXBoardRemoved(value); } remove { remove_OnFXBoardRemoved(value); } }
        event IMiroliaPrefsEvents_OnFXBoardAddedEventHandler IMiroliaPrefsEvents_Event.OnFXBoardAdded { add { add_OnFXBoardAdded(value); } remove { remove_OnFXBoardAdded(value); } }
        event IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler IMiroliaPrefsEvents_Event.OnFXBoardRenamed { add { add_OnFXBoardRenamed(value); } remove { remove_OnFXBoardRenamed(value); } }
        event IMiroliaPrefsEvents_OnChartRemovedEventHandler IMiroliaPrefsEvents_Event.OnChartRemoved { add { add_OnChartRemoved(value); } remove { remove_OnChartRemoved(value); } }
        event IMiroliaPrefsEvents_OnChartAddedEventHandler IMiroliaPrefsEvents_Event.OnChartAdded { add { add_OnChartAdded(value); } remove { remove_OnChartAdded(value); } }
        event IMiroliaPrefsEvents_OnChartRenamedEventHandler IMiroliaPrefsEvents_Event.OnChartRenamed { add { add_OnChartRenamed(value); } remove { remove_OnChartRenamed(value); } }

        /// <summary>
        /// Unadvises every sink still advised and releases the connection point. Dispose and the
        /// finalizer both run it; a failure here is swallowed, as nothing is left to report to.
        /// </summary>
        private void ReleaseEventSinks()
        {
            // The same lock, unadvise and release steps as
            // IMiroliaComMgrEvents_EventProvider.ReleaseEventSinks, here over
            // IMiroliaPrefsEvents_SinkHelper cookies.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Null after a successful release, which makes any repeated call a no-op.
                if (m_ConnectionPoint != null)
                {
                    // A null helper list while the connection point is still set would throw here,
                    // and the swallowed exception would leave the connection point unreleased.
                    foreach (IMiroliaPrefsEvents_SinkHelper sinkHelper in m_aEventSinkHelpers)
                    {
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                    }
                    // Released only after the loop, since the Unadvise calls go through this
                    // wrapper.
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    m_aEventSinkHelpers = null;
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                // Always releases the lock taken at the top, including after a swallowed
                // exception.
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Finalizer for a preferences provider that was never disposed; it performs the same
        /// release.
        /// </summary>
        ~IMiroliaPrefsEvents_EventProvider()
        {
            ReleaseEventSinks();
        }
    }
}
