/*
 * For each bar, it walks backward from the previous bar, growing a high-low range as long as its
 * width stays within the allowed percentage of the average close. If at least the least number of
 * bars fit and the current close lies strictly outside that range, it reports a breakout. The
 * reported span covers the range bars and the breakout bar.
 */
using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Consolidations: at least the least number of bars trading in a narrow range, then a close
    /// beyond it. A close above the range is a bullish breakout, below it a bearish one.
    /// </summary>
    [ProgId("VTPatterns80.CPatternConsolidations")]
    public class CPatternConsolidations : CPatternBase
    {
        /// <summary>
        /// Only the codes are kept here; descriptions come from the switch in
        /// PatternDescriptionFromCode.
        /// </summary>
        private static readonly string[] masCodes = { "U", "D" };

        public CPatternConsolidations()
        {
            msName = "Consolidations";
            msShortName = "Consol";
            msUniqueID = "Consolidations";
            //Parameter 0 = least bars in the range
            //Parameter 1 = widest range, in percent of its average close
            masParamName = new string[] { "Min Bars", "Max Range %" };
            // The defaults are at least 10 bars in a range no wider than 5% of its average close.
            mafParamValue = new float[] { 10f, 5f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 3f || mafParamValue[1] <= 0f)
            {
                sErrorDescription = "Min Bars must be at least 3 and Max Range % above 0.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "U": return "Upside Breakout";
                case "D": return "Downside Breakout";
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
                int nMinBars = (int)mafParamValue[0];

                // Starting at nMinBars ensures that at least nMinBars earlier bars exist for the
                // backward walk.
                for (int nRec = Math.Max(nStartRec, nMinBars); nRec <= nEndRec; nRec++)
                {
                    // Widen the range back from the bar before this one while it stays narrow.
                    float fTop = float.MinValue, fBottom = float.MaxValue, fSum = 0f;
                    int nBars = 0;
                    // The walk also stops at the start of the data or after mnNumBarsToRun bars,
                    // whichever comes first.
                    for (int nBar = nRec - 1; nBar >= 0 && nBars < mnNumBarsToRun; nBar--)
                    {
                        float fNewTop = Math.Max(fTop, afHigh[nBar]), fNewBottom = Math.Min(fBottom, afLow[nBar]);
                        // The candidate width is measured against the average close including the
                        // candidate bar. For example, a top of 105, a bottom of 100 and an average
                        // of 102 give about 4.9%, which fits within 5%.
                        if ((fNewTop - fNewBottom) / ((fSum + afClose[nBar]) / (nBars + 1)) * 100f > mafParamValue[1])
                        {
                            break;
                        }
                        fTop = fNewTop;
                        fBottom = fNewBottom;
                        fSum += afClose[nBar];
                        nBars++;
                    }
                    // Too few narrow bars before this one means there is no consolidation to break
                    // out of.
                    if (nBars < nMinBars)
                    {
                        continue;
                    }
                    // The comparison is strict, so a close exactly at the top or bottom is not a
                    // breakout.
                    if (afClose[nRec] > fTop)
                    {
                        // With 12 range bars, a breakout at bar 50 is reported as spanning bars 38
                        // to 50.
                        AppendPattern(ref atResults, oDP, PatternData(nRec - nBars, nRec, "U", enuSignalSign.Bullish), new float[0], true);
                    }
                    else if (afClose[nRec] < fBottom)
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nRec - nBars, nRec, "D", enuSignalSign.Bearish), new float[0], true);
                    }
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                // The error is logged, and any breakouts found before the exception are still
                // returned below.
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }
    }
}
