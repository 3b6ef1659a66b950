/*
 * Handler type for OnOptionSelected, whose parameter order and types must stay identical to the
 * interface method.
 */
using System.Runtime.InteropServices;
namespace ValreTra
{
    [ComVisible(false)]
    public delegate void _DMiroliaOptChainEvents_OnOptionSelectedEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, [In] double dStrike, [In] int PutCall, [In] int lExpMonth, [In] int lExpYear, [In] int lParam);
}
