using System;
using Microsoft.VisualBasic;
using VTBase80;

namespace VTPatterns80
{
    /// <summary>
    /// Measures the version-2 finders share: the trend before a pattern, candle parts, and the
    /// record range a scan may cover.
    /// </summary>
    public static class PatternGlobals
    {
        /// <summary>
        /// +1 when the close at nRec is above the close nBars earlier, -1 when below, 0 when equal
        /// or when there are too few bars.
        /// </summary>
        public static int Trend(float[] afClose, int nRec, int nBars)
        {
            if (nRec - nBars < 0 || nRec >= afClose.Length)
            {
                return 0;
            }
            return Math.Sign(afClose[nRec] - afClose[nRec - nBars]);
        }

        /// <summary>Percent change from fFrom to fTo; 0 when fFrom is not positive.</summary>
        public static float PercentChange(float fFrom, float fTo)
        {
            return fFrom > 0f ? (fTo - fFrom) / fFrom * 100f : 0f;
        }

        /// <summary>Logs an exception a finder caught, in the program's log.</summary>
        public static void LogFinderError(Exception ex, string sNativeErrorInfo)
        {
            modOTError.LogError(ex, Information.Err().Number, ex.Message, ex.StackTrace + Constants.vbCrLf + Constants.vbCrLf + "NATIVE EXCEPTION INFO/STACK:" + Constants.vbCrLf + sNativeErrorInfo, false);
        }
    }
}
