/*
 * Queued connect callback with no data, replayed as the subscriber's OnConnect.
 */
using VTBase80;

using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  internal class EventConnect : EventBase
  {
    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnConnect();
    }
  }
}
