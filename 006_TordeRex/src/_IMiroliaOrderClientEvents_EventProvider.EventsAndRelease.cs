/*
 * Exposes the order client's source-interface events through explicit event members, and tears
 * down the COM event connection that the rest of this partial class keeps. Every subscribe or
 * unsubscribe made through an _IMiroliaOrderClientEvents_Event reference is passed unchanged to
 * the provider's matching add_ or remove_ method, so both routes act on the same sink helpers.
 * ReleaseEventSinks reads and then clears the two shared fields: the connection point and the list
 * of sink helpers, each helper holding the cookie of its own connection.
 */
namespace TordeRex
{
    /// <summary>
    /// Joins the provider's add_/remove_ methods to the events of _IMiroliaOrderClientEvents_Event,
    /// which a type-library import does in IL under those method names.
    /// </summary>
    internal sealed partial class _IMiroliaOrderClientEvents_EventProvider
    {
        /// <summary>
        /// Because these events are explicit implementations, they can be reached only through the
        /// interface type, not as public members of the provider. Each accessor passes the delegate
        /// straight through, so adding or removing a handler through the interface has exactly the
        /// effect of calling add_ or remove_ with it.
        /// </summary>
        event _IMiroliaOrderClientEvents_OnConnectEventHandler _IMiroliaOrderClientEvents_Event.OnConnect { add { add_OnConnect(value); } remove { remove_OnConnect(value); } }
        event _IMiroliaOrderClientEvents_OnCloseEventHandler _IMiroliaOrderClientEvents_Event.OnClose { add { add_OnClose(value); } remove { remove_OnClose(value); } }
        event _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler _IMiroliaOrderClientEvents_Event.OnLogonSucceed { add { add_OnLogonSucceed(value); } remove { remove_OnLogonSucceed(value); } }
        event _IMiroliaOrderClientEvents_OnSubmitEventHandler _IMiroliaOrderClientEvents_Event.OnSubmit { add { add_OnSubmit(value); } remove { remove_OnSubmit(value); } }
        event _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler _IMiroliaOrderClientEvents_Event.OnAcknowledge { add { add_OnAcknowledge(value); } remove { remove_OnAcknowledge(value); } }
        event _IMiroliaOrderClientEvents_OnExecuteEventHandler _IMiroliaOrderClientEvents_Event.OnExecute { add { add_OnExecute(value); } remove { remove_OnExecute(value); } }
        event _IMiroliaOrderClientEvents_OnRemoveEventHandler _IMiroliaOrderClientEvents_Event.OnRemove { add { add_OnRemove(value); } remove { remove_OnRemove(value); } }
        event _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler _IMiroliaOrderClientEvents_Event.OnHistoryAdded { add { add_OnHistoryAdded(value); } remove { remove_OnHistoryAdded(value); } }
        event _IMiroliaOrderClientEvents_OnPositionAddedEventHandler _IMiroliaOrderClientEvents_Event.OnPositionAdded { add { add_OnPositionAdded(value); } remove { remove_OnPositionAdded(value); } }
        event _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler _IMiroliaOrderClientEvents_Event.OnPositionUpdated { add { add_OnPositionUpdated(value); } remove { remove_OnPositionUpdated(value); } }
        event _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler _IMiroliaOrderClientEvents_Event.OnBalanceUpdate { add { add_OnBalanceUpdate(value); } remove { remove_OnBalanceUpdate(value); } }
        event _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler _IMiroliaOrderClientEvents_Event.OnDefaultAccountChanged { add { add_OnDefaultAccountChanged(value); } remove { remove_OnDefaultAccountChanged(value); } }
        event _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler _IMiroliaOrderClientEvents_Event.OnAccountLoading { add { add_OnAccountLoading(value); } remove { remove_OnAccountLoading(value); } }
        event _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler _IMiroliaOrderClientEvents_Event.OnAccountLoaded { add { add_OnAccountLoaded(value); } remove { remove_OnAccountLoaded(value); } }
        event _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler _IMiroliaOrderClientEvents_Event.OnCancelPlaced { add { add_OnCancelPlaced(value); } remove { remove_OnCancelPlaced(value); } }
        event _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler _IMiroliaOrderClientEvents_Event.OnReplacePlaced { add { add_OnReplacePlaced(value); } remove { remove_OnReplacePlaced(value); } }
        event _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler _IMiroliaOrderClientEvents_Event.OnReplaceRejected { add { add_OnReplaceRejected(value); } remove { remove_OnReplaceRejected(value); } }
        event _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler _IMiroliaOrderClientEvents_Event.OnCancelRejected { add { add_OnCancelRejected(value); } remove { remove_OnCancelRejected(value); } }
        event _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler _IMiroliaOrderClientEvents_Event.OnAccountUnavailable { add { add_OnAccountUnavailable(value); } remove { remove_OnAccountUnavailable(value); } }
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler _IMiroliaOrderClientEvents_Event.OnPositionStrategyGroupAdded { add { add_OnPositionStrategyGroupAdded(value); } remove { remove_OnPositionStrategyGroupAdded(value); } }
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler _IMiroliaOrderClientEvents_Event.OnPositionStrategyGroupUpdated { add { add_OnPositionStrategyGroupUpdated(value); } remove { remove_OnPositionStrategyGroupUpdated(value); } }
        event _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler _IMiroliaOrderClientEvents_Event.OnPositionStrategyGroupRemoved { add { add_OnPositionStrategyGroupRemoved(value); } remove { remove_OnPositionStrategyGroupRemoved(value); } }
        event _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler _IMiroliaOrderClientEvents_Event.OnJournalSubmit { add { add_OnJournalSubmit(value); } remove { remove_OnJournalSubmit(value); } }
        event _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler _IMiroliaOrderClientEvents_Event.OnBeforeAccountsReload { add { add_OnBeforeAccountsReload(value); } remove { remove_OnBeforeAccountsReload(value); } }

        /// <summary>
        /// Unadvises every sink still advised and releases the connection point. Dispose and the
        /// finalizer both run it; a failure here is swallowed, as nothing is left to report to.
        /// </summary>
        private void ReleaseEventSinks()
        {
            // The lock on the provider instance stops this teardown from interleaving with any
            // other code that locks the same object. Enter comes before try, so the finally only
            // ever exits a lock that was actually taken.
            System.Threading.Monitor.Enter(this);
            try
            {
                // After the first full run this field is null, so a second call, such as the
                // finalizer after Dispose, skips the whole teardown.
                if (this.m_ConnectionPoint != null)
                {
                    foreach (_IMiroliaOrderClientEvents_SinkHelper pSinkHelper in this.m_aEventSinkHelpers)
                    {
                        // Unadvise takes the cookie that identifies one connection on this
                        // connection point, read here from the helper's m_dwCookie. With three
                        // helpers there are three Unadvise calls.
                        this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                    }
                    // Sinks are detached before the connection point's runtime wrapper is
                    // released, since Unadvise needs a live reference to it. ReleaseComObject
                    // drops the wrapper's reference count at once rather than waiting for garbage
                    // collection.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                    // Both fields are cleared together so they stay consistent: the null
                    // connection point guards the next call, and dropping the list lets the
                    // helpers be collected.
                    this.m_aEventSinkHelpers = null;
                }
            }
            catch (System.Exception)
            {
            }
            finally
            {
                // Exit runs even when the empty catch has swallowed an exception, so the lock is
                // released on every path once Enter has succeeded.
                System.Threading.Monitor.Exit(this);
            }
        }

        /// <summary>
        /// Runs when the collector finalizes the provider and reaches the same teardown as an
        /// explicit release. Because it runs on the finalizer thread, it still takes the lock
        /// inside ReleaseEventSinks.
        /// </summary>
        ~_IMiroliaOrderClientEvents_EventProvider()
        {
            this.ReleaseEventSinks();
        }
    }
}
