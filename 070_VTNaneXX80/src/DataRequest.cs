using System;
using System.Collections.Generic;
using VTBase80;

/// <summary>
/// One history request to the history server and the bars it brought. Without a subscriber the
/// bars go to the client under the symbol's handle; with one (a continuous contract), to it.
/// </summary>
internal class DataRequest
{
    public readonly int RequestId;
    public readonly Symbol Symbol;
    public readonly enuPeriodicity Periodicity;
    public readonly short Compression;
    public readonly System.DateTime StartDate;
    /// <summary>
    /// Null: up to the server's present.
    /// </summary>
    public readonly System.DateTime? EndDate;
    public readonly int NumRecs;
    public readonly IHistorySubscriber Subscriber;

    public readonly List<System.DateTime> Dates = new List<System.DateTime>();
    public readonly List<float> Open = new List<float>();
    public readonly List<float> High = new List<float>();
    public readonly List<float> Low = new List<float>();
    public readonly List<float> Close = new List<float>();
    public readonly List<float> Volume = new List<float>();
    public bool Completed;

    public DataRequest(int nRequestId, Symbol oSymbol, enuPeriodicity nPeriodicity, short nCompression,
        System.DateTime dStartDate, System.DateTime? dEndDate, int nNumRecs, IHistorySubscriber oSubscriber)
    {
        this.RequestId = nRequestId;
        this.Symbol = oSymbol;
        this.Periodicity = nPeriodicity;
        this.Compression = nCompression;
        this.StartDate = dStartDate;
        this.EndDate = dEndDate;
        this.NumRecs = nNumRecs;
        this.Subscriber = oSubscriber;
    }

    public void AddBar(System.DateTime dDate, float fOpen, float fHigh, float fLow, float fClose, float fVolume)
    {
        Dates.Add(dDate);
        Open.Add(fOpen);
        High.Add(fHigh);
        Low.Add(fLow);
        Close.Add(fClose);
        Volume.Add(fVolume);
    }

    /// <summary>
    /// Sends the bars to the client as one history answer (OLE dates, no open interest).
    /// </summary>
    public void Send(IOTRealTimeClient oClient, int nClientId)
    {
        double[] adDates = new double[Dates.Count];
        for (int i = 0; i < Dates.Count; i++)
        {
            adDates[i] = Dates[i].ToOADate();
        }
        oClient.OnDataChange(nClientId, Periodicity, Compression, Dates.Count, adDates, Open.ToArray(), High.ToArray(), Low.ToArray(),
            Close.ToArray(), Volume.ToArray(), new float[Dates.Count], true, false);
    }
}
