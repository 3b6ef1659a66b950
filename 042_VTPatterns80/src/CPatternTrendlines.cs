using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Trendline breaks: the line through the last two falling swing highs (a downtrend line) or
    /// rising swing lows (an uptrend line), and the first close beyond it. Breaking a downtrend
    /// line upward is bullish, an uptrend line downward bearish. Measurement 0 is the line's value
    /// at the first swing, measurement 1 at the break.
    /// </summary>
    [ProgId("VTPatterns80.CPatternTrendlines")]
    public class CPatternTrendlines : CPatternBase
    {
        private static readonly string[] masCodes = { "U", "D" };

        public CPatternTrendlines()
        {
            msName = "Trendlines";
            msShortName = "Trend";
            msUniqueID = "Trendlines";
            mnNumMeasurements = 2;
            //Parameter 0 = bars on each side that make a swing
            //Parameter 1 = least bars between the two swings
            masParamName = new string[] { "Pivot Strength", "Min Bars Between" };
            mafParamValue = new float[] { 3f, 5f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 1f || mafParamValue[1] < 1f)
            {
                sErrorDescription = "Pivot Strength and Min Bars Between must be at least 1.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "U": return "Downtrend Line Break";
                case "D": return "Uptrend Line Break";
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
                    float[] afLine;
                    int nFirst;
                    if ((afLine = BrokenLine(afHigh, afClose, nRec, true, out nFirst)) != null)
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nFirst, nRec, "U", enuSignalSign.Bullish), afLine, true);
                    }
                    else if ((afLine = BrokenLine(afLow, afClose, nRec, false, out nFirst)) != null)
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nFirst, nRec, "D", enuSignalSign.Bearish), afLine, true);
                    }
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }

        /// <summary>The broken line from its first swing to the break.</summary>
        public override void PlotSpecificPattern(CNSDPBase oDP, CIndicatorLibBase oIndicatorLib, CSystemPlotBase oPlot, TypePatternResult tResult, int nStartRec, int nEndRec)
        {
            int nDir = tResult.nDirection == enuSignalSign.Bullish ? 1 : 0;
            oPlot.PlotPriceLine(nStartRec, tResult.afMeasurements[0], nEndRec, tResult.afMeasurements[1], manLineColor[nDir], manLineStyle[nDir], manLineWidth[nDir]);
        }

        /// <summary>
        /// The line (values at its first swing and at nRec) that the close at nRec breaks for the
        /// first time, through the last two swings confirmed before nRec; null when there is none.
        /// </summary>
        private float[] BrokenLine(float[] afValue, float[] afClose, int nRec, bool bHighs, out int nFirst)
        {
            int nStrength = (int)mafParamValue[0];
            int nSecond = -1;
            nFirst = -1;
            for (int nPivot = nRec - 1 - nStrength; nPivot >= nStrength && nFirst < 0; nPivot--)
            {
                if (IsPivot(afValue, nPivot, nStrength, bHighs))
                {
                    if (nSecond < 0)
                    {
                        nSecond = nPivot;
                    }
                    else if (nSecond - nPivot >= mafParamValue[1])
                    {
                        nFirst = nPivot;
                    }
                }
            }
            if (nFirst < 0 || (bHighs ? afValue[nFirst] <= afValue[nSecond] : afValue[nFirst] >= afValue[nSecond]))
            {
                return null;
            }

            float fSlope = (afValue[nSecond] - afValue[nFirst]) / (nSecond - nFirst);
            for (int nBar = nSecond + 1; nBar <= nRec; nBar++)
            {
                float fLine = afValue[nFirst] + fSlope * (nBar - nFirst);
                bool bBeyond = bHighs ? afClose[nBar] > fLine : afClose[nBar] < fLine;
                if (bBeyond != (nBar == nRec))
                {
                    return null;
                }
            }
            return new float[] { afValue[nFirst], afValue[nFirst] + fSlope * (nRec - nFirst) };
        }
    }
}
