/*
 * Delegate matching OnInitMenu, where every handler must set pbstrMenuItemList, which is marshaled
 * back as a BSTR.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaOpenOrdersCtrlEvents_OnInitMenuEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] out string pbstrMenuItemList);
}
