/*
 * Bridges COM connection-point events to .NET delegates. Each handler added for any event gets its
 * own sink helper, and every helper is advised on one shared connection point and kept in one
 * shared list. Init looks up the connection point lazily on the first add, using the container
 * given to the constructor. It is released when the last helper of any event type is removed, so
 * the next add looks it up again. Every add and remove method locks on the provider because they
 * all change these fields, and Dispose passes cleanup to ReleaseEventSinks.
 */
namespace TelleRo
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using System.Collections;

    internal sealed partial class IMiroliaComMgrEvents_EventProvider : IMiroliaComMgrEvents_Event, IDisposable
    {
        /// <summary>
        /// The constructor sets this and nothing else changes it; Init asks it for the connection
        /// point whenever the provider goes from no subscriptions to one.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per successful add, for every event type together. It is null
        /// before the first add and again after the last remove, and its size decides when the
        /// connection point is released.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Also acts as the initialized flag: each add method calls Init while this is null, and
        /// the last remove sets it back to null together with the list.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;

        /// <summary>
        /// Finds the connection point for the event interface and starts an empty helper list. Only
        /// the add methods call it, inside their lock, and only while m_ConnectionPoint is null.
        /// </summary>
        private void Init()
        {
            IConnectionPoint tmp;
            // This sixteen-byte identifier must be kept byte for byte, because FindConnectionPoint
            // matches on the exact interface identifier.
            Guid g = new Guid(new byte[] { 0x98, 0xdb, 0xbf, 0xc1, 0x46, 0xef, 0xee, 0x4a, 0xbb, 0x35, 0xc3, 0x6d, 0xec, 0x8e, 0x68, 0x86 });
            // If this throws, neither field is assigned and m_ConnectionPoint stays null, so the
            // next add runs Init again.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out tmp);

            m_ConnectionPoint = (IConnectionPoint)tmp;
            // Init creates a new list each time because the last remove nulls the old list
            // together with the connection point.
            m_aEventSinkHelpers = new ArrayList();
            return;
        }

        /// <summary>
        /// Subscribes handler by advising a new sink helper on the shared connection point. Each
        /// call makes one helper, so adding the same handler twice creates two COM subscriptions,
        /// and each one needs its own remove.
        /// </summary>
        public void add_OnHealthUpdate(IMiroliaComMgrEvents_OnHealthUpdateEventHandler handler)
        {
            // Locks on the provider because every add and remove method changes the same two
            // fields; without the lock, two first adds could both run Init.
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                // Advise runs before the list insertion, so if it throws the list gets no entry
                // for a subscription that was never made.
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                // Unadvise accepts only this cookie, so it must be stored on the helper that the
                // remove method will find later.
                sinkHelper.m_dwCookie = cookie;
                // Each helper gets exactly one delegate field; every remove method checks only the
                // field for its own event.
                sinkHelper.m_OnHealthUpdateDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Cancels one subscription of handler: the first helper in list order whose OnHealthUpdate
        /// delegate equals it. A handler that was never added, or null, changes nothing, because no
        /// stored delegate equals it and the loop just ends.
        /// </summary>
        public void remove_OnHealthUpdate(IMiroliaComMgrEvents_OnHealthUpdateEventHandler handler)
        {
            lock (this)
            {
                // A null list means nothing is subscribed, either because nothing was added yet or
                // because everything was removed, so there is nothing to unadvise.
                if (m_aEventSinkHelpers == null) return;

                // Count is read once before the loop. That is enough only because the loop breaks
                // right after its single RemoveAt, so it never indexes the shortened list.
                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    // Delegate equality compares target and method, so a new delegate made from
                    // the same method on the same object still matches the stored one.
                    if ((sinkHelper.m_OnHealthUpdateDelegate != null) && (sinkHelper.m_OnHealthUpdateDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        // Only this helper stops getting calls; helpers for other events keep
                        // their own cookies and stay advised.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        // count is the size before RemoveAt, so 1 means the list is now empty.
                        // Example: with one OnHealthUpdate and one OnAlertAdded handler, removing
                        // the first sees count 2 and keeps the connection point, and removing the
                        // second sees count 1 and releases it.
                        if (count == 1)
                        {
                            // Releases the runtime's reference to the connection point now instead
                            // of waiting for garbage collection. Both fields then go null so the
                            // next add runs Init again.
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        // Removes only one matching subscription per call, just as add makes one
                        // per call.
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Follows the same steps as add_OnHealthUpdate but puts handler in the helper's
        /// OnAlertAdded field; it shares the connection point and the list with every other event.
        /// </summary>
        public void add_OnAlertAdded(IMiroliaComMgrEvents_OnAlertAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnAlertAddedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Looks for the first helper whose OnAlertAdded delegate equals handler; helpers made for
        /// other events are skipped because this field is null on them.
        /// </summary>
        public void remove_OnAlertAdded(IMiroliaComMgrEvents_OnAlertAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnAlertAddedDelegate != null) && (sinkHelper.m_OnAlertAddedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        // Releases only when this was the last helper of any event type, not just
                        // the last OnAlertAdded one.
                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// If this is the first subscription of any kind, Init runs here, and the lookup happens
        /// while the lock is held.
        /// </summary>
        public void add_OnLogonSucceed(IMiroliaComMgrEvents_OnLogonSucceedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnLogonSucceedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Duplicates are removed in list order: if handler was added twice, the first call
        /// unadvises the earlier cookie and the second call unadvises the later one.
        /// </summary>
        public void remove_OnLogonSucceed(IMiroliaComMgrEvents_OnLogonSucceedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnLogonSucceedDelegate != null) && (sinkHelper.m_OnLogonSucceedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Each handler costs one Advise call, so three handlers on this event make three advised
        /// sinks, and the source calls each one separately.
        /// </summary>
        public void add_OnLogonDeny(IMiroliaComMgrEvents_OnLogonDenyEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnLogonDenyDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Matches on the OnLogonDeny field in the same way as remove_OnHealthUpdate, and releases
        /// the connection point only if the list held a single helper.
        /// </summary>
        public void remove_OnLogonDeny(IMiroliaComMgrEvents_OnLogonDenyEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnLogonDenyDelegate != null) && (sinkHelper.m_OnLogonDenyDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same steps as the other add methods. The new helper carries only the OnCriticalShutdown
        /// delegate, and its other delegate fields stay null.
        /// </summary>
        public void add_OnCriticalShutdown(IMiroliaComMgrEvents_OnCriticalShutdownEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnCriticalShutdownDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Worked case: the list holds [A for OnLogonDeny, B for OnCriticalShutdown]. Removing B
        /// skips index 0 because its field is null, matches index 1 and removes it; count was 2, so
        /// the connection point stays.
        /// </summary>
        public void remove_OnCriticalShutdown(IMiroliaComMgrEvents_OnCriticalShutdownEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnCriticalShutdownDelegate != null) && (sinkHelper.m_OnCriticalShutdownDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes through a new helper whose only set field is OnMATGroupAccountRemoved; the
        /// cookie from Advise is stored before the helper goes into the list.
        /// </summary>
        public void add_OnMATGroupAccountRemoved(IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATGroupAccountRemovedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Unadvises the first helper whose OnMATGroupAccountRemoved delegate equals handler. It
        /// returns at once when the list is null.
        /// </summary>
        public void remove_OnMATGroupAccountRemoved(IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATGroupAccountRemovedDelegate != null) && (sinkHelper.m_OnMATGroupAccountRemovedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Same pattern: Init runs if needed, then Advise, then the cookie and the
        /// OnMATGroupAccountAdded delegate are stored, then the helper is added to the list.
        /// </summary>
        public void add_OnMATGroupAccountAdded(IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATGroupAccountAddedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Removes one OnMATGroupAccountAdded subscription. If handler matches no helper, the list
        /// and the connection point are left as they were.
        /// </summary>
        public void remove_OnMATGroupAccountAdded(IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATGroupAccountAddedDelegate != null) && (sinkHelper.m_OnMATGroupAccountAddedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Adds one helper for OnMATGroupsGroupAdded; a second add of the same handler makes a
        /// second, independent subscription.
        /// </summary>
        public void add_OnMATGroupsGroupAdded(IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATGroupsGroupAddedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Scans the whole list, which can hold helpers of every event type, and stops at the first
        /// helper whose OnMATGroupsGroupAdded field equals handler.
        /// </summary>
        public void remove_OnMATGroupsGroupAdded(IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATGroupsGroupAddedDelegate != null) && (sinkHelper.m_OnMATGroupsGroupAddedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Advises a new helper for OnMATGroupsGroupRemoved on the shared connection point and
        /// records it so a later remove can find its cookie.
        /// </summary>
        public void add_OnMATGroupsGroupRemoved(IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATGroupsGroupRemovedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Example: the list holds only this event's helper, so count is 1. The helper is removed
        /// and unadvised, and then both the connection point and the list are dropped.
        /// </summary>
        public void remove_OnMATGroupsGroupRemoved(IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATGroupsGroupRemovedDelegate != null) && (sinkHelper.m_OnMATGroupsGroupRemovedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes handler for OnMATGroupsGroupRenamed with its own cookie, while holding the
        /// same lock as every other add and remove.
        /// </summary>
        public void add_OnMATGroupsGroupRenamed(IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATGroupsGroupRenamedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Cancels the first OnMATGroupsGroupRenamed subscription that matches handler; helpers for
        /// other events never match here.
        /// </summary>
        public void remove_OnMATGroupsGroupRenamed(IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATGroupsGroupRenamedDelegate != null) && (sinkHelper.m_OnMATGroupsGroupRenamedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Adds a helper for OnMATAccountPercentSet; if the connection point was released earlier,
        /// Init looks it up again first.
        /// </summary>
        public void add_OnMATAccountPercentSet(IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnMATAccountPercentSetDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Removes one OnMATAccountPercentSet subscription by its stored cookie, releasing the
        /// connection point if the list is now empty.
        /// </summary>
        public void remove_OnMATAccountPercentSet(IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnMATAccountPercentSetDelegate != null) && (sinkHelper.m_OnMATAccountPercentSetDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Advises a new helper that carries only the OnHotKeysModified delegate.
        /// </summary>
        public void add_OnHotKeysModified(IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnHotKeysModifiedDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Removes the first helper whose OnHotKeysModified delegate equals handler; later
        /// duplicates stay subscribed until they are removed too.
        /// </summary>
        public void remove_OnHotKeysModified(IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnHotKeysModifiedDelegate != null) && (sinkHelper.m_OnHotKeysModifiedDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Subscribes handler for OnAlertsRefresh through its own sink helper and cookie.
        /// </summary>
        public void add_OnAlertsRefresh(IMiroliaComMgrEvents_OnAlertsRefreshEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnAlertsRefreshDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Returns early on a null list; otherwise removes and unadvises one matching
        /// OnAlertsRefresh helper.
        /// </summary>
        public void remove_OnAlertsRefresh(IMiroliaComMgrEvents_OnAlertsRefreshEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnAlertsRefreshDelegate != null) && (sinkHelper.m_OnAlertsRefreshDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Adds a helper for OnSessionTokenUpdate in the same way as the other add methods.
        /// </summary>
        public void add_OnSessionTokenUpdate(IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                IMiroliaComMgrEvents_SinkHelper sinkHelper = new IMiroliaComMgrEvents_SinkHelper();

                int cookie = 0;
                m_ConnectionPoint.Advise(sinkHelper, out cookie);
                sinkHelper.m_dwCookie = cookie;
                sinkHelper.m_OnSessionTokenUpdateDelegate = handler;
                m_aEventSinkHelpers.Add(sinkHelper);
            }
        }

        /// <summary>
        /// Removes one OnSessionTokenUpdate subscription, and drops the shared connection point
        /// only if the list held a single helper.
        /// </summary>
        public void remove_OnSessionTokenUpdate(IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler handler)
        {
            lock (this)
            {
                if (m_aEventSinkHelpers == null) return;

                int count = m_aEventSinkHelpers.Count;
                for (int index = 0; index < count; index++)
                {
                    IMiroliaComMgrEvents_SinkHelper sinkHelper = (IMiroliaComMgrEvents_SinkHelper)m_aEventSinkHelpers[index];
                    if ((sinkHelper.m_OnSessionTokenUpdateDelegate != null) && (sinkHelper.m_OnSessionTokenUpdateDelegate.Equals(handler)))
                    {
                        m_aEventSinkHelpers.RemoveAt(index);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);

                        if (count == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }

                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Keeps only the container, and no COM call happens until the first add. The cast throws
        /// InvalidCastException if container does not expose IConnectionPointContainer.
        /// </summary>
        public IMiroliaComMgrEvents_EventProvider(Object container)
        {
            m_ConnectionPointContainer = (IConnectionPointContainer)container;
        }

        /// <summary>
        /// Calls ReleaseEventSinks for cleanup, then tells the runtime not to call a finalizer for
        /// this object, because cleanup has already run here.
        /// </summary>
        public void Dispose()
        {
            ReleaseEventSinks();
            GC.SuppressFinalize(this);
        }
    }
}
