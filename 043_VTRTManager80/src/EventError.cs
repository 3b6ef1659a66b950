/*
 * Holds an error callback's code, description and source, queued by RTManager.OnError. They are
 * replayed unchanged to the subscriber's OnError, or dropped when nobody is subscribed.
 */
using VTBase80;

using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  internal class EventError : EventBase
  {
    private enuErrorCode mnErrorCode;
    private string msErrorDescription;
    private string msErrorSource;

    public EventError(enuErrorCode nErrorCode, string sErrorDescription, string sErrorSource)
    {
      mnErrorCode = nErrorCode;
      msErrorDescription = sErrorDescription;
      msErrorSource = sErrorSource;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnError(mnErrorCode, msErrorDescription, msErrorSource);
    }
  }
}
