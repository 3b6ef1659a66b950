/*
 * Delegate matching OnECNViewChanged, where NewFlags arrives as an enumECNViewFlags value.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaL2Events_OnECNViewChangedEventHandler([In] enumECNViewFlags NewFlags);
}
