/*
 * Handler type for OnMenuCommand on _DMiroliaOrderBookEvents, receiving the symbol, an object and
 * MenuItem.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaOrderBookEvents_OnMenuCommandEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [MarshalAs(UnmanagedType.IDispatch)] object pSelOpenOrder, [MarshalAs(UnmanagedType.BStr)] string MenuItem);
}
