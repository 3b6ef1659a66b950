// Stand-in for the broker desktop's quotes type library (MBTQUOTELib), which can't be had here: the
// declarations its callers name (the quotes client, its events, the quote record and the connection
// states). There is no COM here; stubs/MiroliaDesktop implements them.
namespace MBTQUOTELib
{
    /// <summary>
    /// State of one of the desktop's server links, as the communications manager reports it in
    /// OnHealthUpdate.
    /// </summary>
    public enum enumConnectionState
    {
        csDisconnected = 0,
        csConnecting = 1,
        csConnected = 2,
        csLoggedIn = 3,
    }

    /// <summary>
    /// One quote for a symbol; dLast is 0 when no trade is known.
    /// </summary>
    public struct QUOTERECORD
    {
        public double dLast;
    }

    public interface IMiroliaQuotes
    {
        /// <summary>
        /// Waits up to lTimeout milliseconds for a quote of bstrSymbol and returns it.
        /// </summary>
        QUOTERECORD GetSingleQuote(string bstrSymbol, int lTimeout);
    }

    public delegate void _IMiroliaQuotesEvents_OnConnectEventHandler(int lErrorCode);
    public delegate void _IMiroliaQuotesEvents_OnCloseEventHandler(int lErrorCode);
    public delegate void _IMiroliaQuotesEvents_OnLogonSucceedEventHandler();

    /// <summary>
    /// The events of the quotes client's source interface.
    /// </summary>
    public interface _IMiroliaQuotesEvents_Event
    {
        event _IMiroliaQuotesEvents_OnConnectEventHandler OnConnect;
        event _IMiroliaQuotesEvents_OnCloseEventHandler OnClose;
        event _IMiroliaQuotesEvents_OnLogonSucceedEventHandler OnLogonSucceed;
    }

    /// <summary>
    /// Coclass interface of the quotes client, the type callers hold.
    /// </summary>
    public interface MiroliaQuotes : IMiroliaQuotes, _IMiroliaQuotesEvents_Event { }
}
