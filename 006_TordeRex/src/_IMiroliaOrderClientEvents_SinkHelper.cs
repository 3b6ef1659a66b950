/*
 * Receives callbacks through the _IMiroliaOrderClientEvents interface and passes each one to a
 * matching delegate field, so ordinary .NET handlers can respond to connection, order, position,
 * account and journal notifications. Whoever raises the events calls the interface methods on one
 * shared instance. Each of the 24 methods reads only its own delegate field, so handlers can be
 * set or cleared for one event without affecting the others. A method whose delegate is null
 * returns without doing anything, which makes every event optional. Apart from the delegates, the
 * only state is an integer cookie that the class stores but never reads.
 */
namespace TordeRex {
    /// <summary>
    /// ClassInterfaceType.None means COM gets no automatically generated class interface for this
    /// type, so it is reached only through the interfaces it implements. The FHidden flag on the
    /// next attribute marks the type as hidden in a type library, so type browsers do not list it.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class _IMiroliaOrderClientEvents_SinkHelper : _IMiroliaOrderClientEvents {
        /// <summary>
        /// There is one public delegate field per event method, named after it, so the owning code
        /// can assign handlers directly. Because delegates are multicast, a field can hold several
        /// combined handlers, and the matching method then calls them in the order they were
        /// combined.
        /// </summary>
        public _IMiroliaOrderClientEvents_OnConnectEventHandler m_OnConnectDelegate;

        public _IMiroliaOrderClientEvents_OnCloseEventHandler m_OnCloseDelegate;

        public _IMiroliaOrderClientEvents_OnLogonSucceedEventHandler m_OnLogonSucceedDelegate;

        public _IMiroliaOrderClientEvents_OnSubmitEventHandler m_OnSubmitDelegate;

        public _IMiroliaOrderClientEvents_OnAcknowledgeEventHandler m_OnAcknowledgeDelegate;

        public _IMiroliaOrderClientEvents_OnExecuteEventHandler m_OnExecuteDelegate;

        public _IMiroliaOrderClientEvents_OnRemoveEventHandler m_OnRemoveDelegate;

        public _IMiroliaOrderClientEvents_OnHistoryAddedEventHandler m_OnHistoryAddedDelegate;

        public _IMiroliaOrderClientEvents_OnPositionAddedEventHandler m_OnPositionAddedDelegate;

        public _IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler m_OnPositionUpdatedDelegate;

        public _IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler m_OnBalanceUpdateDelegate;

        public _IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler m_OnDefaultAccountChangedDelegate;

        public _IMiroliaOrderClientEvents_OnAccountLoadingEventHandler m_OnAccountLoadingDelegate;

        public _IMiroliaOrderClientEvents_OnAccountLoadedEventHandler m_OnAccountLoadedDelegate;

        public _IMiroliaOrderClientEvents_OnCancelPlacedEventHandler m_OnCancelPlacedDelegate;

        public _IMiroliaOrderClientEvents_OnReplacePlacedEventHandler m_OnReplacePlacedDelegate;

        public _IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler m_OnReplaceRejectedDelegate;

        public _IMiroliaOrderClientEvents_OnCancelRejectedEventHandler m_OnCancelRejectedDelegate;

        public _IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler m_OnAccountUnavailableDelegate;

        public _IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler m_OnPositionStrategyGroupAddedDelegate;

        public _IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler m_OnPositionStrategyGroupUpdatedDelegate;

        public _IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler m_OnPositionStrategyGroupRemovedDelegate;

        public _IMiroliaOrderClientEvents_OnJournalSubmitEventHandler m_OnJournalSubmitDelegate;

        public _IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler m_OnBeforeAccountsReloadDelegate;

        /// <summary>
        /// Starts at zero; nothing in this class reads or changes it afterwards, so its meaning
        /// depends on whoever writes it.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// The null check matters because invoking a null delegate throws NullReferenceException,
        /// so an event with no subscriber is simply ignored. An exception thrown by a handler is
        /// not caught here and propagates out of this method to its caller.
        /// </summary>
        public void OnConnect(int code) {
            if ((this.m_OnConnectDelegate != null)) {
                this.m_OnConnectDelegate(code);
            }
        }

        /// <summary>
        /// Uses the same pattern as OnConnect but with its own field. The close code is forwarded
        /// exactly as received.
        /// </summary>
        public void OnClose(int code) {
            if ((this.m_OnCloseDelegate != null)) {
                this.m_OnCloseDelegate(code);
            }
        }

        /// <summary>
        /// Takes no arguments, so the handler learns only that the event occurred.
        /// </summary>
        public void OnLogonSucceed() {
            if ((this.m_OnLogonSucceedDelegate != null)) {
                this.m_OnLogonSucceedDelegate();
            }
        }

        /// <summary>
        /// OnSubmit, OnAcknowledge, OnExecute and OnRemove all carry a MiroliaOpenOrder but invoke
        /// different fields. A handler that should see all four must therefore be assigned to each
        /// field.
        /// </summary>
        public void OnSubmit(MiroliaOpenOrder order) {
            if ((this.m_OnSubmitDelegate != null)) {
                this.m_OnSubmitDelegate(order);
            }
        }

        public void OnAcknowledge(MiroliaOpenOrder order) {
            if ((this.m_OnAcknowledgeDelegate != null)) {
                this.m_OnAcknowledgeDelegate(order);
            }
        }

        public void OnExecute(MiroliaOpenOrder order) {
            if ((this.m_OnExecuteDelegate != null)) {
                this.m_OnExecuteDelegate(order);
            }
        }

        public void OnRemove(MiroliaOpenOrder order) {
            if ((this.m_OnRemoveDelegate != null)) {
                this.m_OnRemoveDelegate(order);
            }
        }

        /// <summary>
        /// History entries arrive through their own field, separate from the open-order events
        /// above.
        /// </summary>
        public void OnHistoryAdded(MiroliaOrderHistory history) {
            if ((this.m_OnHistoryAddedDelegate != null)) {
                this.m_OnHistoryAddedDelegate(history);
            }
        }

        public void OnPositionAdded(MiroliaPosition position) {
            if ((this.m_OnPositionAddedDelegate != null)) {
                this.m_OnPositionAddedDelegate(position);
            }
        }

        public void OnPositionUpdated(MiroliaPosition position) {
            if ((this.m_OnPositionUpdatedDelegate != null)) {
                this.m_OnPositionUpdatedDelegate(position);
            }
        }

        /// <summary>
        /// Balance, default-account, loading and loaded events share the MiroliaAccount parameter
        /// type but remain separate fields. This lets code subscribe to OnAccountLoaded without
        /// also receiving OnAccountLoading.
        /// </summary>
        public void OnBalanceUpdate(MiroliaAccount account) {
            if ((this.m_OnBalanceUpdateDelegate != null)) {
                this.m_OnBalanceUpdateDelegate(account);
            }
        }

        public void OnDefaultAccountChanged(MiroliaAccount account) {
            if ((this.m_OnDefaultAccountChangedDelegate != null)) {
                this.m_OnDefaultAccountChangedDelegate(account);
            }
        }

        public void OnAccountLoading(MiroliaAccount account) {
            if ((this.m_OnAccountLoadingDelegate != null)) {
                this.m_OnAccountLoadingDelegate(account);
            }
        }

        public void OnAccountLoaded(MiroliaAccount account) {
            if ((this.m_OnAccountLoadedDelegate != null)) {
                this.m_OnAccountLoadedDelegate(account);
            }
        }

        /// <summary>
        /// Cancel and replace outcomes come through four methods, placed and rejected for each, and
        /// every one of them carries the affected open order.
        /// </summary>
        public void OnCancelPlaced(MiroliaOpenOrder order) {
            if ((this.m_OnCancelPlacedDelegate != null)) {
                this.m_OnCancelPlacedDelegate(order);
            }
        }

        public void OnReplacePlaced(MiroliaOpenOrder order) {
            if ((this.m_OnReplacePlacedDelegate != null)) {
                this.m_OnReplacePlacedDelegate(order);
            }
        }

        public void OnReplaceRejected(MiroliaOpenOrder order) {
            if ((this.m_OnReplaceRejectedDelegate != null)) {
                this.m_OnReplaceRejectedDelegate(order);
            }
        }

        public void OnCancelRejected(MiroliaOpenOrder order) {
            if ((this.m_OnCancelRejectedDelegate != null)) {
                this.m_OnCancelRejectedDelegate(order);
            }
        }

        /// <summary>
        /// Forwards the account unchanged, in the same way as the other account events.
        /// </summary>
        public void OnAccountUnavailable(MiroliaAccount account) {
            if ((this.m_OnAccountUnavailableDelegate != null)) {
                this.m_OnAccountUnavailableDelegate(account);
            }
        }

        /// <summary>
        /// The added, updated and removed notifications for position strategy groups each invoke a
        /// separate field with the group object.
        /// </summary>
        public void OnPositionStrategyGroupAdded(MiroliaPositionStrategyGroup group) {
            if ((this.m_OnPositionStrategyGroupAddedDelegate != null)) {
                this.m_OnPositionStrategyGroupAddedDelegate(group);
            }
        }

        public void OnPositionStrategyGroupUpdated(MiroliaPositionStrategyGroup group) {
            if ((this.m_OnPositionStrategyGroupUpdatedDelegate != null)) {
                this.m_OnPositionStrategyGroupUpdatedDelegate(group);
            }
        }

        public void OnPositionStrategyGroupRemoved(MiroliaPositionStrategyGroup group) {
            if ((this.m_OnPositionStrategyGroupRemovedDelegate != null)) {
                this.m_OnPositionStrategyGroupRemovedDelegate(group);
            }
        }

        /// <summary>
        /// The message is forwarded without any null or empty check, so handling either case is
        /// left to the handler.
        /// </summary>
        public void OnJournalSubmit(string message) {
            if ((this.m_OnJournalSubmitDelegate != null)) {
                this.m_OnJournalSubmitDelegate(message);
            }
        }

        /// <summary>
        /// Takes no parameters, like OnLogonSucceed, so the handler is only told that the event
        /// happened.
        /// </summary>
        public void OnBeforeAccountsReload() {
            if ((this.m_OnBeforeAccountsReloadDelegate != null)) {
                this.m_OnBeforeAccountsReloadDelegate();
            }
        }

        /// <summary>
        /// Because the constructor is internal, only code in the same assembly can create the sink.
        /// Every delegate starts as null, so each event method does nothing until a handler is
        /// assigned, and the cookie starts at zero. These assignments match the default values the
        /// runtime already gives fields.
        /// </summary>
        internal _IMiroliaOrderClientEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_OnConnectDelegate = null;
            this.m_OnCloseDelegate = null;
            this.m_OnLogonSucceedDelegate = null;
            this.m_OnSubmitDelegate = null;
            this.m_OnAcknowledgeDelegate = null;
            this.m_OnExecuteDelegate = null;
            this.m_OnRemoveDelegate = null;
            this.m_OnHistoryAddedDelegate = null;
            this.m_OnPositionAddedDelegate = null;
            this.m_OnPositionUpdatedDelegate = null;
            this.m_OnBalanceUpdateDelegate = null;
            this.m_OnDefaultAccountChangedDelegate = null;
            this.m_OnAccountLoadingDelegate = null;
            this.m_OnAccountLoadedDelegate = null;
            this.m_OnCancelPlacedDelegate = null;
            this.m_OnReplacePlacedDelegate = null;
            this.m_OnReplaceRejectedDelegate = null;
            this.m_OnCancelRejectedDelegate = null;
            this.m_OnAccountUnavailableDelegate = null;
            this.m_OnPositionStrategyGroupAddedDelegate = null;
            this.m_OnPositionStrategyGroupUpdatedDelegate = null;
            this.m_OnPositionStrategyGroupRemovedDelegate = null;
            this.m_OnJournalSubmitDelegate = null;
            this.m_OnBeforeAccountsReloadDelegate = null;
        }
    }
}
