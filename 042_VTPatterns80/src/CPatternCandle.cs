/*
 * Scans bars and sorts each into at most one of six candlestick patterns, checked from the longest
 * to the shortest. For each bar it derives body, range and shadows, plus the bodies of the two
 * bars before it. It reads the prior trend through PatternGlobals.Trend at the bar just before
 * each pattern's first bar. A match is appended as a result spanning every bar of the pattern. The
 * order of the code table ties each code to its description and to its signal direction.
 */
using System;
using System.Runtime.InteropServices;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Candlestick reversal patterns: hammer and hanging man (one bar), bullish and bearish
    /// engulfing (two bars), morning and evening star (three bars). Each must follow the trend it
    /// reverses, measured over the trend bars before the pattern.
    /// </summary>
    [ProgId("VTPatterns80.CPatternCandle")]
    public class CPatternCandle : CPatternBase
    {
        /// <summary>
        /// The order is fixed: masDescriptions is matched by index, FindPatterns picks codes by
        /// index, and an even index means bullish while an odd index means bearish.
        /// </summary>
        private static readonly string[] masCodes = { "H", "G", "E", "F", "M", "V" };
        private static readonly string[] masDescriptions = { "Hammer", "Hanging Man", "Bullish Engulfing", "Bearish Engulfing", "Morning Star", "Evening Star" };

        public CPatternCandle()
        {
            msName = "Candlesticks";
            msShortName = "Candle";
            msUniqueID = "Candle";
            //Parameter 0 = bars over which the prior trend is measured
            //Parameter 1 = largest body, in percent of the bar's range, that counts as small
            //Parameter 2 = least ratio of the long shadow to the body
            masParamName = new string[] { "Trend Bars", "Small Body %", "Shadow Ratio" };
            // The defaults are a 5-bar trend, a body of at most 30% of the range, and a long
            // shadow of at least twice the body.
            mafParamValue = new float[] { 5f, 30f, 2f };
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            if (mafParamValue[0] < 1f || mafParamValue[1] <= 0f || mafParamValue[1] >= 100f || mafParamValue[2] <= 0f)
            {
                sErrorDescription = "Trend Bars must be at least 1, Small Body % between 0 and 100 and Shadow Ratio above 0.";
                return false;
            }
            return true;
        }

        public override string PatternDescriptionFromCode(string sCode)
        {
            int nIndex = Array.IndexOf(masCodes, sCode);
            // An unknown code returns null; the lookup matches the string exactly.
            return nIndex < 0 ? null : masDescriptions[nIndex];
        }

        public override string[] GetAllPatternCodes()
        {
            // Hands back a copy, so callers cannot change the shared static table.
            return (string[])masCodes.Clone();
        }

        public override TypePatternResult[] FindPatterns(CNSDPBase oDP, CIndicatorLibBase oIndicatorLib, TypePatternResult[] atPrevResults, int nStartRec, int nEndRec)
        {
            string sNativeErrorInfo = string.Empty;
            TypePatternResult[] atResults = null;

            try
            {
                // Missing or empty data returns null here, not the empty array returned at the
                // end.
                if (oDP == null || oDP.NumRec == 0)
                {
                    return null;
                }
                float[] afOpen = oDP.ArrOpen(), afHigh = oDP.ArrHigh(), afLow = oDP.ArrLow(), afClose = oDP.ArrClose();
                int nTrendBars = (int)mafParamValue[0];
                // Small Body % becomes a fraction, so 30 becomes 0.3.
                float fSmallBody = mafParamValue[1] / 100f, fShadowRatio = mafParamValue[2];

                // Starting no earlier than nTrendBars + 3 keeps nRec - 3 at or above nTrendBars.
                // With the default of 5, the first bar examined is 8.
                for (int nRec = Math.Max(nStartRec, nTrendBars + 3); nRec <= nEndRec; nRec++)
                {
                    float fBody = Math.Abs(afClose[nRec] - afOpen[nRec]);
                    float fRange = afHigh[nRec] - afLow[nRec];
                    float fLowerShadow = Math.Min(afOpen[nRec], afClose[nRec]) - afLow[nRec];
                    float fUpperShadow = afHigh[nRec] - Math.Max(afOpen[nRec], afClose[nRec]);
                    int nCode = -1, nBars = 1;

                    // Three-bar stars first, then two-bar engulfing, then one-bar hammer shapes: the
                    // longer pattern names the bar when several fit.
                    float fFirstBody = Math.Abs(afClose[nRec - 2] - afOpen[nRec - 2]);
                    float fFirstRange = afHigh[nRec - 2] - afLow[nRec - 2];
                    float fMiddleBody = Math.Abs(afClose[nRec - 1] - afOpen[nRec - 1]);
                    float fMiddleRange = afHigh[nRec - 1] - afLow[nRec - 1];
                    float fFirstMid = (afOpen[nRec - 2] + afClose[nRec - 2]) / 2f;
                    // A zero-range first bar is never long; otherwise its body must be at least
                    // half its range.
                    bool bLongFirst = fFirstRange > 0f && fFirstBody >= 0.5f * fFirstRange;
                    // On a zero-range middle bar, only a zero body passes, because 0 <= 0.
                    bool bSmallMiddle = fMiddleBody <= fSmallBody * fMiddleRange;
                    // Each pattern's trend is taken at the bar before its first bar: nRec - 3 for
                    // stars, nRec - 2 for engulfing and nRec - 1 for hammers. A negative value is
                    // treated as a downtrend and a positive one as an uptrend.
                    int nTrend3 = PatternGlobals.Trend(afClose, nRec - 3, nTrendBars);
                    int nTrend2 = PatternGlobals.Trend(afClose, nRec - 2, nTrendBars);
                    int nTrend1 = PatternGlobals.Trend(afClose, nRec - 1, nTrendBars);

                    // A morning star needs a downtrend, a long bearish first bar, and a small
                    // middle bar wholly below the first close. The last bar must be bullish and
                    // close above the first body's midpoint. For example, a first bar opening at
                    // 100 and closing at 90 has a midpoint of 95, so a last close of 96 qualifies.
                    if (nTrend3 < 0 && bLongFirst && bSmallMiddle && afClose[nRec - 2] < afOpen[nRec - 2] &&
                        Math.Max(afOpen[nRec - 1], afClose[nRec - 1]) < afClose[nRec - 2] &&
                        afClose[nRec] > afOpen[nRec] && afClose[nRec] > fFirstMid)
                    {
                        nCode = 4;
                        nBars = 3;
                    }
                    else if (nTrend3 > 0 && bLongFirst && bSmallMiddle && afClose[nRec - 2] > afOpen[nRec - 2] &&
                             Math.Min(afOpen[nRec - 1], afClose[nRec - 1]) > afClose[nRec - 2] &&
                             afClose[nRec] < afOpen[nRec] && afClose[nRec] < fFirstMid)
                    {
                        nCode = 5;
                        nBars = 3;
                    }
                    else if (nTrend2 < 0 && afClose[nRec - 1] < afOpen[nRec - 1] && afClose[nRec] > afOpen[nRec] &&
                             afOpen[nRec] <= afClose[nRec - 1] && afClose[nRec] >= afOpen[nRec - 1] && fBody > fMiddleBody)
                    {
                        nCode = 2;
                        nBars = 2;
                    }
                    else if (nTrend2 > 0 && afClose[nRec - 1] > afOpen[nRec - 1] && afClose[nRec] < afOpen[nRec] &&
                             afOpen[nRec] >= afClose[nRec - 1] && afClose[nRec] <= afOpen[nRec - 1] && fBody > fMiddleBody)
                    {
                        nCode = 3;
                        nBars = 2;
                    }
                    else if (fRange > 0f && fBody <= fSmallBody * fRange && fLowerShadow >= fShadowRatio * Math.Max(fBody, 0.01f * fRange) && fUpperShadow <= Math.Max(fBody, 0.1f * fRange))
                    {
                        // The hammer shape: its meaning comes from the trend it ends.
                        if (nTrend1 < 0)
                        {
                            // A trend of exactly zero matches neither branch, so the bar keeps
                            // nCode -1 and adds nothing.
                            nCode = 0;
                        }
                        else if (nTrend1 > 0)
                        {
                            nCode = 1;
                        }
                    }

                    if (nCode >= 0)
                    {
                        // The result starts nBars - 1 bars back, so a star found at bar 10 covers
                        // bars 8 to 10.
                        AppendPattern(ref atResults, oDP, PatternData(nRec - nBars + 1, nRec, masCodes[nCode], nCode % 2 == 0 ? enuSignalSign.Bullish : enuSignalSign.Bearish), new float[0], true);
                    }
                }
            }
            catch (Exception ex) when (modOTError.FilterNativeException(IntPtr.Zero, ref sNativeErrorInfo))
            {
                // The error is logged, and any results found before the exception are still
                // returned below.
                PatternGlobals.LogFinderError(ex, sNativeErrorInfo);
            }
            // A scan with no matches returns an empty array, not null.
            return atResults ?? new TypePatternResult[0];
        }
    }
}
