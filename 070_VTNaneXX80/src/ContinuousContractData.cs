using System;
using System.Collections.Generic;
using VTBase80;

/// <summary>
/// A continuous contract's history at one periodicity and compression: one request per contract
/// of the chain. When all have answered, each contract gives the bars of the days the chain gives
/// it (RTUtils.GetContractForDate) and the client gets them as one series.
/// </summary>
internal class ContinuousContractData
{
    private enuPeriodicity mnPeriodicity;
    private int mnCompression;
    private List<DataRequest> mlistRequests = new List<DataRequest>();

    public List<FutureContractInfo> Contracts;
    public System.DateTime StartDate;
    public System.DateTime EndDate;

    public ContinuousContractData(enuPeriodicity nPeriodicity, int nCompression)
    {
        this.mnPeriodicity = nPeriodicity;
        this.mnCompression = nCompression;
    }

    public void AddDataRequest(DataRequest request)
    {
        lock (mlistRequests)
        {
            mlistRequests.Add(request);
        }
    }

    public void NotifyHistory(IOTRealTimeClient client, int nClientId, DataRequest request)
    {
        Complete(client, nClientId, request);
    }

    /// <summary>
    /// A contract the server could not answer for gives no bars; the others still do.
    /// </summary>
    public void NotifyHistoryError(IOTRealTimeClient client, int nClientId, DataRequest request)
    {
        request.Dates.Clear();
        Complete(client, nClientId, request);
    }

    private void Complete(IOTRealTimeClient client, int nClientId, DataRequest request)
    {
        List<DataRequest> listDone;
        lock (mlistRequests)
        {
            request.Completed = true;
            if (mlistRequests.Exists(r => !r.Completed))
            {
                return;
            }
            listDone = new List<DataRequest>(mlistRequests);
            mlistRequests.Clear();
        }

        DataRequest oSeries = new DataRequest(0, null, mnPeriodicity, (short)mnCompression, StartDate, EndDate, 0, null);
        foreach (DataRequest r in listDone)
        {
            for (int i = 0; i < r.Dates.Count; i++)
            {
                FutureContractInfo oContract = RTUtils.GetContractForDate(Contracts, r.Dates[i]);
                if (oContract != null && oContract.Symbol.Equals(r.Symbol.SymbolId, StringComparison.OrdinalIgnoreCase))
                {
                    oSeries.AddBar(r.Dates[i], r.Open[i], r.High[i], r.Low[i], r.Close[i], r.Volume[i]);
                }
            }
        }
        oSeries.Send(client, nClientId);
    }
}
