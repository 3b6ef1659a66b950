/*
 * Holds the identity of one requested symbol, its mapping to the server side and its interest and
 * statistics state. CurrentInterest, StatsPending and StatsCompleted are read and written under a
 * reader/writer lock. The other properties are plain field accessors. PublishFields sends a field
 * update to the client and then hands the same update to every subscriber. Through this, a
 * ContinuousContract subscriber repeats the update under its own ClientId.
 */
using System;
using System.Collections.Generic;
using VTBase80;
using VTUtility80;

internal class Symbol
{
    private int mnClientId;
    private int mnServerId;
    private ServerSymbol moServerSymbol;

    private string msKey;
    private string msSymbolId;
    private VTBase80.enuSymbolType mnType;
    private string msCountry;
    private string msExchange;

    private string msVendorSymbolId;
    private string msOmniDataSymbolId;
    private NanexxTypesAPI.enuExchanges mnServerExchange;
    private int mnRequestFieldsMask;
    private bool mbInvalid;
    private byte mbyCurrentInterest;
    private bool mbStatsPending;
    private bool mbStatsCompleted;
    private System.TimeSpan mtSessionOpen;
    private System.TimeSpan mtSessionClose;
    private System.DateTime mdInterestDeletedTime;
    private bool mbGeneratedServerReconnect;

    /// <summary>
    /// Keyed by subscriber id: adding an id that is already present throws, and removing an absent
    /// id does nothing.
    /// </summary>
    private System.Collections.Generic.Dictionary<int, ILastSaleSubscriber> mlistSubscribers;
    private CNSLock mlockData;

    public Symbol(int nClientId, string sKey, string sSymbolId, string sVendorSymbolId, string sOmniDataSymbolId, string sCountry, string sExchange, enuSymbolType nSymbolType)
    {
        this.msKey = sKey;
        this.msSymbolId = sSymbolId;
        this.mnType = nSymbolType;
        this.msCountry = sCountry;
        this.msExchange = sExchange;
        this.msVendorSymbolId = sVendorSymbolId;
        this.msOmniDataSymbolId = sOmniDataSymbolId;
        // Stays enuInvalid until ServerExchange is set.
        this.mnServerExchange = NanexxTypesAPI.enuExchanges.enuInvalid;
        this.mnClientId = nClientId;
        this.mbInvalid = false;

        // The session covers the whole day, 00:00 to 23:59, until SessionOpen and SessionClose are
        // set.
        this.mtSessionOpen = new System.TimeSpan(0, 0, 0);
        this.mtSessionClose = new System.TimeSpan(23, 59, 0);
        // Starts at DateTime.MinValue until InterestDeletedTime is set.
        this.mdInterestDeletedTime = System.DateTime.MinValue;
        // Named from the symbol id, and guards only the three locked properties below.
        this.mlockData = new CNSLock("", "DataLock_" + sSymbolId, RTUtils.LOCK_TIMEOUT);
        this.mlistSubscribers = new Dictionary<int, ILastSaleSubscriber>();
    }

    // client request id, should identify request
    public int ClientId
    {
        get { return mnClientId; }
    }

    public string Key
    {
        get { return msKey; }
    }

    public string SymbolId
    {
        get { return msSymbolId; }
    }

    public string Exchange
    {
        get { return msExchange; }
    }

    public string Country
    {
        get { return msCountry; }
    }

    public enuSymbolType Type
    {
        get { return mnType; }
    }

    public string VendorSymbolId
    {
        get { return msVendorSymbolId; }
    }

    public string OmniDataSymbolId
    {
        get { return msOmniDataSymbolId; }
    }

    public int ServerId
    {
        get { return mnServerId; }
        set { mnServerId = value; }
    }

    public ServerSymbol ServerSymbol
    {
        get { return moServerSymbol; }
        set { moServerSymbol = value; }
    }

    public NanexxTypesAPI.enuExchanges ServerExchange
    {
        get { return mnServerExchange; }
        set { mnServerExchange = value; }
    }

    public byte CurrentInterest
    {
        get
        {
            this.mlockData.AcquireReaderLock();
            try
            {
                return mbyCurrentInterest;
            }
            finally
            {
                this.mlockData.ReleaseReaderLock();
            }
        }
        set
        {
            this.mlockData.AcquireWriterLock();
            try
            {
                mbyCurrentInterest = value;
            }
            finally
            {
                this.mlockData.ReleaseWriterLock();
            }
        }
    }

    public bool Invalid
    {
        get { return mbInvalid; }
        set { mbInvalid = value; }
    }

    public int RequestFieldsMask
    {
        get { return mnRequestFieldsMask; }
        set { mnRequestFieldsMask = value; }
    }

    public bool GeneratedServerReconnect
    {
        get { return mbGeneratedServerReconnect; }
        set { mbGeneratedServerReconnect = value; }
    }

    public bool StatsPending
    {
        get
        {
            this.mlockData.AcquireReaderLock();
            try
            {
                return mbStatsPending;
            }
            finally
            {
                this.mlockData.ReleaseReaderLock();
            }
        }
        set
        {
            this.mlockData.AcquireWriterLock();
            try
            {
                mbStatsPending = value;
            }
            finally
            {
                this.mlockData.ReleaseWriterLock();
            }
        }
    }

    public bool StatsCompleted
    {
        get
        {
            this.mlockData.AcquireReaderLock();
            try
            {
                return mbStatsCompleted;
            }
            finally
            {
                this.mlockData.ReleaseReaderLock();
            }
        }
        set
        {
            this.mlockData.AcquireWriterLock();
            try
            {
                mbStatsCompleted = value;
            }
            finally
            {
                this.mlockData.ReleaseWriterLock();
            }
        }
    }

    public System.TimeSpan SessionOpen
    {
        get { return mtSessionOpen; }
        set { mtSessionOpen = value; }
    }

    public System.TimeSpan SessionClose
    {
        get { return mtSessionClose; }
        set { mtSessionClose = value; }
    }

    public System.DateTime InterestDeletedTime
    {
        get { return mdInterestDeletedTime; }
        set { mdInterestDeletedTime = value; }
    }

    /// <summary>
    /// For example, "ABC", "US", "XYZ" with a type whose enum value is 3 give "ABC;US;XYZ;3". Two
    /// symbols collide only if all four parts match.
    /// </summary>
    public static string MakeKey(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
    {
        return sSymbol + ";" + sCountry + ";" + sExchange + ";" + (int)nSymbolType;
    }

    public void AddSubscriber(int nId, ILastSaleSubscriber subscriber)
    {
        mlistSubscribers.Add(nId, subscriber);
    }
    public void RemoveSubscriber(int nId)
    {
        mlistSubscribers.Remove(nId);
    }

    /// <summary>
    /// With a null client nothing is sent, to the client or to the subscribers. Otherwise the
    /// client gets the update under nSymbolId first, and then each subscriber gets the same client
    /// and the same field arrays.
    /// </summary>
    public void PublishFields(IOTRealTimeClient oClient, int nSymbolId, short nNumFields,
            enuField[] anTradeFieldIds, object[] aoTradeFieldValues, bool bCorrection)
    {
        if (oClient != null)
        {
            oClient.OnFieldChange(nSymbolId, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
            foreach (ILastSaleSubscriber subscriber in mlistSubscribers.Values)
            {
                subscriber.NotifyFields(oClient, nNumFields, anTradeFieldIds, aoTradeFieldValues, bCorrection);
            }
        }
    }
}
