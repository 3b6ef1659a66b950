/*
 * Merges all field updates for one symbol, between two drains of RTManager's queue, into a single
 * OnMultiFieldChange call. RTManager.OnFieldChange finds the pending instance through
 * mlistSymbolEvents and calls Add. The timer calls Send once.
 */
using System;
using System.Threading;

using VTBase80;

namespace VTRTManager80
{
  internal class EventMultiFieldChange : EventBase
  {
    private int mnSymbolHandle;
    private int mnNumFieldChanges;
    private t_RTFieldChange[] matFieldChanges;
    private ReaderWriterLock mlockFieldChanges;

    public EventMultiFieldChange(int nSymbolHandle)
    {
      mnSymbolHandle = nSymbolHandle;
      matFieldChanges = new t_RTFieldChange[1];
      mnNumFieldChanges = 0;
      mlockFieldChanges = new ReaderWriterLock();
    }

    public void Add(short nNumFields, enuField[] anFields, object[] aoValues, bool bCorrection)
    {
      mlockFieldChanges.AcquireWriterLock(Timeout.Infinite);
      try
      {
        if (mnNumFieldChanges >= matFieldChanges.Length)
        {
          // Grows to 16 slots past the count: the first Add fills slot 0, the second grows the
          // array to 17, and the eighteenth grows it to 33.
          Array.Resize(ref matFieldChanges, mnNumFieldChanges + 16);
        }
        matFieldChanges[mnNumFieldChanges].nNumFields = nNumFields;
        matFieldChanges[mnNumFieldChanges].anFields = anFields;
        matFieldChanges[mnNumFieldChanges].aoValues = aoValues;
        matFieldChanges[mnNumFieldChanges].bCorrection = bCorrection;

        mnNumFieldChanges++;
      }
      finally
      {
        mlockFieldChanges.ReleaseWriterLock();
      }
    }

    public override void Send(IRTManagerEvents oClient)
    {
      mlockFieldChanges.AcquireReaderLock(Timeout.Infinite);
      try
      {
        // The whole array is passed, so only the first mnNumFieldChanges entries belong to this
        // batch.
        if (oClient != null)
          oClient.OnMultiFieldChange(mnSymbolHandle, mnNumFieldChanges, matFieldChanges);
      }
      finally
      {
        mnNumFieldChanges = 0; // Reset it.
        mlockFieldChanges.ReleaseReaderLock();
      }
    }
  }
}
