/*
 * Handler type for OnAccountChanged on _DMiroliaL2Events, hidden from COM.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaL2Events_OnAccountChangedEventHandler([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);
}
