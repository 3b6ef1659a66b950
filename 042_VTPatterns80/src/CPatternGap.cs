using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Price gaps: a bar whose range lies wholly above (gap up, bullish) or below (gap down,
    /// bearish) the bar before it by at least the least gap. An island reversal is a group of bars
    /// cut off by a gap on each side: gapped up to and gapped down from is an island top
    /// (bearish), the mirror an island bottom (bullish).
    /// </summary>
    [ProgId("VTPatterns80.CPatternGap")]
    public class CPatternGap : CPatternBase
    {
        private static readonly string[] masCodes = { "U", "D", "I" };

        public CPatternGap()
        {
            msName = "Gaps";
            msShortName = "Gap";
            msUniqueID = "Gap";
            //Parameter 0 = least gap, in percent of the price it leaves
            //Parameter 1 = most bars an island may hold
            masParamName = new string[] { "Min Gap %", "Island Bars" };
            mafParamValue = new float[] { 0.5f, 5f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] <= 0f || mafParamValue[1] < 1f)
            {
                sErrorDescription = "Min Gap % must be above 0 and Island Bars at least 1.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "U": return "Gap Up";
                case "D": return "Gap Down";
                case "I": return "Island Reversal";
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
                float[] afHigh = oDP.ArrHigh(), afLow = oDP.ArrLow();
                int nIslandBars = (int)mafParamValue[1];

                for (int nRec = Math.Max(nStartRec, 1); nRec <= nEndRec; nRec++)
                {
                    int nGap = GapAt(afHigh, afLow, nRec);
                    if (nGap == 0)
                    {
                        continue;
                    }

                    // An island: an opposite gap not long before, every bar since beyond both gaps.
                    int nIsland = -1;
                    for (int nBack = nRec - 1; nBack >= Math.Max(1, nRec - nIslandBars) && nIsland < 0; nBack--)
                    {
                        if (GapAt(afHigh, afLow, nBack) == -nGap)
                        {
                            nIsland = nBack;
                        }
                    }
                    if (nIsland >= 0)
                    {
                        float fInsideLow = float.MaxValue, fInsideHigh = float.MinValue;
                        for (int nBar = nIsland; nBar < nRec; nBar++)
                        {
                            fInsideLow = Math.Min(fInsideLow, afLow[nBar]);
                            fInsideHigh = Math.Max(fInsideHigh, afHigh[nBar]);
                        }
                        bool bIsolated = nGap < 0 ? fInsideLow > Math.Max(afHigh[nIsland - 1], afHigh[nRec])
                                                  : fInsideHigh < Math.Min(afLow[nIsland - 1], afLow[nRec]);
                        if (bIsolated)
                        {
                            AppendPattern(ref atResults, oDP, PatternData(nIsland - 1, nRec, "I", nGap > 0 ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                            continue;
                        }
                    }
                    AppendPattern(ref atResults, oDP, PatternData(nRec - 1, nRec, nGap > 0 ? "U" : "D", nGap > 0 ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }

        /// <summary>1 for a gap up into bar nRec, -1 for a gap down, 0 for none.</summary>
        private int GapAt(float[] afHigh, float[] afLow, int nRec)
        {
            if (PatternGlobals.PercentChange(afHigh[nRec - 1], afLow[nRec]) >= mafParamValue[0])
            {
                return 1;
            }
            if (-PatternGlobals.PercentChange(afLow[nRec - 1], afHigh[nRec]) >= mafParamValue[0])
            {
                return -1;
            }
            return 0;
        }
    }
}
