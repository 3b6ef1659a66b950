/*
 * Queued notifications for RTManager, plus a small static helper. Each subclass captures one
 * data-source callback's arguments in its constructor. When RTManager's timer drains its list,
 * Send replays those arguments to the current subscriber. Each Send here skips the call when the
 * subscriber is null, so events drained after EventsUnsubscribe are dropped.
 */
using System;

using VTBase80;

using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  internal abstract class EventBase
  {
    /// <summary>
    /// Reached through RTManager.SendEventDelegate, which skips it while the manager is
    /// uninitialized or terminating; the argument is moSubcriber and may be null.
    /// </summary>
    public abstract void Send(IRTManagerEvents oClient);
  }
  
  internal class EventStatusMessage : EventBase
  {
    private string msStatusMessage;

    public EventStatusMessage(string sStatusMessage)
    {
      msStatusMessage = sStatusMessage;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnStatusMessage(msStatusMessage);
    }
  }
  
  internal class EventLogon : EventBase
  {
    private enuErrorCode mnStatus;

    public EventLogon(enuErrorCode nStatus)
    {
      mnStatus = nStatus;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnLogon(mnStatus);
    }
  }
  
  internal class EventServerCorrection : EventBase
  {
    private string msCountry;
    private string msExchange;
    private enuSymbolType mnSymbolType;
    private string msSymbol;
    private enuPeriodicity mnPeriodicity;
    private short mnCompression;

    public EventServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression)
    {
      msCountry = sCountry;
      msExchange = sExchange;
      mnSymbolType = nSymbolType;
      msSymbol = sSymbol;
      mnPeriodicity = nPeriodicity;
      mnCompression = nCompression;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnServerCorrection(msCountry, msExchange, mnSymbolType, msSymbol, mnPeriodicity, mnCompression);
    }
  }

  internal class EventSymbolError : EventBase
  {
    private int mnSymbolHandle;
    private enuErrorCode mnErrorCode;

    public EventSymbolError(int nSymbolHandle, enuErrorCode nErrorCode)
    {
      mnSymbolHandle = nSymbolHandle;
      mnErrorCode = nErrorCode;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnSymbolError(mnSymbolHandle, mnErrorCode);
    }
  }

  internal static class modRTManager
  {
    /// <summary>
    /// Passed as the timeout to both CNSLock instances the RTManager constructor creates.
    /// </summary>
    public const int LOCK_TIMEOUT = 5000;

    /// <summary>
    /// Creates the object of a ProgID: with no COM registry here, the program's class whose ProgId
    /// attribute or full name fits. Throws if there is none, so callers must handle the failure.
    /// </summary>
    public static System.Object COMCreateObject(string sProgID)
    {
      System.Type oObjectType;

      oObjectType = modCreateObject.FindProgIdType(sProgID);
      if (oObjectType != null)
      {
        // Needs a public parameterless constructor on the found type, otherwise this throws as
        // well.
        return System.Activator.CreateInstance(oObjectType);
      }
      else
      {
        // RTManager.CreateObject catches and logs this, so moRTObject keeps its previous value.
        throw new System.ApplicationException("Can't create the COM object for " + sProgID);
      }
    }
  }
}
