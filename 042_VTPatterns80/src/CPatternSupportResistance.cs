using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Support and resistance breaks: a level that swing highs (resistance) or swing lows
    /// (support) of the lookback bars touched at least the least number of times, within the
    /// tolerance, and that a close now crosses. Breaking resistance is bullish, support bearish.
    /// </summary>
    [ProgId("VTPatterns80.CPatternSupportResistance")]
    public class CPatternSupportResistance : CPatternBase
    {
        private const int PIVOT_STRENGTH = 2;
        private static readonly string[] masCodes = { "R", "S" };

        public CPatternSupportResistance()
        {
            msName = "Support and Resistance";
            msShortName = "S/R";
            msUniqueID = "SupportResistance";
            //Parameter 0 = bars looked back for the level
            //Parameter 1 = least swings that touch the level
            //Parameter 2 = how near a swing must come to the level, in percent of it
            masParamName = new string[] { "Lookback Bars", "Min Touches", "Tolerance %" };
            mafParamValue = new float[] { 40f, 3f, 1f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 10f || mafParamValue[1] < 2f || mafParamValue[2] <= 0f)
            {
                sErrorDescription = "Lookback Bars must be at least 10, Min Touches at least 2 and Tolerance % above 0.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            switch (sCode)
            {
                case "R": return "Resistance Breakout";
                case "S": return "Support Breakdown";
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
                int nLookback = (int)mafParamValue[0];

                for (int nRec = Math.Max(nStartRec, nLookback + 1); nRec <= nEndRec; nRec++)
                {
                    int nFirstTouch = 0;
                    if (CrossesLevel(afHigh, afClose, nRec, true, ref nFirstTouch))
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nFirstTouch, nRec, "R", enuSignalSign.Bullish), new float[0], true);
                    }
                    else if (CrossesLevel(afLow, afClose, nRec, false, ref nFirstTouch))
                    {
                        AppendPattern(ref atResults, oDP, PatternData(nFirstTouch, nRec, "S", enuSignalSign.Bearish), new float[0], true);
                    }
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            return atResults ?? new TypePatternResult[0];
        }

        /// <summary>
        /// True when the close at nRec crosses (first time) the level at the extreme of the lookback
        /// bars that enough swings touched; nFirstTouch gets the earliest touching swing.
        /// </summary>
        private bool CrossesLevel(float[] afValue, float[] afClose, int nRec, bool bResistance, ref int nFirstTouch)
        {
            int nLookback = (int)mafParamValue[0];
            float fLevel = bResistance ? float.MinValue : float.MaxValue;
            for (int nBar = nRec - nLookback; nBar < nRec; nBar++)
            {
                fLevel = bResistance ? Math.Max(fLevel, afValue[nBar]) : Math.Min(fLevel, afValue[nBar]);
            }
            bool bCross = bResistance ? afClose[nRec] > fLevel && afClose[nRec - 1] <= fLevel
                                      : afClose[nRec] < fLevel && afClose[nRec - 1] >= fLevel;
            if (!bCross)
            {
                return false;
            }

            int nTouches = 0;
            float fTolerance = Math.Abs(fLevel) * mafParamValue[2] / 100f;
            for (int nBar = nRec - nLookback; nBar + PIVOT_STRENGTH < nRec; nBar++)
            {
                if (IsPivot(afValue, nBar, PIVOT_STRENGTH, bResistance) && Math.Abs(afValue[nBar] - fLevel) <= fTolerance)
                {
                    if (nTouches == 0)
                    {
                        nFirstTouch = nBar;
                    }
                    nTouches++;
                }
            }
            return nTouches >= mafParamValue[1];
        }
    }
}
