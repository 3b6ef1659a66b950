/*
 * Captures one history-bar update for a symbol and replays it to the subscriber's OnDataChange.
 * Date values arrive as doubles and are converted to DateTime once, when the event is queued. The
 * price, volume and open-interest arrays are held by reference, so the subscriber gets the same
 * arrays the data source passed in.
 */
using System;

using VTBase80;

using VTUtility80;
using VTNaneXX80;

namespace VTRTManager80
{
  internal class EventDataChange : EventBase
  {
    private int mnSymbolHandle;
    private enuPeriodicity mnPeriodicity;
    private short mnCompression;
    private int mnNumRecs;
    private DateTime[] madDateTime;
    private float[] mafOpen;
    private float[] mafHigh;
    private float[] mafLow;
    private float[] mafClose;
    private float[] mafVolume;
    private float[] mafOpenInt;
    private bool mbEndOfData;
    private bool mbCorrection;

    public EventDataChange(int nSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, double[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
    {
      mnSymbolHandle = nSymbolHandle;
      mnPeriodicity = nPeriodicity;
      mnCompression = nCompression;
      mnNumRecs = nNumRecs;
      // Converts the first nNumRecs values as OLE Automation dates, where 0.5 is twelve hours. A
      // shorter adDateTime array throws IndexOutOfRangeException, and a negative nNumRecs fails at
      // this allocation; RTManager.OnDataChange catches and logs either, and the event is not
      // queued.
      madDateTime = new DateTime[nNumRecs];
      for (int i = 0; i < nNumRecs; i++)
      {
        madDateTime[i] = DateTime.FromOADate(adDateTime[i]);
      }
      mafOpen = afOpen;
      mafHigh = afHigh;
      mafLow = afLow;
      mafClose = afClose;
      mafVolume = afVolume;
      mafOpenInt = afOpenInt;
      mbEndOfData = bEndOfData;
      mbCorrection = bCorrection;
    }

    public override void Send(IRTManagerEvents oClient)
    {
      if (oClient != null)
        oClient.OnDataChange(mnSymbolHandle, mnPeriodicity, mnCompression, mnNumRecs, madDateTime, mafOpen, mafHigh, mafLow, mafClose, mafVolume, mafOpenInt, mbEndOfData, mbCorrection);
    }
  }
}
