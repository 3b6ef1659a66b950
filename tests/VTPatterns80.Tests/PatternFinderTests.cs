/*
 * Checks each pattern finder on a series built so that one pattern ends at a known record. Each
 * test then looks for a result with that end record, key code and direction. Most tests also run a
 * series without the pattern and expect no such result. Series, Line and Path build the data, Find
 * searches every record, and Has matches a result by mapping its end date back to a record index.
 * The last test creates every finder from its ProgID string.
 */
using System;
using System.Linq;
using PatternSeries;
using VTBase80;
using VTPatterns80;
using Xunit;

namespace VTPatterns80.Tests
{
    /// <summary>Each version-2 finder on a series built to hold its pattern, and on one that doesn't.</summary>
    public class PatternFinderTests
    {
        private static CSeriesDP Series(params float[] afClose)
        {
            CSeriesDP oDP = new CSeriesDP();
            foreach (float fClose in afClose)
            {
                oDP.AddClose(fClose);
            }
            return oDP;
        }

        private static float[] Line(float fFrom, float fStep, int nCount)
        {
            // This is an arithmetic run; for example, Line(30, -1, 10) gives 30, 29, ... 21.
            return Enumerable.Range(0, nCount).Select(n => fFrom + fStep * n).ToArray();
        }

        /// <summary>Closes through the points (bar, close), straight between them.</summary>
        private static CSeriesDP Path(params float[] afPoints)
        {
            CSeriesDP oDP = new CSeriesDP();
            // The points come as (bar, close) pairs; each pass joins one point to the next, and
            // the loop stops when no next pair is left.
            for (int nPoint = 0; nPoint + 3 < afPoints.Length; nPoint += 2)
            {
                // Only the first segment includes its start bar, because every later start bar was
                // already added as the end of the one before. Bar numbers therefore equal record
                // indexes, since the first point is bar 0.
                for (int nBar = (int)afPoints[nPoint] + (nPoint == 0 ? 0 : 1); nBar <= afPoints[nPoint + 2]; nBar++)
                {
                    // This is linear interpolation; for example, between (0, 110) and (5, 120),
                    // bar 1 gets 112.
                    oDP.AddClose(afPoints[nPoint + 1] + (afPoints[nPoint + 3] - afPoints[nPoint + 1]) * (nBar - afPoints[nPoint]) / (afPoints[nPoint + 2] - afPoints[nPoint]));
                }
            }
            return oDP;
        }

        private static CPatternBase.TypePatternResult[] Find(CPatternBase oPattern, CSeriesDP oDP)
        {
            // The search covers records 0 to NumRec - 1 with empty indicators.
            return oPattern.FindPatterns(oDP, new CSeriesIndicators(), null, 0, oDP.NumRec - 1);
        }

        private static bool Has(CPatternBase.TypePatternResult[] atResults, CSeriesDP oDP, int nEndRec, string sCode, CPatternBase.enuSignalSign nDirection)
        {
            // The second "_" part of the key is the pattern code; for example, "+_B_0_0" gives
            // "B".
            return atResults.Any(t => oDP.FindRecordByDate(t.dEndDate) == nEndRec && t.sPatternKey.Split('_')[1] == sCode && t.nDirection == nDirection);
        }

        [Fact]
        public void CandleHammerAfterDeclineHangingManAfterRise()
        {
            CSeriesDP oDown = Series(Line(30f, -1f, 10));
            // The ten closes sit at records 0 to 9, so the added bar is record 10.
            oDown.AddBar(20.8f, 21.0f, 18.5f, 20.9f);
            CSeriesDP oUp = Series(Line(10f, 1f, 10));
            oUp.AddBar(19.8f, 20.0f, 17.5f, 19.9f);

            var atDown = Find(new CPatternCandle(), oDown);
            var atUp = Find(new CPatternCandle(), oUp);

            Assert.True(Has(atDown, oDown, 10, "H", CPatternBase.enuSignalSign.Bullish));
            Assert.Equal("Hammer", atDown.Last().sDescription);
            Assert.True(Has(atUp, oUp, 10, "G", CPatternBase.enuSignalSign.Bearish));
            Assert.DoesNotContain(atUp, t => t.sPatternKey.Split('_')[1] == "H");
        }
        [Fact]
        public void FibonacciFiftyPercentRetracementOfARise()
        {
            // The closes fall to 100 at record 7, rise to 150 at record 17, then fall to 130 at
            // record 22. Half of that rise puts the level at 125. The bar added as record 23
            // reaches 124.6 in oTouch but only 128 in oShort.
            float[] afCloses = { 110, 108.5f, 107, 105.5f, 104, 102.5f, 101, 100, 105, 110, 115, 120, 125, 130, 135, 140, 145, 150, 146, 142, 138, 134, 130 };
            CSeriesDP oTouch = Series(afCloses);
            oTouch.AddBar(130, 130.5f, 124.6f, 127);
            CSeriesDP oShort = Series(afCloses);
            oShort.AddBar(130, 130.5f, 128f, 129);

            var atTouch = Find(new CPatternFibonacci(), oTouch);

            Assert.True(Has(atTouch, oTouch, 23, "50", CPatternBase.enuSignalSign.Bullish));
            Assert.Equal(7, oTouch.FindRecordByDate(atTouch.Last().dStartDate));
            Assert.DoesNotContain(Find(new CPatternFibonacci(), oShort), t => oShort.FindRecordByDate(t.dEndDate) == 23);
        }

        [Fact]
        public void GapUpThenIslandTop()
        {
            CSeriesDP oDP = Series(Enumerable.Repeat(100f, 10).ToArray());
            // All four values of record 10 lie above the flat 100 of records 0 to 9.
            oDP.AddBar(102, 103, 101.5f, 102.5f);
            oDP.AddBar(102.5f, 103, 102, 102.8f);
            oDP.AddBar(102.8f, 103.2f, 102.2f, 102.4f);
            // All of record 13's values (99 to 100) lie below record 12's (102.2 to 103.2),
            // leaving records 10 to 12 apart.
            oDP.AddBar(99.5f, 100, 99, 99.5f);

            var atResults = Find(new CPatternGap(), oDP);

            Assert.Equal(2, atResults.Length);
            Assert.True(Has(atResults, oDP, 10, "U", CPatternBase.enuSignalSign.Bullish));
            Assert.True(Has(atResults, oDP, 13, "I", CPatternBase.enuSignalSign.Bearish));
            Assert.Empty(Find(new CPatternGap(), Series(Enumerable.Repeat(100f, 10).ToArray())));
        }

        [Fact]
        public void SaucerBottomOnARoundedCurveNotOnALine()
        {
            // The closes fall from 130 to 112 over records 0 to 9, then follow a parabola over
            // records 10 to 39. For t = 0, 15 and 29, the parabola gives 111.25, 100 and 109.8.
            // The expected saucer spans 29 records.
            CSeriesDP oDP = Series(Line(130f, -2f, 10).Concat(Enumerable.Range(0, 30).Select(t => 111.25f + 0.05f * ((t - 15) * (t - 15) - 225))).ToArray());

            var atResults = Find(new CPatternSaucer(), oDP);

            Assert.Contains(atResults, t => t.sPatternKey == "+_B_0_0" && oDP.FindRecordByDate(t.dEndDate) - oDP.FindRecordByDate(t.dStartDate) == 29);
            Assert.DoesNotContain(atResults, t => t.nDirection == CPatternBase.enuSignalSign.Bearish);
            Assert.Empty(Find(new CPatternSaucer(), Series(Line(150f, -1f, 50))));
        }

        [Fact]
        public void VolumeSpikesOnUpAndDownBars()
        {
            CSeriesDP oDP = Series(Line(100f, 0.1f, 25));
            // The 25 rising closes end at 102.4 on record 24; record 25 closes up at 103 and
            // record 26 down at 101, and record 27 gets half the third value.
            oDP.AddClose(103f, 0.2f, 3000);
            oDP.AddClose(101f, 0.2f, 3000);
            oDP.AddClose(102f, 0.2f, 1500);

            var atResults = Find(new CPatternVolume(), oDP);

            Assert.Equal(2, atResults.Length);
            Assert.True(Has(atResults, oDP, 25, "A", CPatternBase.enuSignalSign.Bullish));
            Assert.True(Has(atResults, oDP, 26, "D", CPatternBase.enuSignalSign.Bearish));
        }

        [Fact]
        public void ResistanceBrokenAfterThreeTouches()
        {
            float[] afCycle = { 100, 102, 104, 105, 104, 102, 100, 98, 96, 95, 96, 98 };
            // The cycle peaks at 105 on records 3, 15, 27 and 39. Records 48 to 50 then close at
            // 101, 104 and 107, and 107 is the first close above 105.
            CSeriesDP oDP = Series(Enumerable.Range(0, 48).Select(n => afCycle[n % 12]).Concat(new float[] { 101, 104, 107 }).ToArray());

            var atResults = Find(new CPatternSupportResistance(), oDP);

            Assert.True(Has(atResults, oDP, 50, "R", CPatternBase.enuSignalSign.Bullish));
            Assert.DoesNotContain(atResults, t => oDP.FindRecordByDate(t.dEndDate) < 50);
            Assert.Empty(Find(new CPatternSupportResistance(), Series(Line(100f, 1f, 60))));
        }

        [Fact]
        public void ConsolidationBrokenUpward()
        {
            // The closes rise from 80 to 96 on records 0 to 4 and alternate 100/101 on records 5
            // to 19. Record 20 then closes at 106, above the range.
            CSeriesDP oDP = Series(Line(80f, 4f, 5).Concat(Enumerable.Range(0, 15).Select(n => n % 2 == 0 ? 100f : 101f)).Concat(new float[] { 106 }).ToArray());

            var atResults = Find(new CPatternConsolidations(), oDP);

            Assert.True(Has(atResults, oDP, 20, "U", CPatternBase.enuSignalSign.Bullish));
            Assert.Equal(6, oDP.FindRecordByDate(atResults.Last().dStartDate));
            Assert.Empty(Find(new CPatternConsolidations(), Series(Line(100f, 1.5f, 40))));
        }

        [Fact]
        public void DowntrendLineBreakFoundAndDrawn()
        {
            CSeriesDP oBreak = Path(0, 110, 5, 120, 10, 105, 15, 112, 20, 98, 24, 100, 25, 103, 26, 106);
            // The two paths differ only in the last close at bar 26: 106 in oBreak, 102 in oBelow.
            // The drawn line's value of 103.4 at bar 26 lies between them.
            CSeriesDP oBelow = Path(0, 110, 5, 120, 10, 105, 15, 112, 20, 98, 24, 100, 25, 103, 26, 102);
            CPatternTrendlines oPattern = new CPatternTrendlines();
            CPlotRecorder oPlot = new CPlotRecorder();

            var atResults = Find(oPattern, oBreak);
            // The last result is drawn over bars 5 to 26; Single expects exactly one recorded plot
            // call.
            oPattern.PlotSpecificPattern(oBreak, null, oPlot, atResults.Last(), 5, 26);

            Assert.True(Has(atResults, oBreak, 26, "U", CPatternBase.enuSignalSign.Bullish));
            Assert.StartsWith("Line 5 120.2 26 103.4", oPlot.Calls.Single());
            Assert.DoesNotContain(Find(oPattern, oBelow), t => oBelow.FindRecordByDate(t.dEndDate) == 26);
        }

        [Fact]
        public void EveryFinderIsCreatedByItsProgId()
        {
            foreach (string sClass in new[] { "Candle", "Fibonacci", "Gap", "Saucer", "Volume", "SupportResistance", "Consolidations", "Trendlines" })
            {
                // Each finder is made from its ProgID string, then its type name and UniqueID are
                // checked against the short name.
                object oPattern = modCreateObject.CreateObject("VTPatterns80.CPattern" + sClass);
                Assert.Equal("CPattern" + sClass, oPattern.GetType().Name);
                Assert.Equal(sClass, ((CPatternBase)oPattern).UniqueID);
            }
        }
    }
}
