namespace TordeRex
{
    /// <summary>
    /// Codes passed as plain ints to Submit and Replace: lBuySell, lTif, lCapacity (10020 is the
    /// agency capacity callers pass), lVolType and lOrdType.
    /// </summary>
    public enum enumOrderValue
    {
        ovBuy = 10000,
        ovSell = 10001,
        ovSellShort = 10002,
        ovDay = 10008,
        ovGTC = 10009,
        ovIOC = 10010,
        ovFOK = 10011,
        ovAgency = 10020,
        ovNormalVolume = 10021,
        ovMarket = 10030,
        ovLimit = 10031,
        ovStop = 10032,
        ovStopLimit = 10033,
        /// <summary>
        /// A stop that follows the price at the distance passed in dPriceOther.
        /// </summary>
        ovTrailingStop = 10034,
    }

    /// <summary>
    /// What an order history record (IMiroliaOrderHistory.Event) tells of its order.
    /// </summary>
    public enum enumHistoryEvent
    {
        heExecute = 3,
        heReject = 4,
        heCancel = 5,
    }
}
