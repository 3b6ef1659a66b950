/*
 * Bridges COM connection-point events from a preferences event source to .NET delegates.
 * IMiroliaPrefsEvents_EventProvider wraps the source's IConnectionPointContainer, and the first
 * add_ call looks up the connection point for the events interface. Each add_ call creates a new
 * IMiroliaPrefsEvents_SinkHelper, registers it with Advise, stores the returned cookie and the
 * handler in it, and keeps it in a list. When the source raises an event, COM calls the matching
 * method on each advised sink, and the sink forwards the call to its stored delegate if one is
 * set. Each remove_ call unadvises the first sink holding an equal handler by its cookie; when
 * that sink was the only one listed, the connection point is released so the next add_ starts
 * over. All add_ and remove_ calls lock on the provider instance.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;
            
namespace TelleRo
{
  /// <summary>
  /// COM sink for IMiroliaPrefsEvents. FHidden hides it from type-library browsers.
  /// ClassInterfaceType.None means COM sees only the event interface it implements and gets no
  /// generated class interface. The event provider creates one instance per subscription.
  /// </summary>
  [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
  [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
  public sealed class IMiroliaPrefsEvents_SinkHelper : TelleRo.IMiroliaPrefsEvents
  {
    /// <summary>
    /// The provider's add_ methods each set only the field for their own event, so on a sink they
    /// create exactly one of these thirteen delegates is non-null and the other twelve event
    /// methods return without effect.
    /// </summary>
    public IMiroliaPrefsEvents_OnPrefsChangedEventHandler m_OnPrefsChangedDelegate;
    public IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler m_OnWatchlistRemovedDelegate;
    public IMiroliaPrefsEvents_OnWatchlistAddedEventHandler m_OnWatchlistAddedDelegate;
    public IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler m_OnWatchlistRenamedDelegate;
    public IMiroliaPrefsEvents_OnBasketRemovedEventHandler m_OnBasketRemovedDelegate;
    public IMiroliaPrefsEvents_OnBasketAddedEventHandler m_OnBasketAddedDelegate;
    public IMiroliaPrefsEvents_OnBasketRenamedEventHandler m_OnBasketRenamedDelegate;
    public IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler m_OnFXBoardRemovedDelegate;
    public IMiroliaPrefsEvents_OnFXBoardAddedEventHandler m_OnFXBoardAddedDelegate;
    public IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler m_OnFXBoardRenamedDelegate;
    public IMiroliaPrefsEvents_OnChartRemovedEventHandler m_OnChartRemovedDelegate;
    public IMiroliaPrefsEvents_OnChartAddedEventHandler m_OnChartAddedDelegate;
    public IMiroliaPrefsEvents_OnChartRenamedEventHandler m_OnChartRenamedDelegate;
    /// <summary>
    /// Cookie returned by IConnectionPoint.Advise when this sink was registered; the provider
    /// passes it back to Unadvise to end that one registration. It stays 0 until Advise fills it.
    /// </summary>
    public int m_dwCookie;
    
    
    /// <summary>
    /// Called by the event source through the events interface. The null test matters for two
    /// reasons: a sink is advised before its delegate is stored, and sinks created for other events
    /// never get this field set. In both cases the call returns doing nothing.
    /// </summary>
    public void OnPrefsChanged()
    {
      if (this.m_OnPrefsChangedDelegate != null) {
        // An exception thrown by the handler is not caught here and propagates out of this method
        // into the COM call.
        this.m_OnPrefsChangedDelegate();
      }
      else {
        return;
      }
    }
    /// <summary>
    /// The name from the source is passed through unchanged; nothing here checks it for null or
    /// empty.
    /// </summary>
    public void OnWatchlistRemoved(string name)
    {
      if (this.m_OnWatchlistRemovedDelegate != null) {
        this.m_OnWatchlistRemovedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Only a sink whose watchlist-added field was set, as add_OnWatchlistAdded does, forwards this
    /// call; on every other sink it is a no-op.
    /// </summary>
    public void OnWatchlistAdded(string name)
    {
      if (this.m_OnWatchlistAddedDelegate != null) {
        this.m_OnWatchlistAddedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Both names are forwarded in the order the source supplies them, old name first, with no
    /// check or comparison between them.
    /// </summary>
    public void OnWatchlistRenamed(string oldName, string newName)
    {
      if (this.m_OnWatchlistRenamedDelegate != null) {
        this.m_OnWatchlistRenamedDelegate(oldName, newName);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Same null-guarded forwarding as the watchlist methods, keyed to the basket-removed delegate.
    /// </summary>
    public void OnBasketRemoved(string name)
    {
      if (this.m_OnBasketRemovedDelegate != null) {
        this.m_OnBasketRemovedDelegate(name);
      }
      else {
        return;
      }
    }
    public void OnBasketAdded(string name)
    {
      if (this.m_OnBasketAddedDelegate != null) {
        this.m_OnBasketAddedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// As in OnWatchlistRenamed, the old and new basket names reach the handler unchanged and in
    /// that order.
    /// </summary>
    public void OnBasketRenamed(string oldName, string newName)
    {
      if (this.m_OnBasketRenamedDelegate != null) {
        this.m_OnBasketRenamedDelegate(oldName, newName);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Forwards to the FX board removal delegate when one is stored. Several subscribed handlers
    /// each have their own sink, and the source calls each sink separately.
    /// </summary>
    public void OnFXBoardRemoved(string name)
    {
      if (this.m_OnFXBoardRemovedDelegate != null) {
        this.m_OnFXBoardRemovedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Does nothing unless this sink's FX-board-added field holds a delegate, which
    /// add_OnFXBoardAdded sets.
    /// </summary>
    public void OnFXBoardAdded(string name)
    {
      if (this.m_OnFXBoardAddedDelegate != null) {
        this.m_OnFXBoardAddedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Two-argument rename event; the old-then-new order is kept when forwarding.
    /// </summary>
    public void OnFXBoardRenamed(string oldName, string newName)
    {
      if (this.m_OnFXBoardRenamedDelegate != null) {
        this.m_OnFXBoardRenamedDelegate(oldName, newName);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Forwards a chart removal to the stored delegate, but only when one is set.
    /// </summary>
    public void OnChartRemoved(string name)
    {
      if (this.m_OnChartRemovedDelegate != null) {
        this.m_OnChartRemovedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Chart-added counterpart; a sink made for any other event ignores this call.
    /// </summary>
    public void OnChartAdded(string name)
    {
      if (this.m_OnChartAddedDelegate != null) {
        this.m_OnChartAddedDelegate(name);
      }
      else {
        return;
      }
    }
    /// <summary>
    /// Last of the rename events; like the others, it passes both strings through untouched.
    /// </summary>
    public void OnChartRenamed(string oldName, string newName)
    {
      if (this.m_OnChartRenamedDelegate != null) {
        this.m_OnChartRenamedDelegate(oldName, newName);
      }
      else {
        return;
      }
    }
    
    /// <summary>
    /// Internal, so only code in this assembly creates sinks, as the provider's add_ methods do.
    /// </summary>
    internal IMiroliaPrefsEvents_SinkHelper()
      : base()
    {
      // These assignments give the cookie and every delegate the same values the runtime already
      // gives unassigned fields: 0 and null.
      this.m_dwCookie = 0;
      this.m_OnPrefsChangedDelegate = null;
      this.m_OnWatchlistRemovedDelegate = null;
      this.m_OnWatchlistAddedDelegate = null;
      this.m_OnWatchlistRenamedDelegate = null;
      this.m_OnBasketRemovedDelegate = null;
      this.m_OnBasketAddedDelegate = null;
      this.m_OnBasketRenamedDelegate = null;
      this.m_OnFXBoardRemovedDelegate = null;
      this.m_OnFXBoardAddedDelegate = null;
      this.m_OnFXBoardRenamedDelegate = null;
      this.m_OnChartRemovedDelegate = null;
      this.m_OnChartAddedDelegate = null;
      this.m_OnChartRenamedDelegate = null;
    }
  }

  internal sealed partial class IMiroliaPrefsEvents_EventProvider : TelleRo.IMiroliaPrefsEvents_Event, System.IDisposable
  {
    /// <summary>
    /// The event source cast in the constructor. Init asks it for the connection point each time
    /// the provider goes from no subscriptions to one.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
    /// <summary>
    /// Holds every advised sink in the order added, and the remove_ methods scan it from the front.
    /// It is null before the first add_ and again after the last sink is removed; a remove_ call
    /// that sees null does nothing.
    /// </summary>
    private ArrayList m_aEventSinkHelpers;
    /// <summary>
    /// Connection point for the events interface, found lazily by Init. Its being null is the
    /// signal for add_ methods to run Init, so it and the sink list are cleared together.
    /// </summary>
    private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
    
    /// <summary>
    /// Runs under the provider lock from an add_ method when m_ConnectionPoint is null. It builds
    /// the events interface ID from a fixed 16-byte table, looks up the matching connection point,
    /// and starts a new empty sink list.
    /// </summary>
    private void Init()
    {
      System.Runtime.InteropServices.ComTypes.IConnectionPoint connectionPoint = null;
      System.Guid iid;
      // The byte[] constructor of Guid requires exactly 16 bytes. FindConnectionPoint looks up the
      // connection point by the resulting ID, so altering any entry changes which connection point
      // is requested.
      byte[] iidBytes = new byte[16];
      iidBytes[0] = 30;
      iidBytes[1] = 68;
      iidBytes[2] = 143;
      iidBytes[3] = 34;
      iidBytes[4] = 205;
      iidBytes[5] = 111;
      iidBytes[6] = 22;
      iidBytes[7] = 71;
      iidBytes[8] = 173;
      iidBytes[9] = 130;
      iidBytes[10] = 74;
      iidBytes[11] = 219;
      iidBytes[12] = 6;
      iidBytes[13] = 205;
      iidBytes[14] = 138;
      iidBytes[15] = 18;
      iid = new System.Guid(iidBytes);
      // FindConnectionPoint throws a COMException when the container has no connection point for
      // this ID. The exception leaves Init and the add_ call before any sink is created.
      this.m_ConnectionPointContainer.FindConnectionPoint(ref iid, out connectionPoint);
      // Assigned only after the lookup returns, so a failed lookup leaves this field null and the
      // next add_ tries Init again.
      this.m_ConnectionPoint = connectionPoint;
      // A new list on each Init. Any older list is dropped here, which can only happen after the
      // last removal or after a failed first subscription.
      this.m_aEventSinkHelpers = new System.Collections.ArrayList();
    }
    /// <summary>
    /// Subscribes one handler to OnPrefsChanged by giving it a sink of its own. Adding the same
    /// handler twice advises two sinks, so the handler runs twice per event and needs two removals.
    /// </summary>
    public void add_OnPrefsChanged(IMiroliaPrefsEvents_OnPrefsChangedEventHandler handler)
    {
      // Monitor.Enter and Exit on this instance are what a C# lock(this) block does. Every add_
      // and remove_ shares this one lock, so the list and the connection point change under it.
      System.Threading.Monitor.Enter(this);
      try {
        // A null connection point means no subscription of any event is active, either because
        // none was ever added or because the last one was removed.
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        // A new sink on each call; sinks are never shared between handlers or events.
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        // Advise comes before the sink is listed, so if it throws, the sink is never stored and no
        // cookie needs undoing. If the source delivers a call before the handler is assigned
        // below, the sink finds a null delegate and ignores it.
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnPrefsChangedDelegate = handler;
        // Listing the sink is what later lets remove_OnPrefsChanged find its cookie and unadvise
        // it.
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        // Exit in finally keeps the lock balanced even when Init, Advise or Add throws.
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Undoes one earlier add_OnPrefsChanged for an equal handler. Delegate equality compares
    /// target and method, so a new delegate built over the same instance method matches. A null
    /// handler never matches, because Equals(null) on a non-null delegate is false.
    /// </summary>
    public void remove_OnPrefsChanged(IMiroliaPrefsEvents_OnPrefsChangedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          // The outer do-while(true) runs at most once. Every path inside ends in break, so it
          // only serves as a block that can be left early.
          do {
            // count is read before any RemoveAt, so it keeps the number of sinks listed when this
            // call began. Example: with three sinks and a match at index 1, count stays 3, the 1 <
            // count test holds, and the connection is kept for the two sinks left.
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            // An empty but non-null list arises when Init ran but Advise then threw; this guard
            // keeps index 0 of an empty list from being read.
            if (0 >= count)
            {
              break;
            }
            do {
              // The cast holds for lists filled by these methods, since only sinks are ever added.
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              // Only this event's field is read. Sinks made for other events carry null here, and
              // the null test skips them before Equals is called.
              IMiroliaPrefsEvents_OnPrefsChangedEventHandler existing = sinkHelper.m_OnPrefsChangedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                // Only the first matching sink is removed, and the scan stops right after, so the
                // index shift caused by RemoveAt never affects it.
                this.m_aEventSinkHelpers.RemoveAt(index);
                // Unadvise with the stored cookie stops the source from calling this sink. It runs
                // after RemoveAt, so if it throws, the sink is already off the list; the finally
                // still releases the lock.
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                // Example with one sink listed: count is 1 and 1 < 1 is false. This was the last
                // subscription of any event, so the code below tears the connection down.
                if (1 < count)
                {
                  break;
                }
                // Releases the runtime callable wrapper for the connection point. Nulling both
                // fields then makes the next add_ call run Init for a new connection point and
                // list.
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            // Reached when the scan ends with no match; leaves the outer block without touching
            // the list.
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Subscribes an OnWatchlistRemoved handler the same way; the new sink carries the handler only
    /// in its watchlist-removed field.
    /// </summary>
    public void add_OnWatchlistRemoved(IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          // Any add_ method can be the first to run Init. The connection point and list it creates
          // are shared by the sinks of all thirteen events.
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnWatchlistRemovedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Example: handler A added twice for this event gives sinks at indexes 0 and 1. One call
    /// removes index 0; count began at 2, so the connection stays and A still runs once per event
    /// until a second call removes the other sink.
    /// </summary>
    public void remove_OnWatchlistRemoved(IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnWatchlistRemovedEventHandler existing = sinkHelper.m_OnWatchlistRemovedDelegate;
              // For multicast delegates, Equals also compares the invocation lists, so a combined
              // handler is only found by passing an equal combination.
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Subscribes an OnWatchlistAdded handler: one sink per call, advised before the handler is
    /// stored in it.
    /// </summary>
    public void add_OnWatchlistAdded(IMiroliaPrefsEvents_OnWatchlistAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        // Each Advise yields its own cookie, so sinks for the same event are told apart by cookie,
        // not by handler.
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnWatchlistAddedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Removes the first listed sink whose watchlist-added delegate equals the handler; sinks of
    /// other events in the list are passed over.
    /// </summary>
    public void remove_OnWatchlistAdded(IMiroliaPrefsEvents_OnWatchlistAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnWatchlistAddedEventHandler existing = sinkHelper.m_OnWatchlistAddedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                // The count compared here is the list size before removal, not after; after
                // removal the list is one shorter.
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Watchlist rename subscription; the handler will receive old and new names through the sink.
    /// </summary>
    public void add_OnWatchlistRenamed(IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnWatchlistRenamedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Removing an OnWatchlistRenamed handler can end the whole connection if its sink was the only
    /// one listed, whatever events the earlier sinks served.
    /// </summary>
    public void remove_OnWatchlistRenamed(IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnWatchlistRenamedEventHandler existing = sinkHelper.m_OnWatchlistRenamedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Basket-removed subscription. If Advise fails here, the handler is not stored anywhere and no
    /// remove call is needed.
    /// </summary>
    public void add_OnBasketRemoved(IMiroliaPrefsEvents_OnBasketRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnBasketRemovedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// A handler that was never added for basket removal leaves the scan with no match and changes
    /// nothing.
    /// </summary>
    public void remove_OnBasketRemoved(IMiroliaPrefsEvents_OnBasketRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnBasketRemovedEventHandler existing = sinkHelper.m_OnBasketRemovedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Basket-added subscription; the lock makes concurrent adds wait, so two first adds cannot
    /// both run Init.
    /// </summary>
    public void add_OnBasketAdded(IMiroliaPrefsEvents_OnBasketAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnBasketAddedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Match is by delegate equality on the basket-added field only, scanning from the oldest sink
    /// forward.
    /// </summary>
    public void remove_OnBasketAdded(IMiroliaPrefsEvents_OnBasketAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnBasketAddedEventHandler existing = sinkHelper.m_OnBasketAddedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                // The wrapper is released only here, when the last sink goes; while other sinks
                // remain, the same connection point keeps serving them.
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Basket rename subscription, using the shared connection point created by whichever add_ ran
    /// first.
    /// </summary>
    public void add_OnBasketRenamed(IMiroliaPrefsEvents_OnBasketRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnBasketRenamedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Unsubscribes one basket-rename handler; at most one sink is removed per call.
    /// </summary>
    public void remove_OnBasketRenamed(IMiroliaPrefsEvents_OnBasketRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnBasketRenamedEventHandler existing = sinkHelper.m_OnBasketRenamedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// FX board removal subscription; each call adds exactly one sink to the list.
    /// </summary>
    public void add_OnFXBoardRemoved(IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnFXBoardRemovedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Removes one FX-board-removed sink for an equal handler; a null list or no match leaves state
    /// as it was.
    /// </summary>
    public void remove_OnFXBoardRemoved(IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnFXBoardRemovedEventHandler existing = sinkHelper.m_OnFXBoardRemovedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// FX-board-added subscription; the cookie is stored before the handler and the listing, all
    /// under the lock.
    /// </summary>
    public void add_OnFXBoardAdded(IMiroliaPrefsEvents_OnFXBoardAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnFXBoardAddedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Unsubscribe for FX-board-added handlers, following the same first-match,
    /// last-sink-tears-down rule.
    /// </summary>
    public void remove_OnFXBoardAdded(IMiroliaPrefsEvents_OnFXBoardAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnFXBoardAddedEventHandler existing = sinkHelper.m_OnFXBoardAddedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// FX board rename subscription; the sink forwards old and new names to this handler.
    /// </summary>
    public void add_OnFXBoardRenamed(IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnFXBoardRenamedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Removes one FX-board-rename sink; if the list held only that sink, the connection point is
    /// released and both fields are nulled.
    /// </summary>
    public void remove_OnFXBoardRenamed(IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnFXBoardRenamedEventHandler existing = sinkHelper.m_OnFXBoardRenamedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart-removed subscription, structured like every other add_ method here.
    /// </summary>
    public void add_OnChartRemoved(IMiroliaPrefsEvents_OnChartRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnChartRemovedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart-removed unsubscribe; count taken at entry decides whether the connection survives.
    /// </summary>
    public void remove_OnChartRemoved(IMiroliaPrefsEvents_OnChartRemovedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnChartRemovedEventHandler existing = sinkHelper.m_OnChartRemovedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart-added subscription; duplicates are allowed and each gets its own cookie.
    /// </summary>
    public void add_OnChartAdded(IMiroliaPrefsEvents_OnChartAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnChartAddedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart-added unsubscribe; a matched sink is unlisted before Unadvise runs.
    /// </summary>
    public void remove_OnChartAdded(IMiroliaPrefsEvents_OnChartAddedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnChartAddedEventHandler existing = sinkHelper.m_OnChartAddedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart rename subscription, the last of the thirteen add_ methods.
    /// </summary>
    public void add_OnChartRenamed(IMiroliaPrefsEvents_OnChartRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (null == this.m_ConnectionPoint)
        {
          Init();
        }
        TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = new TelleRo.IMiroliaPrefsEvents_SinkHelper();
        int cookie = 0;
        this.m_ConnectionPoint.Advise(sinkHelper, out cookie);
        sinkHelper.m_dwCookie = cookie;
        sinkHelper.m_OnChartRenamedDelegate = handler;
        this.m_aEventSinkHelpers.Add(sinkHelper);
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    /// <summary>
    /// Chart rename unsubscribe; like the others, it does nothing while no subscription exists.
    /// </summary>
    public void remove_OnChartRenamed(IMiroliaPrefsEvents_OnChartRenamedEventHandler handler)
    {
      System.Threading.Monitor.Enter(this);
      try {
        if (this.m_aEventSinkHelpers != null)
        {
          do {
            int count = this.m_aEventSinkHelpers.Count;
            int index = 0;
            if (0 >= count)
            {
              break;
            }
            do {
              TelleRo.IMiroliaPrefsEvents_SinkHelper sinkHelper = (TelleRo.IMiroliaPrefsEvents_SinkHelper)this.m_aEventSinkHelpers[index];
              IMiroliaPrefsEvents_OnChartRenamedEventHandler existing = sinkHelper.m_OnChartRenamedDelegate;
              if ((null != existing) && existing.Equals(handler))
              {
                this.m_aEventSinkHelpers.RemoveAt(index);
                this.m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                if (1 < count)
                {
                  break;
                }
                Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
                this.m_aEventSinkHelpers = null;
                break;
              }
              index = index + 1;
            } while (index < count);
            break;
          } while (true);
        }
      }
      finally {
        System.Threading.Monitor.Exit(this);
      }
    }
    
    /// <summary>
    /// Stores the event source as an IConnectionPointContainer and does nothing else. The cast
    /// throws InvalidCastException if the source does not support that interface, and no connection
    /// point is sought until the first add_ call.
    /// </summary>
    public IMiroliaPrefsEvents_EventProvider(object eventSource)
      : base()
    {
      this.m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)eventSource;
    }
    /// <summary>
    /// Runs ReleaseEventSinks, then calls GC.SuppressFinalize so the garbage collector does not
    /// call a finalizer on this instance afterward.
    /// </summary>
    public void Dispose()
    {
      ReleaseEventSinks();
      System.GC.SuppressFinalize(this);
    }
  }
}
