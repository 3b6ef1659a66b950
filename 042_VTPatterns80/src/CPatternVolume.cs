/*
 * Finds volume spikes by scanning each record in the requested range. For each record it averages
 * the volume of the Average Bars records before it, and reports the record when its volume reaches
 * Volume Factor times that average and its close differs from the previous close. A rise gives
 * code A (bullish) and a fall gives D (bearish). Each hit spans only its own record and carries no
 * measurements.
 */
using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Volume spikes: a bar trading at least the volume factor times the average of the bars
    /// before it. Closing up on it is accumulation (bullish), closing down distribution (bearish).
    /// </summary>
    [ProgId("VTPatterns80.CPatternVolume")]
    public class CPatternVolume : CPatternBase
    {
        private static readonly string[] masCodes = { "A", "D" };

        public CPatternVolume()
        {
            msName = "Volume";
            msShortName = "Vol";
            msUniqueID = "Volume";
            //Parameter 0 = bars the average volume is taken over
            //Parameter 1 = least multiple of the average volume
            masParamName = new string[] { "Average Bars", "Volume Factor" };
            mafParamValue = new float[] { 20f, 2f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 1f || mafParamValue[1] <= 1f)
            {
                sErrorDescription = "Average Bars must be at least 1 and Volume Factor above 1.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "A": return "Accumulation";
                case "D": return "Distribution";
                default: return null;
            }
        }

        public override string[] GetAllPatternCodes()
        {
            return (string[])masCodes.Clone();
        }

        public override TypePatternResult[] FindPatterns(CNSDPBase oDP, CIndicatorLibBase oIndicatorLib, TypePatternResult[] atPrevResults, int nStartRec, int nEndRec)
        {
            string sNativeErrorInfo = string.Empty;
            TypePatternResult[] atResults = null;

            try
            {
                // Missing or empty data returns null, not the empty array returned at the end.
                if (oDP == null || oDP.NumRec == 0)
                {
                    return null;
                }
                float[] afClose = oDP.ArrClose(), afVolume = oDP.ArrVolume();
                int nBars = (int)mafParamValue[0];

                // Starting at nBars keeps the window nRec - nBars to nRec - 1 inside the array.
                // ValidParameters keeps nBars at 1 or more, so nRec - 1 is never negative.
                for (int nRec = Math.Max(nStartRec, nBars); nRec <= nEndRec; nRec++)
                {
                    float fSum = 0f;
                    for (int nBar = nRec - nBars; nBar < nRec; nBar++)
                    {
                        fSum += afVolume[nBar];
                    }
                    // Skips zero-volume windows and spikes with no direction. With 20 bars summing
                    // to 20000 (average 1000) and factor 2, a volume of 1999 is skipped and 2000
                    // qualifies.
                    if (fSum <= 0f || afVolume[nRec] < mafParamValue[1] * fSum / nBars || afClose[nRec] == afClose[nRec - 1])
                    {
                        continue;
                    }
                    bool bUp = afClose[nRec] > afClose[nRec - 1];
                    AppendPattern(ref atResults, oDP, PatternData(nRec, nRec, bUp ? "A" : "D", bUp ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                // Only exceptions the native filter accepts are logged; anything already appended
                // is still returned.
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }
    }
}
