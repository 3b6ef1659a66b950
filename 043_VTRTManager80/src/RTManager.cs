using System;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using System.Threading;

using VTBase80;
using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  /// <summary>
  /// The ProgId and Guid must match RTMANAGER_GUID and the registered COM class.
  /// </summary>
  [ProgId("VTRTManager50.RTManager"), Guid("E2145CBF-E4E2-4E48-A0BD-066B4FC09B15")]
  public class RTManager: IOTRealTimeClient
  {
    private IRTManagerEvents moSubcriber;
    private IOTRealTimeV2 moRTObject;
    private int mnAdviseCookie;
    private bool mbInitialized;
    private bool mbTerminating;
    /// <summary>
    /// Held as the interface type because Advise takes it by ref.
    /// </summary>
    private IOTRealTimeClient moThis;
    private bool mbEnabled;
    private bool mbPaused;
    private bool mbUIDetectorFeatureEnabled;
    private bool mbEnableFastNotify; // Store the value of RTObject.EnableFastNotify

    private CNSLock mflagsLock;

    // Store events for worker thread processing. Use a List to preserve the order of events.
    private List<EventBase> mlistEvents;
    // For trimming duplicate VTIP Symbol update events. Key is the VT Symbol handle. Value is the first EventBase object.
    private Dictionary<int, EventBase> mlistSymbolEvents;
    // For controlling access to objects that contain or refer to event objects.
    private CNSLock mlistEventsLock;

    private bool mbProcessingEvents; // Flag on whether currently processing events.

    // For processing events at a specified interval.
    private System.Threading.Timer moProcessEventsTimer;

    private frmThreadSynch mThreadSynch;
    private delegate void DelegateSendEvent(EventBase oEvent);
    private DelegateSendEvent moDelSendEvent;

    public RTManager()
    {
      try
      {
        moThis = this;
        // Maps a symbol handle to its pending merged update. This map must be replaced together
        // with mlistEvents so that entries only ever point at events still in the queue.
        mlistSymbolEvents = new Dictionary<int, EventBase>(500);
        mlistEvents = new List<EventBase>(500);
        mlistEventsLock = new CNSLock("", "RTManager_ListEventsLock", modRTManager.LOCK_TIMEOUT);
        mflagsLock = new CNSLock("", "RTManager_FlagsLock", modRTManager.LOCK_TIMEOUT);
        mbEnabled = true;
        mbPaused = false;
        // Created on the constructing thread; Invoke marshals back to that thread, so the
        // constructor should run on the UI thread.
        mThreadSynch = new frmThreadSynch();
      }
      catch (Exception e)
      {
        // Construction errors are logged and swallowed, leaving the object partly built.
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public string VendorName
    {
      get
      {
        if (moRTObject == null)
        {
          return "";
        }
        return moRTObject.VendorName;
      }
    }

    public bool UIDetectorFeatureEnabled
    {
      set
      {
        mbUIDetectorFeatureEnabled = value;
      }
      get
      {
        return mbUIDetectorFeatureEnabled;
      }
    }

    // Controls whether or not event processing is allowed.
    public bool Enabled
    {
      set
      {
        mflagsLock.AcquireWriterLock();
        try
        {
          mbEnabled = value;
        }
        finally
        {
          mflagsLock.ReleaseWriterLock();
        }
      }
      get
      {
        mflagsLock.AcquireReaderLock();
        try
        {
          return mbEnabled;
        }
        finally
        {
          mflagsLock.ReleaseReaderLock();
        }
      }
    }

    // Controls whether or not event processing is suspended.
    // Event notifications continue as normal while paused.
    public bool Paused
    {
      set
      {
        mflagsLock.AcquireWriterLock();
        try
        {
          mbPaused = value;
        }
        finally
        {
          mflagsLock.ReleaseWriterLock();
        }
      }
      get
      {
        mflagsLock.AcquireReaderLock();
        try
        {
          return mbPaused;
        }
        finally
        {
          mflagsLock.ReleaseReaderLock();
        }
      }
    }

    public bool IsProcessingEvents {
      // Read without a lock; the value is only advisory.
      get { return mbProcessingEvents; }
    }

    public bool Connected(enuService nServiceType)
    {
      try
      {
        if (moRTObject == null)
        {
          return false;
        }
        return moRTObject[nServiceType];
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
        return false;
      }
    }

    public int NumEvents
    {
      // Read without a lock, so the count can be stale.
      get { return mlistEvents.Count; }
    }

    public DateTime OldestQueItem
    {
      get { return DateTime.MinValue; }
    }

    // Provides the following session information, if available.
    // Returns "N/A" if the variable cannot be obtained.
    // sAPIVersion: Nanex API version
    // sStreamingServer: DDR streaming server IP address and port
    // sHistoryServer:DDR history server IP address and port
    // sCompositeServer: DDR composite server IP address and port
    public void GetSessionInfo(ref string sAPIVersion, ref string sStreamingServer, ref string sHistoryServer, ref string sCompositeServer)
    {
      try
      {
        sAPIVersion = "N/A";
        sStreamingServer = "N/A";
        sHistoryServer = "N/A";
        sCompositeServer = "N/A";
        // An exact type match is required, so subclasses of RTNanexx are not matched. The ref
        // values stay "N/A" for other vendors.
        if (moRTObject != null && moRTObject.GetType() == typeof(RTNanexx))
        {
          ((RTNanexx)moRTObject).GetSessionInfo(ref sAPIVersion, ref sStreamingServer, ref sHistoryServer, ref sCompositeServer);
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void CreateObject(string sAssembly, string sObject)
    {
      try
      {
        // The delegate must exist before the first timer tick calls Invoke.
        moDelSendEvent = new DelegateSendEvent(SendEventDelegate);

        if (sAssembly.Length != 0)
        {
          System.Runtime.Remoting.ObjectHandle oHandle;

          // The assembly is loaded from the application folder when sAssembly is non-empty;
          // otherwise sObject is treated as a COM ProgID.
          oHandle = System.Activator.CreateInstanceFrom(modAppUtils.AppPath() + "\\" + sAssembly, sObject);
          moRTObject = (IOTRealTimeV2)(oHandle.Unwrap());
        }
        else
        {
          moRTObject = (IOTRealTimeV2)(modRTManager.COMCreateObject(sObject));
        }
        // The flag is cached and is not re-read later.
        mbEnableFastNotify = moRTObject.EnableFastNotify;
        // The cookie is needed by Unadvise in DestroyObject.
        mnAdviseCookie = moRTObject.Advise(ref moThis, -1);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void DestroyObject()
    {
      try
      {
        if (moRTObject != null)
        {
          // Call Terminate just in case it wasn't called.
          Terminate();

          moRTObject.Unadvise(mnAdviseCookie);
          moRTObject = null;
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void Initialize(string sHost, string sUser, string sPassword, short nTimeOut)
    {
      try
      {
        // Clears any previous session first: stops the timer and empties the queues.
        Terminate(); // Call Terminate just in case it wasn't called.
        mbTerminating = false;
        moDelSendEvent = new DelegateSendEvent(SendEventDelegate);

        // The first tick fires after 500 ms, then every 100 ms on thread-pool threads.
        moProcessEventsTimer = new System.Threading.Timer(new TimerCallback(ProcessEventsTimer), null, 500, 100);

        moRTObject.Initialize(sHost, sUser, sPassword, nTimeOut);
        mbInitialized = true;
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void Terminate()
    {
      try
      {
        if (!mbInitialized)
        {
          return;
        }
        // Set before stopping the timer so that any tick in progress stops dispatching events.
        mbTerminating = true;

        if (moRTObject != null)
        {
          moRTObject.Terminate();
        }

        // Dispose of the Timer object. This will let any active callback to complete.
        if (moProcessEventsTimer != null)
        {
          System.Threading.AutoResetEvent waitHandle = new System.Threading.AutoResetEvent(false);
          // Dispose with a handle returns at once. Nothing waits on the handle, so a callback may
          // still be running when the queues are cleared.
          moProcessEventsTimer.Dispose(waitHandle);
          waitHandle.Close();
          moProcessEventsTimer = null;

          // Recreated by CreateObject and by every Initialize.
          moDelSendEvent = null;
        }

        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Clear();
          mlistSymbolEvents.Clear();
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }

        // Only reached on success; if an exception occurs, mbInitialized stays true.
        mbInitialized = false;
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void EventsSubscribe(IRTManagerEvents oSubscriber)
    {
      try
      {
        moSubcriber = oSubscriber;
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public void EventsUnsubscribe()
    {
      try
      {
        moSubcriber = null;
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public string VendorSymbol(string sSymbol, string sCountry, string sOTExchange, enuSymbolType nSymbolType)
    {
      try
      {
        return moRTObject.VendorSymbol(sSymbol, sCountry, sOTExchange, nSymbolType);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
        return "";
      }
    }

    public int OpenSymbol(string sSymbol, string sCountry, string sExchange, enuSymbolType nSymbolType, bool bUsePrePostMarketData)
    {
      try
      {
        return moRTObject.OpenSymbol(sSymbol, sCountry, sExchange, nSymbolType, bUsePrePostMarketData);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
        // 0 is returned on failure, so callers should treat a 0 handle as invalid.
        return 0;
      }
    }

    public void CloseSymbol(int nSymbolHandle)
    {
      try
      {
        moRTObject.CloseSymbol(nSymbolHandle);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Set a mask of which fields you want delivered
    public void RequestFields(int nSymbolHandle, int nFieldMask)
    {
      try
      {
        moRTObject.set_RequestFields(nSymbolHandle, nFieldMask);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    public int RequestFields(int nSymbolHandle)
    {
      try
      {
        return moRTObject.get_RequestFields(nSymbolHandle);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
        return 0;
      }
    }

    //Get history bars and subscribe to updates
    public bool RequestData(int nSymbolHandle, DateTime dStartDate, DateTime dEndDate, int nNumRecs, enuPeriodicity nPeriodicity, short nCompression, short nDownloadCompression, bool bDownloadPrePostMarketData)
    {
      try
      {
        return moRTObject.RequestData(nSymbolHandle, dStartDate, dEndDate, nNumRecs, nPeriodicity, nCompression, nDownloadCompression, bDownloadPrePostMarketData);
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
        return false;
      }
    }

    // For Nanexx only.
    // GetData calls on all symbols should use null for EndTime. Set UseRequestEndDate to true for custom data requests.
    // Ignored other than for Nanexx.
    public bool UseRequestEndDate
    {
      get
      {
        return (moRTObject != null && moRTObject.GetType() == typeof(RTNanexx) && ((RTNanexx)moRTObject).UseRequestEndDate);
      }
      set
      {
        if (moRTObject != null && moRTObject.GetType() == typeof(RTNanexx))
        {
          ((RTNanexx)moRTObject).UseRequestEndDate = value;
        }
      }
    }

    // For Nanexx only. Controls history only vs. real-time updates.
    // Ignored other than for Nanexx.
    public bool HistoryOnlyMode
    {
      get
      {
        return (moRTObject != null && moRTObject.GetType() == typeof(RTNanexx) && ((RTNanexx)moRTObject).HistoryOnlyMode);
      }
      set
      {
        if (moRTObject != null && moRTObject.GetType() == typeof(RTNanexx))
        {
          ((RTNanexx)moRTObject).HistoryOnlyMode = value;
        }
      }
    }

    //Callbacks from third party

    //Informational message from server
    public void OnStatusMessage(string sMessage)
    {
      try
      {
        // Notifications are dropped, not queued, while processing is disabled. Every callback
        // below follows this pattern.
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventStatusMessage(sMessage));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Confirm logon
    public void OnLogon(enuErrorCode nStatus)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventLogon(nStatus));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Server is connected
    public void OnConnect()
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          // Connect notifications are queued in order with the others.
          mlistEvents.Add(new EventConnect());
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Server is disconnected
    public void OnDisconnect(enuErrorCode nErrorCode)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventDisconnect(nErrorCode));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Various errors
    public void OnError(enuErrorCode nErrorCode, string sErrorDescription, string sErrorSource)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventError(nErrorCode, sErrorDescription, sErrorSource));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //An updated field from server
    public void OnFieldChange(int nSymbolHandle, short nNumFields, enuField[] anFields, object[] aoValues, bool bCorrection)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          EventBase oEventAny;
          EventMultiFieldChange oEvent;

          // If an event of this type for this symbol already exists that is not yet processed, add to it. Else create a new one.
          if (!mlistSymbolEvents.TryGetValue(nSymbolHandle, out oEventAny))
          {
            oEvent = new EventMultiFieldChange(nSymbolHandle);
            mlistSymbolEvents.Add(nSymbolHandle, oEvent);

            mlistEvents.Add(oEvent);
          }
          else
          {
            // The dictionary only ever holds EventMultiFieldChange, so this cast holds.
            oEvent = (EventMultiFieldChange)oEventAny;
          }
          oEvent.Add(nNumFields, anFields, aoValues, bCorrection);
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //An update to the history bars 
    public void OnDataChange(int nSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, double[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          // Bar arrays are converted or captured now, on the vendor thread.
          mlistEvents.Add(new EventDataChange(nSymbolHandle, nPeriodicity, nCompression, nNumRecs, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, bEndOfData, bCorrection));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Notification that data is being corrected
    public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventServerCorrection(sCountry, sExchange, nSymbolType, sSymbol, nPeriodicity, nCompression));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }

    //Notification of symbol error
    public void OnSymbolError(int nSymbolHandle, enuErrorCode nErrorCode)
    {
      try
      {
        if (!Enabled)
        {
          return;
        }
        mlistEventsLock.AcquireWriterLock();
        try
        {
          mlistEvents.Add(new EventSymbolError(nSymbolHandle, nErrorCode));
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }
      }
      catch (Exception e)
      {
        modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
      }
    }
    
    public void OnTimeSinceLastUpdate(int lNumSeconds)
    {
      // This is a Nanex-specific function. Ignored for VT.
    }
    
    public void OnUserMessage(string sMessage)
    {
      // This is a Nanex-specific function. Ignored for VT.
    }

    private void ProcessEventsTimer(System.Object stateInfo)
    {
      // Skip processing if this is currently executing or paused.
      if (mbProcessingEvents || Paused)
      {
        return;
      }

      mbProcessingEvents = true; // Set the lockout.

      try
      {
        int i;
        List<EventBase> listEvents;

        mlistEventsLock.AcquireWriterLock();
        try
        {
          //Detach the entire events list. Make a new list. Now things can be added to the new list while processing goes on.
          listEvents = mlistEvents;
          // Both collections are swapped together, so new updates start fresh events instead of
          // merging into ones being sent.
          mlistSymbolEvents = new Dictionary<int, EventBase>(500);
          mlistEvents = new List<EventBase>(500);
        }
        finally
        {
          mlistEventsLock.ReleaseWriterLock();
        }

        // Process the events list. Check the Paused Flag before processing each and copying the rest back in if set.
        // (A synchronous Invoke will block the Paused Flag while processing an event.)
        for (i = 0; i < listEvents.Count; i++)
        {
          // Need to stop all thread activity immedately upon termination.
          if (mbTerminating || !Enabled)
          {
            break;
          }

          // Check Paused Flag.
          if (Paused)
          {
            mlistEventsLock.AcquireWriterLock();
            try
            {
              // Copy unprocessed events back to the front of the current list, ahead of any newer events.
              mlistEvents.InsertRange(0, listEvents.GetRange(i, listEvents.Count - i));
              break;
            }
            finally
            {
              mlistEventsLock.ReleaseWriterLock();
            }
          }

          // Invoke the event synchronously to process the event.
          mThreadSynch.Invoke(moDelSendEvent, listEvents[i]);
        }
      }
      catch (Exception e)
      {
        modOTError.LogException(e, true);
      }
      finally
      {
        // Reset even after an exception, so the next tick can run.
        mbProcessingEvents = false; // Release the lockout.
      }
    }

    // Call the current client's event procedure using the input EventBase subclass.
    private void SendEventDelegate(EventBase oEvent)
    {
      // If we are shutting down, don't send any events to the client.
      if (!mbInitialized || mbTerminating)
      {
        return;
      }
      // A null subscriber is passed through to Send.
      oEvent.Send(moSubcriber);
    }
  }
}
