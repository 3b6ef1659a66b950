/*
 * A Symbol that stands for a continuous futures series and keeps one ContinuousContractData for
 * each periodicity and compression pair. The pair data holds the contract chain, the date range
 * and the pending history requests. SetRequestInfo, AddDataRequest, NotifyHistory and
 * NotifyHistoryError all reach that data through Data, which creates it on first use. Calls with
 * the same periodicity and compression therefore share one entry. The rule strings come in at
 * construction and are only read afterwards.
 */
using System.Collections.Generic;
using VTBase80;
using VTUtility80;

internal class ContinuousContract : Symbol, ILastSaleSubscriber, IHistorySubscriber
{
    private string msTradingMonths;
    private string msContractExpirationRule;
    private string msContractRolloverRule;

    private Dictionary<string, ContinuousContractData> mData;
    private CNSLock mLockData;

    /// <summary>
    /// The vendor symbol id is passed to the base twice, filling both the vendor and the OmniData
    /// id slots.
    /// </summary>
    public ContinuousContract(int nClientId, string sKey, string sSymbolId, string sVendorSymbolId, string sCountry, string sExchange, enuSymbolType nSymbolType,
            string sTradingMonths, string sContractExpirationRule, string sContractRolloverRule, string sContractFirstNoticeRule)
        : base(nClientId, sKey, sSymbolId, sVendorSymbolId, sVendorSymbolId, sCountry, sExchange, nSymbolType)
    {
        this.msTradingMonths = sTradingMonths;
        this.msContractExpirationRule = sContractExpirationRule;
        this.msContractRolloverRule = sContractRolloverRule;
        this.msContractFirstNoticeRule = sContractFirstNoticeRule;
        this.mData = new Dictionary<string, ContinuousContractData>();
        // This lock is named from sKey and guards only mData, not the ContinuousContractData
        // objects handed out.
        this.mLockData = new CNSLock("", "DataLock_" + sKey, RTUtils.LOCK_TIMEOUT);
    }

    public string TradingMonths
    {
        get { return msTradingMonths; }
    }

    public string ContractExpirationRule
    {
        get { return msContractExpirationRule; }
    }

    private string msContractFirstNoticeRule;

    public string ContractFirstNoticeRule
    {
        get { return msContractFirstNoticeRule; }
    }

    public string ContractRolloverRule
    {
        get { return msContractRolloverRule; }
    }

    public void SetRequestInfo(enuPeriodicity nPeriodicity, int nCompression, List<FutureContractInfo> contracts, System.DateTime dStartDate, System.DateTime dEndDate)
    {
        ContinuousContractData data = Data(nPeriodicity, nCompression);
        data.Contracts = contracts;
        data.StartDate = dStartDate;
        data.EndDate = dEndDate;
    }

    public void AddDataRequest(DataRequest request)
    {
        Data(request.Periodicity, request.Compression).AddDataRequest(request);
    }

    public void NotifyHistory(IOTRealTimeClient client, DataRequest request)
    {
        Data(request.Periodicity, request.Compression).NotifyHistory(client, ClientId, request);
    }

    public void NotifyHistoryError(IOTRealTimeClient client, DataRequest request)
    {
        Data(request.Periodicity, request.Compression).NotifyHistoryError(client, ClientId, request);
    }

    public void NotifyFields(IOTRealTimeClient oClient, short nNumFields, enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection)
    {
        // The update goes out under this contract's ClientId, not the id of the symbol it came
        // from, so the client sees it as a change to the continuous series.
        oClient.OnFieldChange(this.ClientId, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
    }

    /// <summary>
    /// Looks up, or creates and stores, the entry for the pair, so any caller may use it without
    /// registering first. The writer lock is taken even for a plain lookup because a miss adds to
    /// mData. The lock is released before the caller touches the returned object.
    /// </summary>
    private ContinuousContractData Data(enuPeriodicity nPeriodicity, int nCompression)
    {
        this.mLockData.AcquireWriterLock();
        try
        {
            ContinuousContractData data;
            // For example, periodicity enum value 2 with compression 5 gives the key "2;5".
            string key = ((int)nPeriodicity).ToString() + ";" + nCompression.ToString();

            if (!this.mData.TryGetValue(key, out data))
            {
                data = new ContinuousContractData(nPeriodicity, nCompression);
                this.mData.Add(key, data);
            }
            return data;
        }
        finally
        {
            this.mLockData.ReleaseWriterLock();
        }
    }
}
