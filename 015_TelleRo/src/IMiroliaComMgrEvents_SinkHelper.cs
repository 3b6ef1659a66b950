/*
 * Relays each IMiroliaComMgrEvents callback to the public delegate field of the same name, passing
 * the arguments in the same order without change. Each callback method checks its field for null
 * and returns without doing anything when nothing is assigned. The fields are the only shared
 * state: the internal constructor leaves every one of them null, so handlers have to be assigned
 * before events can reach any listener. m_dwCookie starts at zero and nothing in this class reads
 * it.
 */
using System;
using System.Runtime.InteropServices;
namespace TelleRo {
/// <summary>
/// COM-visible sink that the event source calls back through IMiroliaComMgrEvents; hidden from
/// type-library browsers and exposes no class interface, so callers reach it only through the event
/// interface.
/// </summary>
[System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
[System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
public sealed class IMiroliaComMgrEvents_SinkHelper : IMiroliaComMgrEvents {
    
    /// <summary>
    /// The server index and connection state are forwarded unchanged; when no handler is set, the
    /// callback returns silently, so events that arrive before a handler is assigned are dropped,
    /// not queued.
    /// </summary>
    public void OnHealthUpdate(enumServerIndex a, MBTQUOTELib.enumConnectionState b) {
        if (m_OnHealthUpdateDelegate !=null) {
            m_OnHealthUpdateDelegate(a, b);
            return;
        }
    }
    
    public void OnAlertAdded(MiroliaAlert a) {
        // If the field holds a multicast delegate, every combined handler runs in order; an
        // exception thrown by one skips the handlers after it and propagates back to whoever
        // raised the event.
        if (m_OnAlertAddedDelegate !=null) {
            m_OnAlertAddedDelegate(a);
            return;
        }
    }
    
    public void OnLogonSucceed() {
        if (m_OnLogonSucceedDelegate !=null) {
            m_OnLogonSucceedDelegate();
            return;
        }
    }
    
    public void OnLogonDeny(string a) {
        if (m_OnLogonDenyDelegate !=null) {
            m_OnLogonDenyDelegate(a);
            return;
        }
    }
    
    public void OnCriticalShutdown() {
        if (m_OnCriticalShutdownDelegate !=null) {
            m_OnCriticalShutdownDelegate();
            return;
        }
    }
    
    public void OnMATGroupAccountRemoved(string a, string b) {
        if (m_OnMATGroupAccountRemovedDelegate !=null) {
            m_OnMATGroupAccountRemovedDelegate(a, b);
            return;
        }
    }
    
    /// <summary>
    /// Arguments keep their order, so a handler receives a, b and c exactly as the source sent
    /// them; the double is passed on without rounding or range checks.
    /// </summary>
    public void OnMATGroupAccountAdded(string a, string b, double c) {
        if (m_OnMATGroupAccountAddedDelegate !=null) {
            m_OnMATGroupAccountAddedDelegate(a, b, c);
            return;
        }
    }
    
    public void OnMATGroupsGroupAdded(string a) {
        if (m_OnMATGroupsGroupAddedDelegate !=null) {
            m_OnMATGroupsGroupAddedDelegate(a);
            return;
        }
    }
    
    public void OnMATGroupsGroupRemoved(string a) {
        if (m_OnMATGroupsGroupRemovedDelegate !=null) {
            m_OnMATGroupsGroupRemovedDelegate(a);
            return;
        }
    }
    
    public void OnMATGroupsGroupRenamed(string a, string b) {
        if (m_OnMATGroupsGroupRenamedDelegate !=null) {
            m_OnMATGroupsGroupRenamedDelegate(a, b);
            return;
        }
    }
    
    public void OnMATAccountPercentSet(string a, string b, double c) {
        if (m_OnMATAccountPercentSetDelegate !=null) {
            m_OnMATAccountPercentSetDelegate(a, b, c);
            return;
        }
    }
    
    public void OnHotKeysModified() {
        if (m_OnHotKeysModifiedDelegate !=null) {
            m_OnHotKeysModifiedDelegate();
            return;
        }
    }
    
    public void OnAlertsRefresh() {
        if (m_OnAlertsRefreshDelegate !=null) {
            m_OnAlertsRefreshDelegate();
            return;
        }
    }
    
    /// <summary>
    /// The DateTime is handed on as received, with no conversion of its Kind or time zone.
    /// </summary>
    public void OnSessionTokenUpdate(string a, DateTime b) {
        if (m_OnSessionTokenUpdateDelegate !=null) {
            m_OnSessionTokenUpdateDelegate(a, b);
            return;
        }

    }
    
    /// <summary>
    /// Internal, so only this assembly creates sinks; the explicit nulls and zero match the field
    /// defaults and leave every callback a no-op until a handler is assigned.
    /// </summary>
    internal IMiroliaComMgrEvents_SinkHelper() {
        m_dwCookie = 0;
        m_OnHealthUpdateDelegate = null;
        m_OnAlertAddedDelegate = null;
        m_OnLogonSucceedDelegate = null;
        m_OnLogonDenyDelegate = null;
        m_OnCriticalShutdownDelegate = null;
        m_OnMATGroupAccountRemovedDelegate = null;
        m_OnMATGroupAccountAddedDelegate = null;
        m_OnMATGroupsGroupAddedDelegate = null;
        m_OnMATGroupsGroupRemovedDelegate = null;
        m_OnMATGroupsGroupRenamedDelegate = null;
        m_OnMATAccountPercentSetDelegate = null;
        m_OnHotKeysModifiedDelegate = null;
        m_OnAlertsRefreshDelegate = null;
        m_OnSessionTokenUpdateDelegate = null;
    }

    /// <summary>
    /// Public so owning code can assign or combine handlers directly; each field pairs with the
    /// callback of the same name, and setting one back to null turns that callback into a no-op
    /// again.
    /// </summary>
    public IMiroliaComMgrEvents_OnHealthUpdateEventHandler m_OnHealthUpdateDelegate;  
    public IMiroliaComMgrEvents_OnAlertAddedEventHandler m_OnAlertAddedDelegate;  
    public IMiroliaComMgrEvents_OnLogonSucceedEventHandler m_OnLogonSucceedDelegate;  
    public IMiroliaComMgrEvents_OnLogonDenyEventHandler m_OnLogonDenyDelegate;  
    public IMiroliaComMgrEvents_OnCriticalShutdownEventHandler m_OnCriticalShutdownDelegate;  
    public IMiroliaComMgrEvents_OnMATGroupAccountRemovedEventHandler m_OnMATGroupAccountRemovedDelegate;  
    public IMiroliaComMgrEvents_OnMATGroupAccountAddedEventHandler m_OnMATGroupAccountAddedDelegate;  
    public IMiroliaComMgrEvents_OnMATGroupsGroupAddedEventHandler m_OnMATGroupsGroupAddedDelegate;  
    public IMiroliaComMgrEvents_OnMATGroupsGroupRemovedEventHandler m_OnMATGroupsGroupRemovedDelegate;  
    public IMiroliaComMgrEvents_OnMATGroupsGroupRenamedEventHandler m_OnMATGroupsGroupRenamedDelegate;  
    public IMiroliaComMgrEvents_OnMATAccountPercentSetEventHandler m_OnMATAccountPercentSetDelegate;  
    public IMiroliaComMgrEvents_OnHotKeysModifiedEventHandler m_OnHotKeysModifiedDelegate;  
    public IMiroliaComMgrEvents_OnAlertsRefreshEventHandler m_OnAlertsRefreshDelegate;  
    public IMiroliaComMgrEvents_OnSessionTokenUpdateEventHandler m_OnSessionTokenUpdateDelegate;  
    /// <summary>
    /// Set to zero by the constructor and never read or changed elsewhere in this class; any other
    /// value has to be stored by code outside it.
    /// </summary>
    public int m_dwCookie;  
}
}
