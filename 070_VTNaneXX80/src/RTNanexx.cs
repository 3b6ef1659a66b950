using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Threading;
using VTBase80;

namespace VTNaneXX80
{
  /// <summary>
  /// The real-time feed adapter that VTRTManager80.RTManager loads. It reaches the feed's streaming
  /// server (keys SS1.., SSBak1.. of [DalrizaRT] in DALRIZA.INI) for trades and quotes and its
  /// history server (HS1.., HSBak1..) for bars, and gives both to the advised client
  /// (IOTRealTimeClient) under the handles OpenSymbol hands out. A commodity (enuSymbolTypeCommodity)
  /// is its continuous contract: trades of the contract in front on the server's date, and history
  /// joined from the contracts of its chain.
  /// </summary>
  [ProgId("VTNaneXX80.RTNanexx")]
  public class RTNanexx : IOTRealTimeV2
  {
    private const string SOURCE = "RTNanexx";
    private const string STREAM_PREFIX = "SS";
    private const string HISTORY_PREFIX = "HS";
    private const int DEFAULT_STREAM_PORT = 7301;
    private const int DEFAULT_HISTORY_PORT = 7302;
    private const int DEFAULT_STACK_SIZE = 5000;
    private const byte INTEREST_TRADES = 1;
    private const byte INTEREST_QUOTES = 2;
    private const int TRADE_FIELDS = (int)(enuField.enuFieldOpen | enuField.enuFieldHigh | enuField.enuFieldLow | enuField.enuFieldLast |
      enuField.enuFieldPrevClose | enuField.enuFieldVolume | enuField.enuFieldTradeSize | enuField.enuFieldTradeTime);
    private const int QUOTE_FIELDS = (int)(enuField.enuFieldBid | enuField.enuFieldAsk | enuField.enuFieldBidSize | enuField.enuFieldAskSize);

    private IOTRealTimeClient moClient;
    private int mnAdviseCookie;
    private StreamServerSettings moStreamSettings;
    private ServerSettings moHistorySettings;
    private FeedConnection moStream;
    private FeedConnection moHistory;
    private RTUtils moUtils = new RTUtils();
    private bool mbUseRequestEndDate;
    private bool mbHistoryOnlyMode;

    private readonly object moLock = new object();
    private int mnLastHandle;
    private int mnLastRequestId;
    // Open symbols by handle and by key; the contracts behind continuous contracts are open too.
    private Dictionary<int, Symbol> mdicSymbols = new Dictionary<int, Symbol>();
    private Dictionary<string, Symbol> mdicKeys = new Dictionary<string, Symbol>(StringComparer.OrdinalIgnoreCase);
    // Handles the client opened itself (a contract may be open only for a continuous contract).
    private HashSet<int> mhsClientHandles = new HashSet<int>();
    // Continuous contract handle -> the contract its trades come from.
    private Dictionary<int, Symbol> mdicFrontContracts = new Dictionary<int, Symbol>();
    // Interest changes not yet sent to the streaming server.
    private Queue<object> mqueInterest = new Queue<object>();
    private Dictionary<int, DataRequest> mdicRequests = new Dictionary<int, DataRequest>();

    public string VendorName
    {
      get { return "Nanex"; }
    }

    /// <summary>
    /// Quotes come from the streaming server, bars from the history server; a mask of services
    /// is connected when every server it needs is.
    /// </summary>
    [System.Runtime.CompilerServices.IndexerName("Connected")]
    public bool this[enuService nService]
    {
      get
      {
        bool bConnected = true;
        if (((int)nService & (int)enuService.enuServiceQuotes) != 0)
        {
          bConnected = bConnected && moStream != null && moStream.Connected;
        }
        if (((int)nService & (int)(enuService.enuServiceIntraday | enuService.enuServiceHistorical)) != 0)
        {
          bConnected = bConnected && moHistory != null && moHistory.Connected;
        }
        return bConnected;
      }
    }

    /// <summary>
    /// The adapter does not hold field changes back: each tick is given as it comes.
    /// </summary>
    public bool EnableFastNotify
    {
      get { return true; }
    }

    /// <summary>
    /// When false, history requests of single symbols run up to the server's present whatever end
    /// date they give.
    /// </summary>
    public bool UseRequestEndDate
    {
      get { return mbUseRequestEndDate; }
      set { mbUseRequestEndDate = value; }
    }

    /// <summary>
    /// When true, only the history server is used: symbols get no streaming interest.
    /// </summary>
    public bool HistoryOnlyMode
    {
      get { return mbHistoryOnlyMode; }
      set { mbHistoryOnlyMode = value; }
    }

    public int Advise(ref IOTRealTimeClient oRTClient, int lAdvEventMask)
    {
      moClient = oRTClient;
      return ++mnAdviseCookie;
    }

    public void Unadvise(int lCookie)
    {
      if (lCookie == mnAdviseCookie)
      {
        moClient = null;
      }
    }

    /// <summary>
    /// Reads the servers of [DalrizaRT] and connects to them on a thread of its own; the client
    /// hears OnLogon/OnConnect, or OnError for a server that none of its addresses answers.
    /// sHost is not used: the servers are those of DALRIZA.INI.
    /// </summary>
    public void Initialize(string sHost, string sUser, string sPassword, short nTimeOut)
    {
      try
      {
        Terminate();
        string sIniFile = RTUtils.GetDalrizaIniFile();
        moStreamSettings = new StreamServerSettings(STREAM_PREFIX, DEFAULT_STREAM_PORT, 0, DEFAULT_STACK_SIZE);
        moHistorySettings = new ServerSettings(HISTORY_PREFIX, DEFAULT_HISTORY_PORT, 0, DEFAULT_STACK_SIZE);
        try
        {
          if (!mbHistoryOnlyMode)
          {
            moStreamSettings.LoadFromIniFile(sIniFile);
          }
          moHistorySettings.LoadFromIniFile(sIniFile);
        }
        catch (System.ApplicationException oException)
        {
          Notify(c => c.OnError(enuErrorCode.enuErrorInvalidHostAddress, oException.Message + " " + sIniFile, SOURCE));
          return;
        }
        FeedConnection oStream = mbHistoryOnlyMode ? null : new FeedConnection(moStreamSettings);
        FeedConnection oHistory = new FeedConnection(moHistorySettings);
        moStream = oStream;
        moHistory = oHistory;
        Thread oThread = new Thread(() => Connect(oStream, oHistory, sUser, sPassword, nTimeOut));
        oThread.IsBackground = true;
        oThread.Name = "RTNanexx connect";
        oThread.Start();
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
      }
    }

    private void Connect(FeedConnection oStream, FeedConnection oHistory, string sUser, string sPassword, short nTimeOut)
    {
      try
      {
        System.DateTime dServerTime;
        string sError;
        bool bStream = false;
        if (oStream != null)
        {
          bStream = oStream.Connect(sUser, sPassword, nTimeOut, out dServerTime, out sError);
          if (bStream)
          {
            // The feed keeps to the streaming server's clock.
            moUtils.SetSystemTime(dServerTime);
            oStream.Start("RTNanexx streaming", OnStreamLine, () => Notify(c => c.OnDisconnect(enuErrorCode.enuErrorDisconnectedFromStreamingServer)));
            lock (moLock)
            {
              // Symbols opened before the connection get their interest now.
              mqueInterest.Clear();
              foreach (Symbol oSymbol in mdicSymbols.Values)
              {
                if (!(oSymbol is ContinuousContract))
                {
                  QueueInterest(oSymbol);
                }
              }
              SendInterest();
            }
          }
          else
          {
            Notify(c => c.OnError(enuErrorCode.enuErrorStreamingServerConnection, "Can't connect to the streaming server: " + sError, SOURCE));
          }
        }
        bool bHistory = oHistory.Connect(sUser, sPassword, nTimeOut, out dServerTime, out sError);
        if (bHistory)
        {
          if (oStream == null)
          {
            moUtils.SetSystemTime(dServerTime);
          }
          oHistory.Start("RTNanexx history", OnHistoryLine, () => Notify(c => c.OnDisconnect(enuErrorCode.enuErrorDisconnectedFromHistoryServer)));
        }
        else
        {
          Notify(c => c.OnError(enuErrorCode.enuErrorHistoryServerConnection, "Can't connect to the history server: " + sError, SOURCE));
        }

        if (bStream || (oStream == null && bHistory))
        {
          Notify(c => c.OnLogon(enuErrorCode.enuSuccess));
          Notify(c => c.OnConnect());
        }
        else
        {
          Notify(c => c.OnLogon(enuErrorCode.enuErrorServerNotAvailable));
        }
      }
      catch (System.Exception oException)
      {
        RTUtils.LogException(oException, false);
      }
    }

    public void Terminate()
    {
      try
      {
        if (moStream != null)
        {
          moStream.Close();
          moStream = null;
        }
        if (moHistory != null)
        {
          moHistory.Close();
          moHistory = null;
        }
        lock (moLock)
        {
          mqueInterest.Clear();
          mdicRequests.Clear();
          foreach (Symbol oSymbol in mdicSymbols.Values)
          {
            oSymbol.CurrentInterest = 0;
            oSymbol.ServerId = 0;
          }
        }
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
      }
    }

    /// <summary>
    /// The server knows a symbol by its upper-case name; a continuous contract by the contract in
    /// front on the server's date.
    /// </summary>
    public string VendorSymbol(string sOTSymbol, string sCountry, string sOTExchange, enuSymbolType nSymbolType)
    {
      try
      {
        if (nSymbolType == enuSymbolType.enuSymbolTypeCommodity)
        {
          string sMonths = "", sExpiration = "", sRollover = "", sFirstNotice = "";
          if (!RTUtils.GetCommodityInfo(sOTSymbol, ref sMonths, ref sExpiration, ref sRollover, ref sFirstNotice))
          {
            return "";
          }
          FutureContractInfo oFront = FrontContract(sOTSymbol, sCountry, sOTExchange, sMonths, sExpiration, sRollover, sFirstNotice);
          return oFront == null ? "" : oFront.Symbol.ToUpperInvariant();
        }
        return sOTSymbol.Trim().ToUpperInvariant();
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        return "";
      }
    }

    /// <summary>
    /// A handle for the symbol (the same one while it stays open), 0 when it can't be had. Its
    /// trades and quotes follow once the streaming server has its interest.
    /// </summary>
    public int OpenSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, bool bUsePrePostMarketData)
    {
      try
      {
        string sKey = Symbol.MakeKey(sSymbol, sCountry, sExchange, nSymbolType);
        lock (moLock)
        {
          Symbol oSymbol;
          if (!mdicKeys.TryGetValue(sKey, out oSymbol))
          {
            if (nSymbolType == enuSymbolType.enuSymbolTypeCommodity)
            {
              oSymbol = OpenContinuousContract(sKey, sSymbol, sCountry, sExchange, nSymbolType);
              if (oSymbol == null)
              {
                return 0;
              }
            }
            else
            {
              oSymbol = OpenServerSymbol(sKey, sSymbol, sCountry, sExchange, nSymbolType, "", System.DateTime.MinValue);
            }
          }
          mhsClientHandles.Add(oSymbol.ClientId);
          SendInterest();
          return oSymbol.ClientId;
        }
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        return 0;
      }
    }

    private Symbol OpenServerSymbol(string sKey, string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, string sCommodity, System.DateTime dExpiration)
    {
      Symbol oSymbol;
      string sVendor = sSymbol.Trim().ToUpperInvariant();
      int nHandle = ++mnLastHandle;
      if (nSymbolType == enuSymbolType.enuSymbolTypeFuture)
      {
        oSymbol = new FutureContract(nHandle, sKey, sSymbol, sVendor, sCountry, sExchange, nSymbolType, sCommodity, dExpiration);
      }
      else
      {
        oSymbol = new Symbol(nHandle, sKey, sSymbol, sVendor, sVendor, sCountry, sExchange, nSymbolType);
      }
      oSymbol.RequestFieldsMask = (int)enuField.enuFieldAll;
      mdicSymbols.Add(nHandle, oSymbol);
      mdicKeys.Add(sKey, oSymbol);
      QueueInterest(oSymbol);
      return oSymbol;
    }

    /// <summary>
    /// The commodity's chain from the symbols database (Commodities); the contract in front on the
    /// server's date is opened and passes its trades on to the continuous contract.
    /// </summary>
    private Symbol OpenContinuousContract(string sKey, string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType)
    {
      string sMonths = "", sExpiration = "", sRollover = "", sFirstNotice = "";
      if (!RTUtils.GetCommodityInfo(sSymbol, ref sMonths, ref sExpiration, ref sRollover, ref sFirstNotice))
      {
        return null;
      }
      FutureContractInfo oFront = FrontContract(sSymbol, sCountry, sExchange, sMonths, sExpiration, sRollover, sFirstNotice);
      if (oFront == null)
      {
        return null;
      }
      ContinuousContract oContinuous = new ContinuousContract(++mnLastHandle, sKey, sSymbol, oFront.Symbol.ToUpperInvariant(), sCountry, sExchange, nSymbolType,
        sMonths, sExpiration, sRollover, sFirstNotice);
      mdicSymbols.Add(oContinuous.ClientId, oContinuous);
      mdicKeys.Add(sKey, oContinuous);

      string sContractKey = Symbol.MakeKey(oFront.Symbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture);
      Symbol oContract;
      if (!mdicKeys.TryGetValue(sContractKey, out oContract))
      {
        oContract = OpenServerSymbol(sContractKey, oFront.Symbol, sCountry, sExchange, enuSymbolType.enuSymbolTypeFuture, sSymbol, oFront.ExpirationDate);
      }
      oContract.AddSubscriber(oContinuous.ClientId, oContinuous);
      mdicFrontContracts.Add(oContinuous.ClientId, oContract);
      return oContinuous;
    }

    private FutureContractInfo FrontContract(string sCommodity, string sCountry, string sExchange, string sMonths, string sExpiration, string sRollover, string sFirstNotice)
    {
      System.DateTime dToday = RTUtils.Now.Date;
      // A year of the chain holds the contract whose rollover is still ahead.
      List<FutureContractInfo> listContracts = RTUtils.GetNecessaryContracts(sCommodity, sMonths, sExpiration, sRollover, sFirstNotice,
        TradePeriod(sCommodity, sCountry, sExchange), dToday, dToday.AddYears(1));
      if (listContracts == null || listContracts.Count == 0)
      {
        return null;
      }
      return RTUtils.GetContractForDate(listContracts, dToday);
    }

    private static INSTradePeriodPC TradePeriod(string sCommodity, string sCountry, string sExchange)
    {
      if (VTUtility80.modUtilityMain.goTradePeriodMgr == null)
      {
        return null;
      }
      return VTUtility80.modUtilityMain.goTradePeriodMgr.GetReference(sCommodity, sCountry, sExchange, enuPeriodicity.enuPeriodDaily, 1);
    }

    public void CloseSymbol(int lSymbolHandle)
    {
      try
      {
        lock (moLock)
        {
          Symbol oSymbol;
          if (!mdicSymbols.TryGetValue(lSymbolHandle, out oSymbol))
          {
            return;
          }
          mhsClientHandles.Remove(lSymbolHandle);
          Symbol oContract;
          if (mdicFrontContracts.TryGetValue(lSymbolHandle, out oContract))
          {
            oContract.RemoveSubscriber(lSymbolHandle);
            mdicFrontContracts.Remove(lSymbolHandle);
            Forget(oSymbol);
            // The contract stays open if the client opened it too.
            if (!mhsClientHandles.Contains(oContract.ClientId) && !mdicFrontContracts.ContainsValue(oContract))
            {
              Forget(oContract);
            }
          }
          else if (!mdicFrontContracts.ContainsValue(oSymbol))
          {
            Forget(oSymbol);
          }
          SendInterest();
        }
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
      }
    }

    private void Forget(Symbol oSymbol)
    {
      mdicSymbols.Remove(oSymbol.ClientId);
      mdicKeys.Remove(oSymbol.Key);
      if (oSymbol.CurrentInterest != 0)
      {
        mqueInterest.Enqueue(new SymbolDelInterest(oSymbol));
      }
    }

    /// <summary>
    /// The fields the client wants of a symbol; bid and ask come too when the streaming settings
    /// force them (SSBidAsk).
    /// </summary>
    public int get_RequestFields(int lSymbolHandle)
    {
      lock (moLock)
      {
        Symbol oSymbol;
        return mdicSymbols.TryGetValue(lSymbolHandle, out oSymbol) ? oSymbol.RequestFieldsMask : 0;
      }
    }

    public void set_RequestFields(int lSymbolHandle, int nMask)
    {
      try
      {
        lock (moLock)
        {
          Symbol oSymbol;
          if (!mdicSymbols.TryGetValue(lSymbolHandle, out oSymbol))
          {
            return;
          }
          oSymbol.RequestFieldsMask = nMask;
          Symbol oContract;
          if (mdicFrontContracts.TryGetValue(lSymbolHandle, out oContract))
          {
            oContract.RequestFieldsMask = nMask;
            oSymbol = oContract;
          }
          if (Interest(oSymbol) != oSymbol.CurrentInterest)
          {
            QueueInterest(oSymbol);
            SendInterest();
          }
        }
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
      }
    }

    private byte Interest(Symbol oSymbol)
    {
      byte byInterest = 0;
      if ((oSymbol.RequestFieldsMask & TRADE_FIELDS) != 0)
      {
        byInterest |= INTEREST_TRADES;
      }
      if ((oSymbol.RequestFieldsMask & QUOTE_FIELDS) != 0 || (moStreamSettings != null && moStreamSettings.ForceBidAsk))
      {
        byInterest |= INTEREST_QUOTES;
      }
      return byInterest;
    }

    private void QueueInterest(Symbol oSymbol)
    {
      if (mbHistoryOnlyMode)
      {
        return;
      }
      SymbolSetInterest oSet = new SymbolSetInterest(oSymbol);
      oSet.PrevInterest = oSymbol.CurrentInterest;
      oSet.Interest = Interest(oSymbol);
      mqueInterest.Enqueue(oSet);
    }

    /// <summary>
    /// Sends the queued interest changes when the streaming server is connected. More than its
    /// stack size (SSStackSize) waiting is reported and the oldest are dropped.
    /// </summary>
    private void SendInterest()
    {
      if (moStream == null || !moStream.Connected)
      {
        if (moStreamSettings != null && mqueInterest.Count > moStreamSettings.StackSize)
        {
          while (mqueInterest.Count > moStreamSettings.StackSize)
          {
            mqueInterest.Dequeue();
          }
          Notify(c => c.OnError(enuErrorCode.enuErrorStreamingServerStackFull, "Too many symbol requests waiting for the streaming server.", SOURCE));
        }
        return;
      }
      while (mqueInterest.Count > 0)
      {
        object oItem = mqueInterest.Dequeue();
        SymbolSetInterest oSet = oItem as SymbolSetInterest;
        if (oSet != null)
        {
          oSet.Symbol.CurrentInterest = oSet.Interest;
          oSet.Symbol.StatsPending = true;
          moStream.Send("SET {0} {1}", oSet.Symbol.VendorSymbolId, oSet.Interest);
        }
        else
        {
          Symbol oSymbol = ((SymbolDelInterest)oItem).Symbol;
          oSymbol.CurrentInterest = 0;
          oSymbol.InterestDeletedTime = RTUtils.Now;
          if (oSymbol.ServerId != 0)
          {
            moStream.Send("DEL {0}", oSymbol.ServerId);
          }
        }
      }
    }

    /// <summary>
    /// Asks the history server for bars; they come back through OnDataChange with end of data.
    /// A continuous contract asks for each contract of its chain over the days it is in front.
    /// False when the history server is not connected or has too many requests (HSStackSize).
    /// </summary>
    public bool RequestData(int lSymbolHandle, System.DateTime dStartDatetime, System.DateTime dEndDateTime, int nNumRecs, enuPeriodicity nPeriodicity,
      short nCompression, short nDownloadCompression, bool bDownloadPrePostMarketData)
    {
      try
      {
        lock (moLock)
        {
          Symbol oSymbol;
          if (moHistory == null || !moHistory.Connected || !mdicSymbols.TryGetValue(lSymbolHandle, out oSymbol))
          {
            return false;
          }
          if (mdicRequests.Count >= moHistorySettings.StackSize)
          {
            Notify(c => c.OnError(enuErrorCode.enuErrorHistoryServerStackFull, "Too many history requests waiting.", SOURCE));
            return false;
          }
          ContinuousContract oContinuous = oSymbol as ContinuousContract;
          if (oContinuous == null)
          {
            SendRequest(new DataRequest(++mnLastRequestId, oSymbol, nPeriodicity, nCompression, dStartDatetime,
              mbUseRequestEndDate ? dEndDateTime : (System.DateTime?)null, nNumRecs, null));
            return true;
          }

          System.DateTime dEnd = mbUseRequestEndDate ? dEndDateTime : RTUtils.Now;
          // The chain runs on past the end, so that it holds the contract in front after the last
          // rollover; it is cut after the contract of the end date.
          List<FutureContractInfo> listContracts = RTUtils.GetNecessaryContracts(oContinuous.SymbolId, oContinuous.TradingMonths,
            oContinuous.ContractExpirationRule, oContinuous.ContractRolloverRule, oContinuous.ContractFirstNoticeRule,
            TradePeriod(oContinuous.SymbolId, oContinuous.Country, oContinuous.Exchange), dStartDatetime, dEnd.AddYears(1));
          FutureContractInfo oLast = listContracts == null ? null : RTUtils.GetContractForDate(listContracts, dEnd);
          if (oLast == null)
          {
            return false;
          }
          listContracts = listContracts.GetRange(0, listContracts.IndexOf(oLast) + 1);
          oContinuous.SetRequestInfo(nPeriodicity, nCompression, listContracts, dStartDatetime, dEnd);
          List<DataRequest> listRequests = new List<DataRequest>();
          for (int i = 0; i < listContracts.Count; i++)
          {
            // The contract's days: from the rollover of the one before to its own.
            System.DateTime dFrom = i == 0 ? dStartDatetime : listContracts[i - 1].RolloverDate;
            System.DateTime dTo = i == listContracts.Count - 1 ? dEnd : listContracts[i].RolloverDate;
            if (dFrom < dStartDatetime)
            {
              dFrom = dStartDatetime;
            }
            if (dFrom > dTo)
            {
              continue;
            }
            string sContract = listContracts[i].Symbol;
            Symbol oContract = new FutureContract(0, "", sContract, sContract.ToUpperInvariant(), oContinuous.Country, oContinuous.Exchange,
              enuSymbolType.enuSymbolTypeFuture, oContinuous.SymbolId, listContracts[i].ExpirationDate);
            DataRequest oRequest = new DataRequest(++mnLastRequestId, oContract, nPeriodicity, nCompression, dFrom, dTo, 0, oContinuous);
            oContinuous.AddDataRequest(oRequest);
            listRequests.Add(oRequest);
          }
          foreach (DataRequest oRequest in listRequests)
          {
            SendRequest(oRequest);
          }
          return true;
        }
      }
      catch (System.Exception oException)
      {
        modOTError.LogError(oException, oException.GetHashCode(), oException.Message, oException.StackTrace, true);
        return false;
      }
    }

    private void SendRequest(DataRequest oRequest)
    {
      mdicRequests.Add(oRequest.RequestId, oRequest);
      moHistory.Send("HIST {0} {1} {2} {3} {4} {5} {6}", oRequest.RequestId, oRequest.Symbol.VendorSymbolId, (int)oRequest.Periodicity, oRequest.Compression,
        oRequest.StartDate.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture),
        oRequest.EndDate.HasValue ? oRequest.EndDate.Value.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture) : "-", oRequest.NumRecs);
    }

    /// <summary>
    /// The API version (this adapter's), and the servers connected to; "N/A" for what is not to
    /// be had (no composite server is set).
    /// </summary>
    public void GetSessionInfo(ref string sAPIVersion, ref string sStreamingServer, ref string sHistoryServer, ref string sCompositeServer)
    {
      sAPIVersion = typeof(RTNanexx).Assembly.GetName().Version.ToString();
      sStreamingServer = moStream == null ? "N/A" : moStream.Server;
      sHistoryServer = moHistory == null ? "N/A" : moHistory.Server;
      sCompositeServer = "N/A";
    }

    private void OnStreamLine(string[] asLine)
    {
      try
      {
        lock (moLock)
        {
          switch (asLine[0])
          {
            case "SYM":
              foreach (Symbol oSymbol in mdicSymbols.Values)
              {
                if (oSymbol.VendorSymbolId == asLine[1] && !(oSymbol is ContinuousContract))
                {
                  oSymbol.ServerId = Int(asLine[2]);
                  oSymbol.ServerSymbol = new ServerSymbol(oSymbol.ServerId, asLine[1]);
                }
              }
              break;
            case "SERR":
              foreach (Symbol oSymbol in mdicSymbols.Values)
              {
                if (oSymbol.VendorSymbolId == asLine[1] && !(oSymbol is ContinuousContract))
                {
                  oSymbol.Invalid = true;
                  oSymbol.StatsPending = false;
                  Notify(c => c.OnSymbolError(oSymbol.ClientId, enuErrorCode.enuErrorInvalidSymbol));
                }
              }
              break;
            case "STATS":
              foreach (Symbol oSymbol in ServerSymbols(Int(asLine[1])))
              {
                PublishStats(oSymbol, asLine);
              }
              break;
            case "T":
              foreach (Symbol oSymbol in ServerSymbols(Int(asLine[1])))
              {
                PublishTrade(oSymbol, Time(asLine[2]), Dbl(asLine[3]), Dbl(asLine[4]), Dbl(asLine[5]));
              }
              break;
            case "Q":
              foreach (Symbol oSymbol in ServerSymbols(Int(asLine[1])))
              {
                Publish(oSymbol, new[] { enuField.enuFieldBid, enuField.enuFieldBidSize, enuField.enuFieldAsk, enuField.enuFieldAskSize },
                  new object[] { Dbl(asLine[3]), Dbl(asLine[4]), Dbl(asLine[5]), Dbl(asLine[6]) });
              }
              break;
          }
        }
      }
      catch (System.Exception oException)
      {
        RTUtils.LogException(oException, false);
      }
    }

    private List<Symbol> ServerSymbols(int nServerId)
    {
      List<Symbol> listSymbols = new List<Symbol>();
      foreach (Symbol oSymbol in mdicSymbols.Values)
      {
        if (oSymbol.ServerId == nServerId && oSymbol.CurrentInterest != 0)
        {
          listSymbols.Add(oSymbol);
        }
      }
      return listSymbols;
    }

    /// <summary>
    /// The session so far, as the server gives it when interest is set: the figures there are.
    /// </summary>
    private void PublishStats(Symbol oSymbol, string[] a)
    {
      oSymbol.StatsPending = false;
      oSymbol.StatsCompleted = true;
      List<enuField> listFields = new List<enuField>();
      List<object> listValues = new List<object>();
      double fVolume = Dbl(a[7]);
      if (fVolume > 0)
      {
        oSymbol.ServerSymbol.LastTime = Time(a[2]);
        oSymbol.ServerSymbol.Last = Dbl(a[6]);
        oSymbol.ServerSymbol.High = Dbl(a[4]);
        oSymbol.ServerSymbol.Low = Dbl(a[5]);
        listFields.AddRange(new[] { enuField.enuFieldOpen, enuField.enuFieldHigh, enuField.enuFieldLow, enuField.enuFieldLast, enuField.enuFieldVolume });
        listValues.AddRange(new object[] { Dbl(a[3]), Dbl(a[4]), Dbl(a[5]), Dbl(a[6]), fVolume });
      }
      if (Dbl(a[8]) > 0)
      {
        listFields.Add(enuField.enuFieldPrevClose);
        listValues.Add(Dbl(a[8]));
      }
      if (Dbl(a[9]) > 0 || Dbl(a[11]) > 0)
      {
        listFields.AddRange(new[] { enuField.enuFieldBid, enuField.enuFieldBidSize, enuField.enuFieldAsk, enuField.enuFieldAskSize });
        listValues.AddRange(new object[] { Dbl(a[9]), Dbl(a[10]), Dbl(a[11]), Dbl(a[12]) });
      }
      Publish(oSymbol, listFields.ToArray(), listValues.ToArray());
    }

    /// <summary>
    /// A trade further from the last one of its session than the bad tick level (SSBadTickLevel,
    /// in percent) is dropped. The first trade of a day opens a session; a new session high or low
    /// comes with the trade.
    /// </summary>
    private void PublishTrade(Symbol oSymbol, System.DateTime dTime, double fPrice, double fSize, double fVolume)
    {
      ServerSymbol oServer = oSymbol.ServerSymbol;
      bool bNewSession = dTime.Date != oServer.LastTime.Date;
      if (!bNewSession && oServer.Last > 0 && Math.Abs(fPrice - oServer.Last) * 100 > moStreamSettings.BadTickLevel * oServer.Last)
      {
        RTUtils.TraceWarning("{0}: bad tick {1} after {2} dropped.", oSymbol.SymbolId, fPrice, oServer.Last);
        return;
      }
      List<enuField> listFields = new List<enuField> { enuField.enuFieldLast, enuField.enuFieldTradeSize, enuField.enuFieldTradeTime, enuField.enuFieldVolume };
      List<object> listValues = new List<object> { fPrice, fSize, dTime, fVolume };
      if (bNewSession)
      {
        oServer.High = 0;
        oServer.Low = 0;
        listFields.Add(enuField.enuFieldOpen);
        listValues.Add(fPrice);
      }
      oServer.LastTime = dTime;
      if (fPrice > oServer.High || oServer.High == 0)
      {
        oServer.High = fPrice;
        listFields.Add(enuField.enuFieldHigh);
        listValues.Add(fPrice);
      }
      if (fPrice < oServer.Low || oServer.Low == 0)
      {
        oServer.Low = fPrice;
        listFields.Add(enuField.enuFieldLow);
        listValues.Add(fPrice);
      }
      oServer.Last = fPrice;
      Publish(oSymbol, listFields.ToArray(), listValues.ToArray());
    }

    /// <summary>
    /// Gives the fields the symbol's mask asks for (bid and ask always when forced) to the client
    /// and to the symbol's subscribers.
    /// </summary>
    private void Publish(Symbol oSymbol, enuField[] anFields, object[] aoValues)
    {
      List<enuField> listFields = new List<enuField>();
      List<object> listValues = new List<object>();
      for (int i = 0; i < anFields.Length; i++)
      {
        if ((oSymbol.RequestFieldsMask & (int)anFields[i]) != 0 || (moStreamSettings.ForceBidAsk && ((int)anFields[i] & QUOTE_FIELDS) != 0))
        {
          listFields.Add(anFields[i]);
          listValues.Add(aoValues[i]);
        }
      }
      IOTRealTimeClient oClient = moClient;
      if (listFields.Count > 0 && oClient != null)
      {
        oSymbol.PublishFields(oClient, oSymbol.ClientId, (short)listFields.Count, listFields.ToArray(), listValues.ToArray(), false);
      }
    }

    private void OnHistoryLine(string[] asLine)
    {
      try
      {
        DataRequest oRequest;
        lock (moLock)
        {
          if (asLine.Length < 2 || !mdicRequests.TryGetValue(Int(asLine[1]), out oRequest))
          {
            return;
          }
          if (asLine[0] == "BAR")
          {
            oRequest.AddBar(Time(asLine[2]), (float)Dbl(asLine[3]), (float)Dbl(asLine[4]), (float)Dbl(asLine[5]), (float)Dbl(asLine[6]), (float)Dbl(asLine[7]));
            return;
          }
          mdicRequests.Remove(oRequest.RequestId);
        }
        IOTRealTimeClient oClient = moClient;
        if (oClient == null)
        {
          return;
        }
        if (asLine[0] == "END")
        {
          if (oRequest.Subscriber != null)
          {
            oRequest.Subscriber.NotifyHistory(oClient, oRequest);
          }
          else
          {
            oRequest.Send(oClient, oRequest.Symbol.ClientId);
          }
        }
        else if (asLine[0] == "HERR")
        {
          if (oRequest.Subscriber != null)
          {
            oRequest.Subscriber.NotifyHistoryError(oClient, oRequest);
          }
          else
          {
            oClient.OnSymbolError(oRequest.Symbol.ClientId, asLine[2] == "unknown" ? enuErrorCode.enuErrorInvalidSymbol : enuErrorCode.enuErrorNotSupported);
          }
        }
      }
      catch (System.Exception oException)
      {
        RTUtils.LogException(oException, false);
      }
    }

    private void Notify(Action<IOTRealTimeClient> delNotify)
    {
      IOTRealTimeClient oClient = moClient;
      if (oClient != null)
      {
        delNotify(oClient);
      }
    }

    private static int Int(string s)
    {
      return int.Parse(s, CultureInfo.InvariantCulture);
    }

    private static double Dbl(string s)
    {
      return double.Parse(s, CultureInfo.InvariantCulture);
    }

    private static System.DateTime Time(string s)
    {
      return System.DateTime.Parse(s, CultureInfo.InvariantCulture);
    }
  }
}
