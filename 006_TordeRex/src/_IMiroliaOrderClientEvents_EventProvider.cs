#pragma warning disable 1591

namespace TordeRex
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    
    
    internal sealed partial class _IMiroliaOrderClientEvents_EventProvider : _IMiroliaOrderClientEvents_Event, IDisposable
    {
        /// <summary>
        /// Set once by the constructor and never cleared here. Init asks it for a connection point
        /// whenever m_ConnectionPoint is null, so it has to stay valid for as long as handlers can
        /// be added.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per successful add call, in the order they were added, including
        /// duplicates. It is null before the first add and again after the last sink has been
        /// removed. Remove methods treat null as "nothing subscribed". Items come back as object
        /// and are cast to _IMiroliaOrderClientEvents_SinkHelper.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null means no live connection. Add methods test this field, not the list, to decide
        /// whether to call Init. Init sets it together with m_aEventSinkHelpers, and the last
        /// removal clears both, so outside a call they are either both null or both set.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// Finds the connection point for the event interface on the stored container, then starts
        /// an empty sink list. Both fields are replaced outright. That is why every caller invokes
        /// Init only while m_ConnectionPoint is null, when no sinks are registered.
        /// </summary>
        private void Init()
        {
            // Starts as null; FindConnectionPoint fills it through the out parameter.
            IConnectionPoint connectionPoint = null;
            // The 16 bytes form the interface identifier that is passed to FindConnectionPoint.
            // Every add_ and remove_ method in this class relies on the connection point found for
            // it.
            System.Guid eventsGuid = new Guid(new byte[] {110, 136, 163, 8, 143, 121, 157, 79, 145, 48, 135, 19, 38, 89, 15, 231});
            // The identifier is passed by ref because the COM signature takes it by reference. If
            // the lookup throws, the lines below never run, both fields stay null, and the next
            // add retries the lookup from scratch.
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsGuid, out connectionPoint);
            // Stored only after a successful lookup, so a non-null m_ConnectionPoint always refers
            // to a connection point that was actually found.
            this.m_ConnectionPoint = ((IConnectionPoint)(connectionPoint));
            // A new list is needed here because the last removal sets the list to null. Without
            // it, Add on the list in the add methods would fail after a full unsubscribe and
            // resubscribe.
            this.m_aEventSinkHelpers = new ArrayList();
        }
        
        /// <summary>
        /// Subscribes pHandler to OnConnect. It makes sure a connection point exists, advises a new
        /// sink that carries only this delegate, and records the sink with its cookie. Adding the
        /// same handler twice creates two separate sinks and connections, and it takes two
        /// remove_OnConnect calls to undo them.
        /// </summary>
        public void add_OnConnect(_IMiroliaOrderClientEvents_OnConnectEventHandler pHandler)
        {
            // Takes the same monitor as every other add_ and remove_ method. This keeps Init,
            // Advise and the list update together, so two threads cannot both see a null
            // connection point and both call Init.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Lazy connection: the first subscription, or the first one after everything was
                // removed, triggers the lookup. Example: add, then remove, then add again runs
                // Init twice, once for each add.
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                // A new helper per call, because each sink holds exactly one cookie and that
                // cookie identifies its connection to Unadvise.
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                // Advise registers the sink with the COM source, which returns the connection
                // cookie. If Advise throws, the sink is never stored. The connection point stays
                // initialized, and the lock is still released by the finally block.
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                // Kept on the sink so the matching remove method can pass it to Unadvise later.
                pSink.m_dwCookie = cookie;
                // Only the OnConnect field is assigned here. The remove methods match on the field
                // for their own event, so this sink is found only by remove_OnConnect.
                pSink.m_OnConnectDelegate = pHandler;
                // Recording the sink lets the remove methods locate it by its delegate and read
                // back its cookie.
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                // Exiting in finally releases the monitor even when Init or Advise throws, so
                // later subscribe calls do not block forever.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnConnect. It scans the sinks in order, removes and unadvises
        /// the first one whose OnConnect delegate equals pHandler, and returns. An unknown handler,
        /// a null handler or an empty provider changes nothing.
        /// </summary>
        public void remove_OnConnect(_IMiroliaOrderClientEvents_OnConnectEventHandler pHandler)
        {
            // Same monitor as the add methods, so the list and the connection point are not
            // changed while a subscription is being set up.
            System.Threading.Monitor.Enter(this);
            try
            {
                // A null list means nothing is subscribed yet, or the last sink was already
                // removed, so there is nothing to unadvise.
                if ((this.m_aEventSinkHelpers != null))
                {
                    // The count is captured before the loop. This is sound because each match
                    // returns right after RemoveAt, so the list never shrinks while the loop is
                    // still iterating. The captured value also serves as the size before removal
                    // in the check below.
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        // Every entry in the list was put there by an add method as a
                        // _IMiroliaOrderClientEvents_SinkHelper, so the cast holds.
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        // Only sinks created by add_OnConnect carry an OnConnect delegate; the
                        // null test skips sinks made for other events. Delegate.Equals compares
                        // target and method, so a new delegate instance built from the same method
                        // on the same object still matches.
                        if (((pSinkHelper.m_OnConnectDelegate != null) 
                                    && pSinkHelper.m_OnConnectDelegate.Equals(pHandler)))
                        {
                            // The sink leaves the list before Unadvise. If Unadvise throws, the
                            // sink is already gone from the list.
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            // Unadvise uses the cookie saved at add time to end this sink's
                            // connection, so the source stops calling it.
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // count is the size before removal. With 3 sinks, count is 3, the
                            // method returns, and 2 sinks stay live. With 1 sink, count is 1, so
                            // the code falls through and tears down the connection, because the
                            // list is now empty.
                            if ((count > 1))
                            {
                                return;
                            }
                            // With no sinks left, the runtime reference to the connection point is
                            // released.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            // Clearing both fields returns the provider to its unconnected state,
                            // so the next add of any event goes through Init again and gets a
                            // fresh connection point and list.
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                // Releasing the monitor in finally also covers the early returns inside the loop
                // and any exception from Unadvise or ReleaseComObject.
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnClose in the same way as add_OnConnect. The new sink carries
        /// only an OnClose delegate, so only remove_OnClose can find it later.
        /// </summary>
        public void add_OnClose(_IMiroliaOrderClientEvents_OnCloseEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Whichever add method runs first creates the shared connection point. All events
                // share this one connection point and the one list.
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Sets only the OnClose field, so this sink is invisible to the other remove
                // methods even when they are passed the same handler object.
                pSink.m_OnCloseDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes the first sink whose OnClose delegate equals pHandler and unadvises its cookie.
        /// Sinks for other events sit in the same list and are skipped, but they still count toward
        /// the size that decides teardown.
        /// </summary>
        public void remove_OnClose(_IMiroliaOrderClientEvents_OnCloseEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        // Example: with one OnConnect sink and one OnClose sink, count is 2.
                        // Removing the OnClose handler returns early and leaves the connection
                        // point in place for the OnConnect sink.
                        if (((pSinkHelper.m_OnCloseDelegate != null) 
                                    && pSinkHelper.m_OnCloseDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Teardown needs the list to be empty across all events, not just for
                            // OnClose, because every event shares the one connection point.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnLogonSucceed. After any needed Init, it advises a new sink and
        /// stores it with its cookie.
        /// </summary>
        public void add_OnLogonSucceed(_IMiroliaOrderClientEvents_OnLogonSucceedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                // The cookie is known only after Advise returns, so the sink is advised first and
                // its cookie is filled in afterwards.
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                pSink.m_OnLogonSucceedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes one registration of pHandler from OnLogonSucceed. If the handler was added
        /// twice, one call removes only the earlier sink and the later one stays advised.
        /// </summary>
        public void remove_OnLogonSucceed(_IMiroliaOrderClientEvents_OnLogonSucceedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        // Only sinks that carry an OnLogonSucceed delegate can match; a handler
                        // registered under another event is skipped.
                        if (((pSinkHelper.m_OnLogonSucceedDelegate != null) 
                                    && pSinkHelper.m_OnLogonSucceedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnSubmit with a new sink and its own cookie. Each call adds one
        /// entry to the shared list.
        /// </summary>
        public void add_OnSubmit(_IMiroliaOrderClientEvents_OnSubmitEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                // If the source rejects the sink by throwing here, the list stays unchanged, so no
                // remove call will try to unadvise a cookie that was never issued.
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                pSink.m_OnSubmitDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnSubmit. It does nothing when the list is null or when no
        /// OnSubmit delegate equals the handler.
        /// </summary>
        public void remove_OnSubmit(_IMiroliaOrderClientEvents_OnSubmitEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnSubmitDelegate != null) 
                                    && pSinkHelper.m_OnSubmitDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Example: with 2 sinks, removing the OnSubmit sink gives count 2 and
                            // an early return. Removing the other sink later gives count 1 and
                            // full teardown.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnAcknowledge, following the same lock, Init, Advise and record
        /// sequence as the other add methods.
        /// </summary>
        public void add_OnAcknowledge(_IMiroliaOrderClientEvents_OnAcknowledgeEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Assigned after the cookie, on a sink that is already advised; only the
                // OnAcknowledge field is set.
                pSink.m_OnAcknowledgeDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes and unadvises the first sink whose OnAcknowledge delegate equals pHandler. It
        /// releases the connection point if that sink was the last in the list.
        /// </summary>
        public void remove_OnAcknowledge(_IMiroliaOrderClientEvents_OnAcknowledgeEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnAcknowledgeDelegate != null) 
                                    && pSinkHelper.m_OnAcknowledgeDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // The check compares against the pre-removal size captured before the
                            // loop, not the current list count, which is already one smaller.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnExecute. The lock spans the whole sequence, so a concurrent
        /// remove cannot clear the connection point between Init and Advise.
        /// </summary>
        public void add_OnExecute(_IMiroliaOrderClientEvents_OnExecuteEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnExecute delegate is stored on this sink.
                pSink.m_OnExecuteDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnExecute by matching the OnExecute field, then unadvising
        /// with the stored cookie.
        /// </summary>
        public void remove_OnExecute(_IMiroliaOrderClientEvents_OnExecuteEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnExecuteDelegate != null) 
                                    && pSinkHelper.m_OnExecuteDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Reached only when this was the single remaining sink of any kind.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnRemove. A new connection is advised for each call, even when
        /// the handler is already registered.
        /// </summary>
        public void add_OnRemove(_IMiroliaOrderClientEvents_OnRemoveEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnRemove delegate is stored on this sink.
                pSink.m_OnRemoveDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnRemove. A handler registered under a different event is
        /// never matched here, because the comparison reads only the OnRemove field.
        /// </summary>
        public void remove_OnRemove(_IMiroliaOrderClientEvents_OnRemoveEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnRemoveDelegate != null) 
                                    && pSinkHelper.m_OnRemoveDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Sinks for other events are still registered, so the shared
                            // connection point stays open.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnHistoryAdded. The connection point is created on demand if no
        /// subscription is live.
        /// </summary>
        public void add_OnHistoryAdded(_IMiroliaOrderClientEvents_OnHistoryAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // The OnHistoryAdded field is the one remove_OnHistoryAdded later compares
                // against.
                pSink.m_OnHistoryAddedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnHistoryAdded. At most one sink is removed per call, because
        /// the method returns as soon as it finds a match.
        /// </summary>
        public void remove_OnHistoryAdded(_IMiroliaOrderClientEvents_OnHistoryAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnHistoryAddedDelegate != null) 
                                    && pSinkHelper.m_OnHistoryAddedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            // Nulling the list makes later remove calls return at the null check
                            // until some add runs Init again.
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnPositionAdded. Every event shares one connection point, each
        /// with its own advised sink.
        /// </summary>
        public void add_OnPositionAdded(_IMiroliaOrderClientEvents_OnPositionAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnPositionAdded field is assigned on this sink.
                pSink.m_OnPositionAddedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes the first matching OnPositionAdded registration and leaves any later
        /// duplicates in place.
        /// </summary>
        public void remove_OnPositionAdded(_IMiroliaOrderClientEvents_OnPositionAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnPositionAddedDelegate != null) 
                                    && pSinkHelper.m_OnPositionAddedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            // Unadvise must receive the cookie issued for this very sink by
                            // Advise; another sink's cookie would end the wrong connection.
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnPositionUpdated. The sink is appended at the end of the list,
        /// so removal scans find older registrations first.
        /// </summary>
        public void add_OnPositionUpdated(_IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnPositionUpdated field is assigned on this sink.
                pSink.m_OnPositionUpdatedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnPositionUpdated. Passing null matches nothing, because
        /// Equals(null) on a non-null delegate is false.
        /// </summary>
        public void remove_OnPositionUpdated(_IMiroliaOrderClientEvents_OnPositionUpdatedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnPositionUpdatedDelegate != null) 
                                    && pSinkHelper.m_OnPositionUpdatedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Teardown follows the same order as the other remove methods: release
                            // the connection point, then clear both fields.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnBalanceUpdate with its own sink and cookie.
        /// </summary>
        public void add_OnBalanceUpdate(_IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnBalanceUpdate field is assigned on this sink.
                pSink.m_OnBalanceUpdateDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Removes one OnBalanceUpdate registration equal to pHandler. The connection point closes
        /// only if the list becomes empty.
        /// </summary>
        public void remove_OnBalanceUpdate(_IMiroliaOrderClientEvents_OnBalanceUpdateEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnBalanceUpdateDelegate != null) 
                                    && pSinkHelper.m_OnBalanceUpdateDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Example: with 4 sinks in the list, count is 4 and the method returns
                            // here with 3 left.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnDefaultAccountChanged. An exception from Init or Advise
        /// propagates to the caller after the monitor is released.
        /// </summary>
        public void add_OnDefaultAccountChanged(_IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnDefaultAccountChanged field is assigned on this sink.
                pSink.m_OnDefaultAccountChangedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnDefaultAccountChanged by scanning from the front of the
        /// list.
        /// </summary>
        public void remove_OnDefaultAccountChanged(_IMiroliaOrderClientEvents_OnDefaultAccountChangedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnDefaultAccountChangedDelegate != null) 
                                    && pSinkHelper.m_OnDefaultAccountChangedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // When no sinks remain, the connection point is released before the
                            // fields are cleared, while the reference is still available.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnAccountLoading. As with the other events, each call costs one
        /// Advise on the shared connection point.
        /// </summary>
        public void add_OnAccountLoading(_IMiroliaOrderClientEvents_OnAccountLoadingEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnAccountLoading field is assigned on this sink.
                pSink.m_OnAccountLoadingDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnAccountLoading. If no sink matches, the list and the
        /// connection point are left untouched.
        /// </summary>
        public void remove_OnAccountLoading(_IMiroliaOrderClientEvents_OnAccountLoadingEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnAccountLoadingDelegate != null) 
                                    && pSinkHelper.m_OnAccountLoadingDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // The early return keeps the connection point alive for the sinks that
                            // remain.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnAccountLoaded. The new sink goes to the end of the shared list.
        /// </summary>
        public void add_OnAccountLoaded(_IMiroliaOrderClientEvents_OnAccountLoadedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnAccountLoaded field is assigned on this sink.
                pSink.m_OnAccountLoadedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnAccountLoaded. The matching sink is dropped from the list
        /// before its connection is ended.
        /// </summary>
        public void remove_OnAccountLoaded(_IMiroliaOrderClientEvents_OnAccountLoadedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnAccountLoadedDelegate != null) 
                                    && pSinkHelper.m_OnAccountLoadedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Reached only when the sink just removed was the last one, so no
                            // other event handler is cut off.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnCancelPlaced with a new advised sink.
        /// </summary>
        public void add_OnCancelPlaced(_IMiroliaOrderClientEvents_OnCancelPlacedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnCancelPlaced field is assigned on this sink.
                pSink.m_OnCancelPlacedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnCancelPlaced, matching only the OnCancelPlaced field of
        /// each sink.
        /// </summary>
        public void remove_OnCancelPlaced(_IMiroliaOrderClientEvents_OnCancelPlacedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnCancelPlacedDelegate != null) 
                                    && pSinkHelper.m_OnCancelPlacedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // With the list emptied, releasing here leaves the provider in the
                            // same state as right after construction.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnReplacePlaced. The monitor is held from the null check through
        /// to the list update.
        /// </summary>
        public void add_OnReplacePlaced(_IMiroliaOrderClientEvents_OnReplacePlacedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnReplacePlaced field is assigned on this sink.
                pSink.m_OnReplacePlacedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnReplacePlaced, removing at most one sink.
        /// </summary>
        public void remove_OnReplacePlaced(_IMiroliaOrderClientEvents_OnReplacePlacedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnReplacePlacedDelegate != null) 
                                    && pSinkHelper.m_OnReplacePlacedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // The size captured before removal decides between returning early and
                            // tearing down.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnReplaceRejected. Lazy Init means an unused provider never
        /// queries the container.
        /// </summary>
        public void add_OnReplaceRejected(_IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnReplaceRejected field is assigned on this sink.
                pSink.m_OnReplaceRejectedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnReplaceRejected. When the list is already null, it returns
        /// without touching the connection point.
        /// </summary>
        public void remove_OnReplaceRejected(_IMiroliaOrderClientEvents_OnReplaceRejectedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnReplaceRejectedDelegate != null) 
                                    && pSinkHelper.m_OnReplaceRejectedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Only the last remaining sink triggers this release.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnCancelRejected. It advises a new sink and records its cookie in
        /// the shared list.
        /// </summary>
        public void add_OnCancelRejected(_IMiroliaOrderClientEvents_OnCancelRejectedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnCancelRejected field is assigned on this sink.
                pSink.m_OnCancelRejectedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnCancelRejected. The scan stops at the first sink whose
        /// OnCancelRejected delegate matches.
        /// </summary>
        public void remove_OnCancelRejected(_IMiroliaOrderClientEvents_OnCancelRejectedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnCancelRejectedDelegate != null) 
                                    && pSinkHelper.m_OnCancelRejectedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // Example: 1 sink gives count 1, so the check fails and the connection
                            // point is released below.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnAccountUnavailable through a new sink and cookie.
        /// </summary>
        public void add_OnAccountUnavailable(_IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnAccountUnavailable field is assigned on this sink.
                pSink.m_OnAccountUnavailableDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnAccountUnavailable. Other events' sinks in the list are
        /// never altered.
        /// </summary>
        public void remove_OnAccountUnavailable(_IMiroliaOrderClientEvents_OnAccountUnavailableEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnAccountUnavailableDelegate != null) 
                                    && pSinkHelper.m_OnAccountUnavailableDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // After this release, m_ConnectionPoint must not be used again until
                            // Init assigns a new one, which the next two lines make sure of.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnPositionStrategyGroupAdded with its own advised sink.
        /// </summary>
        public void add_OnPositionStrategyGroupAdded(_IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnPositionStrategyGroupAdded field is assigned on this sink.
                pSink.m_OnPositionStrategyGroupAddedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnPositionStrategyGroupAdded, following the same first-match,
        /// unadvise, maybe-release sequence as the other remove methods.
        /// </summary>
        public void remove_OnPositionStrategyGroupAdded(_IMiroliaOrderClientEvents_OnPositionStrategyGroupAddedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnPositionStrategyGroupAddedDelegate != null) 
                                    && pSinkHelper.m_OnPositionStrategyGroupAddedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            // The connection point stays open because sinks are still registered.
                            if ((count > 1))
                            {
                                return;
                            }
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnPositionStrategyGroupUpdated. The sink is advised before it is
        /// added to the list.
        /// </summary>
        public void add_OnPositionStrategyGroupUpdated(_IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnPositionStrategyGroupUpdated field is assigned on this sink.
                pSink.m_OnPositionStrategyGroupUpdatedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnPositionStrategyGroupUpdated. A handler never added leaves
        /// everything unchanged.
        /// </summary>
        public void remove_OnPositionStrategyGroupUpdated(_IMiroliaOrderClientEvents_OnPositionStrategyGroupUpdatedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnPositionStrategyGroupUpdatedDelegate != null) 
                                    && pSinkHelper.m_OnPositionStrategyGroupUpdatedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Releases the shared connection point once the list holds no sinks.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnPositionStrategyGroupRemoved with a new sink and cookie.
        /// </summary>
        public void add_OnPositionStrategyGroupRemoved(_IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnPositionStrategyGroupRemoved field is assigned on this sink.
                pSink.m_OnPositionStrategyGroupRemovedDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnPositionStrategyGroupRemoved, removing the earliest
        /// matching sink.
        /// </summary>
        public void remove_OnPositionStrategyGroupRemoved(_IMiroliaOrderClientEvents_OnPositionStrategyGroupRemovedEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnPositionStrategyGroupRemovedDelegate != null) 
                                    && pSinkHelper.m_OnPositionStrategyGroupRemovedDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Reached when count was 1, meaning this sink was the only one
                            // registered for any event.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnJournalSubmit. It calls Init first if no connection is live.
        /// </summary>
        public void add_OnJournalSubmit(_IMiroliaOrderClientEvents_OnJournalSubmitEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnJournalSubmit field is assigned on this sink.
                pSink.m_OnJournalSubmitDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnJournalSubmit by delegate equality on the OnJournalSubmit
        /// field.
        /// </summary>
        public void remove_OnJournalSubmit(_IMiroliaOrderClientEvents_OnJournalSubmitEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnJournalSubmitDelegate != null) 
                                    && pSinkHelper.m_OnJournalSubmitDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // Releases the connection point, after which the next subscription
                            // looks it up again.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Subscribes pHandler to OnBeforeAccountsReload, following the same locked Init, Advise
        /// and record sequence as every other add method.
        /// </summary>
        public void add_OnBeforeAccountsReload(_IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_ConnectionPoint == null))
                {
                    this.Init();
                }
                _IMiroliaOrderClientEvents_SinkHelper pSink = new _IMiroliaOrderClientEvents_SinkHelper();
                int cookie = 0;
                this.m_ConnectionPoint.Advise(pSink, out cookie);
                pSink.m_dwCookie = cookie;
                // Only the OnBeforeAccountsReload field is assigned on this sink.
                pSink.m_OnBeforeAccountsReloadDelegate = pHandler;
                this.m_aEventSinkHelpers.Add(pSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Unsubscribes pHandler from OnBeforeAccountsReload. It unadvises one matching sink and,
        /// if that empties the list, drops the connection.
        /// </summary>
        public void remove_OnBeforeAccountsReload(_IMiroliaOrderClientEvents_OnBeforeAccountsReloadEventHandler pHandler)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if ((this.m_aEventSinkHelpers != null))
                {
                    int count = this.m_aEventSinkHelpers.Count;
                    for (int index = 0; (index < count); index++)
                    {
                        _IMiroliaOrderClientEvents_SinkHelper pSinkHelper = ((_IMiroliaOrderClientEvents_SinkHelper)(this.m_aEventSinkHelpers[index]));
                        if (((pSinkHelper.m_OnBeforeAccountsReloadDelegate != null) 
                                    && pSinkHelper.m_OnBeforeAccountsReloadDelegate.Equals(pHandler)))
                        {
                            this.m_aEventSinkHelpers.RemoveAt(index);
                            this.m_ConnectionPoint.Unadvise(pSinkHelper.m_dwCookie);
                            if ((count > 1))
                            {
                                return;
                            }
                            // The connection point is released once the last sink is gone,
                            // matching the other remove methods.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                            this.m_ConnectionPoint = null;
                            this.m_aEventSinkHelpers = null;
                            return;
                        }
                    }
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        
        /// <summary>
        /// Only stores the container; no connection point is looked up until the first add. The
        /// cast queries pContainer for IConnectionPointContainer and throws InvalidCastException if
        /// the object does not support it. A null pContainer passes the cast, and the failure only
        /// appears later, when Init calls FindConnectionPoint on it.
        /// </summary>
        public _IMiroliaOrderClientEvents_EventProvider(object pContainer)
        {
            this.m_ConnectionPointContainer = ((IConnectionPointContainer)(pContainer));
        }
        
        /// <summary>
        /// Hands teardown to ReleaseEventSinks, then calls GC.SuppressFinalize so the runtime skips
        /// any finalizer for this instance once it has been disposed explicitly.
        /// </summary>
        public void Dispose()
        {
            this.ReleaseEventSinks();
            System.GC.SuppressFinalize(this);
        }
    }
}
