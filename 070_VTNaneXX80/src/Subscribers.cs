using VTBase80;

/// <summary>
/// Takes the trades and quotes of a symbol it subscribed to (Symbol.AddSubscriber), as the client
/// gets them (Symbol.PublishFields).
/// </summary>
internal interface ILastSaleSubscriber
{
    void NotifyFields(IOTRealTimeClient oClient, short nNumFields, enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection);
}

/// <summary>
/// Takes the answer of a history request made on its behalf (DataRequest.Subscriber).
/// </summary>
internal interface IHistorySubscriber
{
    void NotifyHistory(IOTRealTimeClient client, DataRequest request);
    void NotifyHistoryError(IOTRealTimeClient client, DataRequest request);
}

/// <summary>
/// The feed API's types.
/// </summary>
internal static class NanexxTypesAPI
{
    /// <summary>
    /// The exchange the server lists a symbol on; enuInvalid until the server has said.
    /// </summary>
    internal enum enuExchanges
    {
        enuInvalid = 0
    }
}

/// <summary>
/// A symbol as the streaming server knows it: its id there and its name, and the session's last,
/// high and low trade prices seen from it (for the bad tick check and the high/low fields).
/// </summary>
internal class ServerSymbol
{
    public readonly int Id;
    public readonly string Name;
    public double Last;
    public double High;
    public double Low;

    public ServerSymbol(int nId, string sName)
    {
        this.Id = nId;
        this.Name = sName;
    }
}
