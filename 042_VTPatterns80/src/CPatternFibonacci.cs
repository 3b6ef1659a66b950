using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Fibonacci retracements: after a swing between two pivots, price comes back to 38.2%, 50% or
    /// 61.8% of the swing and closes on the swing's side of that level. A retracement of a rise is
    /// bullish, of a fall bearish.
    /// </summary>
    [ProgId("VTPatterns80.CPatternFibonacci")]
    public class CPatternFibonacci : CPatternBase
    {
        private static readonly string[] masCodes = { "38", "50", "62" };
        private static readonly float[] mafLevels = { 0.382f, 0.5f, 0.618f };

        public CPatternFibonacci()
        {
            msName = "Fibonacci";
            msShortName = "Fib";
            msUniqueID = "Fibonacci";
            //Parameter 0 = bars on each side that make a pivot
            //Parameter 1 = least swing, in percent of its start
            //Parameter 2 = how near the level price must come, in percent of the swing
            masParamName = new string[] { "Pivot Strength", "Min Swing %", "Tolerance %" };
            mafParamValue = new float[] { 5f, 10f, 3f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 1f || mafParamValue[1] <= 0f || mafParamValue[2] <= 0f || mafParamValue[2] >= 10f)
            {
                sErrorDescription = "Pivot Strength must be at least 1, Min Swing % above 0 and Tolerance % between 0 and 10.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "38": return "38.2% Retracement";
                case "50": return "50% Retracement";
                case "62": return "61.8% Retracement";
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
                if (oDP == null || oDP.NumRec == 0)
                {
                    return null;
                }
                float[] afHigh = oDP.ArrHigh(), afLow = oDP.ArrLow(), afClose = oDP.ArrClose();
                int nStrength = (int)mafParamValue[0];

                for (int nRec = Math.Max(nStartRec, 2 * nStrength + 2); nRec <= nEndRec; nRec++)
                {
                    // The last pivot confirmed by this bar, and the opposite pivot before it.
                    int nLast = -1, nFirst = -1;
                    bool bLastPeak = false;
                    for (int nPivot = nRec - nStrength; nPivot >= nStrength && nFirst < 0; nPivot--)
                    {
                        bool bPeak = IsPivotBefore(afHigh, nPivot, nStrength, nRec, true);
                        bool bTrough = IsPivotBefore(afLow, nPivot, nStrength, nRec, false);
                        if (nLast < 0 && (bPeak || bTrough))
                        {
                            nLast = nPivot;
                            bLastPeak = bPeak;
                        }
                        else if (nLast >= 0 && (bLastPeak ? bTrough : bPeak))
                        {
                            nFirst = nPivot;
                        }
                    }
                    if (nFirst < 0)
                    {
                        continue;
                    }

                    float fHigh = bLastPeak ? afHigh[nLast] : afHigh[nFirst];
                    float fLow = bLastPeak ? afLow[nFirst] : afLow[nLast];
                    float fSwing = fHigh - fLow;
                    float fStart = bLastPeak ? fLow : fHigh;
                    if (fSwing <= 0f || fSwing / fStart * 100f < mafParamValue[1])
                    {
                        continue;
                    }
                    float fTolerance = fSwing * mafParamValue[2] / 100f;

                    // The deepest level this bar reaches, touched for the first time since the
                    // swing ended, while the swing's end still stands.
                    for (int nLevel = mafLevels.Length - 1; nLevel >= 0; nLevel--)
                    {
                        float fLevel = bLastPeak ? fHigh - mafLevels[nLevel] * fSwing : fLow + mafLevels[nLevel] * fSwing;
                        float fTouch = bLastPeak ? afLow[nRec] : afHigh[nRec];
                        if (Math.Abs(fTouch - fLevel) > fTolerance || (bLastPeak ? afClose[nRec] <= fLevel : afClose[nRec] >= fLevel))
                        {
                            continue;
                        }
                        bool bFirstTouch = true;
                        for (int nBar = nLast + 1; nBar < nRec && bFirstTouch; nBar++)
                        {
                            bFirstTouch = bLastPeak ? afLow[nBar] > fLevel + fTolerance && afHigh[nBar] <= fHigh
                                                    : afHigh[nBar] < fLevel - fTolerance && afLow[nBar] >= fLow;
                        }
                        if (bFirstTouch)
                        {
                            AppendPattern(ref atResults, oDP, PatternData(nFirst, nRec, masCodes[nLevel], bLastPeak ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                        }
                        break;
                    }
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }

        /// <summary>A pivot at nPivot that bars up to nRec confirm (no later bar is read).</summary>
        private static bool IsPivotBefore(float[] afValue, int nPivot, int nStrength, int nRec, bool bPeak)
        {
            return nPivot + nStrength <= nRec && IsPivot(afValue, nPivot, nStrength, bPeak);
        }
    }
}
