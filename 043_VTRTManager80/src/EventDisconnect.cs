/*
 * Holds a disconnect callback's error code until RTManager replays it to the subscriber's
 * OnDisconnect.
 */
using VTBase80;

using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  internal class EventDisconnect : EventBase
  {
    private enuErrorCode mnError;

    public EventDisconnect(enuErrorCode nError)
    {
      mnError = nError;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnDisconnect(mnError);
    }
  }
}
