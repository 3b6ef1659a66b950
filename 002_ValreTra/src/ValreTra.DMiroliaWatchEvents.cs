/*
 * Declares a bit-flag enum of view options and, for each watchlist event, a delegate with the same
 * parameters and marshaling, so managed handlers can be bound to those events by signature.
 */
namespace ValreTra
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Each member is a distinct single bit, so values combine with bitwise OR and are tested with
    /// AND; for example evfMPIDs | evfLevel2 is 0x81, which is 129.
    /// </summary>
    [Guid("77E85395-F99D-469B-9D8D-09BF2A46B6C4")]
    public enum enumECNViewFlags
    {
        evfMPIDs = 1,
        evfINETBook = 2,
        evfNYOB = 4,
        evfArcaBook = 8,
        evfECNs = 0x10,
        evfIncaBook = 0x20,
        evfBATS = 0x40,
        evfLevel2 = 0x80,
        evfRegion = 0x100
    }

    /// <summary>
    /// These watchlist delegates are hidden from COM and must mirror _DMiroliaWatchEvents
    /// signatures exactly.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnAccountChangedEventHandler([MarshalAs(UnmanagedType.IDispatch)] object pNewAcct);

    /// <summary>
    /// pbHandled is passed by reference in both directions, so a value that a handler assigns is
    /// seen by the event's caller.
    /// </summary>
    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnBrowseToEventHandler([MarshalAs(UnmanagedType.BStr)] string URL, [In, Out] ref bool pbHandled);

    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnManualSymbolFocusChangedEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol);

    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnOETemplateChangedEventHandler(int NewTemplate);

    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnSymbolItemChangedEventHandler([MarshalAs(UnmanagedType.BStr)] string Symbol, bool bMouse);

    [ComVisible(false)]
    public delegate void _DMiroliaWatchEvents_OnWatchlistChangedEventHandler([MarshalAs(UnmanagedType.BStr)] string NewList);
}
