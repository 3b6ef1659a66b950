namespace ValreTra
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Coclass interface of the watchlist control, as a type-library import names it: the default
    /// dispatch interface plus the events of _DMiroliaWatchEvents.
    /// </summary>
    [ComImport, Guid("0D12AA0E-DC7A-46C5-AAAC-980C875B9DD0"), CoClass(typeof(MiroliaWatchClass))]
    public interface MiroliaWatch : _DMiroliaWatch, _DMiroliaWatchEvents_Event
    {
    }

    /// <summary>
    /// The .NET events that stand for the control's _DMiroliaWatchEvents source interface.
    /// </summary>
    [ComVisible(false)]
    public interface _DMiroliaWatchEvents_Event
    {
        event _DMiroliaWatchEvents_OnWatchlistChangedEventHandler OnWatchlistChanged;
        event _DMiroliaWatchEvents_OnManualSymbolFocusChangedEventHandler OnManualSymbolFocusChanged;
        event _DMiroliaWatchEvents_OnAccountChangedEventHandler OnAccountChanged;
        event _DMiroliaWatchEvents_OnOETemplateChangedEventHandler OnOETemplateChanged;
        event _DMiroliaWatchEvents_OnBrowseToEventHandler OnBrowseTo;
        event _DMiroliaWatchEvents_OnSymbolItemChangedEventHandler OnSymbolItemChanged;
    }

    public partial class MiroliaWatchClass
    {
        public virtual extern event _DMiroliaWatchEvents_OnWatchlistChangedEventHandler OnWatchlistChanged;
        public virtual extern event _DMiroliaWatchEvents_OnManualSymbolFocusChangedEventHandler OnManualSymbolFocusChanged;
        public virtual extern event _DMiroliaWatchEvents_OnAccountChangedEventHandler OnAccountChanged;
        public virtual extern event _DMiroliaWatchEvents_OnOETemplateChangedEventHandler OnOETemplateChanged;
        public virtual extern event _DMiroliaWatchEvents_OnBrowseToEventHandler OnBrowseTo;
        public virtual extern event _DMiroliaWatchEvents_OnSymbolItemChangedEventHandler OnSymbolItemChanged;
    }
}
