/*
 * Delegate matching OnInitMenu on _DMiroliaOrderBookEvents, where handlers must set
 * pbstrMenuItemList before returning.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaOrderBookEvents_OnInitMenuEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);
}
