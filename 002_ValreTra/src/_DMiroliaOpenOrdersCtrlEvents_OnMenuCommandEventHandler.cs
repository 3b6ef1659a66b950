/*
 * Handler type for OnMenuCommand, receiving the symbol, an IDispatch-backed object and the
 * MenuItem string.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaOpenOrdersCtrlEvents_OnMenuCommandEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] string MenuItem);
}
