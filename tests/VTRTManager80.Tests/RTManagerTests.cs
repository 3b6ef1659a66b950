/*
 * Runs RTManager end to end against FeedEnv's servers: each test creates the adapter by ProgId,
 * subscribes the recorder, calls Initialize and then asserts on recorded events and call results.
 * The first test follows IBM from live trades and quotes through minute history to CloseSymbol,
 * Terminate and a second Initialize. The second checks continuous ES against ESZ5 and the rollover
 * join in daily history. The third runs against a port with no server.
 */
using System;
using System.Linq;
using System.Threading;
using VTBase80;
using Xunit;

namespace VTRTManager80.Tests
{
    /// <summary>
    /// RTManager with the feed adapter VTNaneXX80.RTNanexx (found by its ProgId) against the feed's
    /// stand-in servers.
    /// </summary>
    public class RTManagerTests
    {
        /// <summary>
        /// Passed to CreateObject, which finds the feed adapter by this ProgId.
        /// </summary>
        const string FEED = "VTNaneXX80.RTNanexx";

        [Fact]
        public void ConnectSubscribeTradesQuotesHistoryUnsubscribeDisconnect()
        {
            using (var oEnv = new FeedEnv(true))
            {
                RTManager m = oEnv.Manager;
                m.CreateObject("", FEED);
                // Subscribed before Initialize so the Logon and Connect events are recorded.
                m.EventsSubscribe(oEnv.Events);
                m.Initialize("", "trader", "secret", 5);
                // Opened before the connection is up: the interest follows once it is.
                int h = m.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);
                Assert.NotEqual(0, h);

                // The file holds 30 IBM trades; 12 show that streaming works without waiting for
                // the whole playback.
                oEnv.WaitFor(() => oEnv.Events.Of("Fields", h).Count(e => e.Fields.ContainsKey(enuField.enuFieldTradeTime)) >= 12
                    && oEnv.Events.Of("Fields", h).Any(e => e.Fields.ContainsKey(enuField.enuFieldBid)), "IBM's trades and quotes");
                // One Initialize gives exactly one successful logon and one connection.
                Assert.Equal(enuErrorCode.enuSuccess, oEnv.Events.Of("Logon").Single().Code);
                Assert.Single(oEnv.Events.Of("Connect"));
                Assert.True(m.Connected(enuService.enuServiceAll));
                // Every event reached the subscriber on the manager's UI thread.
                Assert.All(oEnv.Events.All, e => Assert.True(e.OnUiThread));
                // Each trade as the file has it (100 plus a hundredth a second); the first of the day
                // opens the session.
                var aTrades = oEnv.Events.Of("Fields", h).Where(e => e.Fields.ContainsKey(enuField.enuFieldTradeTime)).ToList();
                Assert.Equal(aTrades[0].Fields[enuField.enuFieldLast], aTrades[0].Fields[enuField.enuFieldOpen]);
                // e.g. the trade stamped START plus 3 s must carry 100.03, to 6 decimals.
                Assert.All(aTrades, e => Assert.Equal(100 + ((DateTime)e.Fields[enuField.enuFieldTradeTime] - FeedEnv.START).TotalSeconds * 0.01,
                    (double)e.Fields[enuField.enuFieldLast], 6));
                // The trade at 150 is a bad tick (more than SSBadTickLevel, 6%, off) and never comes.
                Assert.DoesNotContain(aTrades, e => (double)e.Fields[enuField.enuFieldLast] > 101);
                // The first quote, e.g. i=1 in the file: bid 99.91, ask 100.11, ask size 7.
                var oQuote = oEnv.Events.Of("Fields", h).First(e => e.Fields.ContainsKey(enuField.enuFieldBid));
                Assert.Equal(0.2, (double)oQuote.Fields[enuField.enuFieldAsk] - (double)oQuote.Fields[enuField.enuFieldBid], 6);
                Assert.Equal(7.0, (double)oQuote.Fields[enuField.enuFieldAskSize]);

                // Minute bars of the day before, up to the end date asked for.
                m.UseRequestEndDate = true;
                // One day's range up to 23:59 in 1-minute bars; UseRequestEndDate makes the end
                // date bound the request.
                Assert.True(m.RequestData(h, new DateTime(2025, 11, 4), new DateTime(2025, 11, 4, 23, 59, 0), 0, enuPeriodicity.enuPeriodMinutes, 1, 1, false));
                oEnv.WaitFor(() => oEnv.Events.Of("Data", h).Any(), "IBM's bars");
                var oBars = oEnv.Events.Of("Data", h).Single();
                // 09:30 holds trades at 100 and 101, 09:31 at 102 and 99, so the closes are 101
                // and 99.
                Assert.Equal(new[] { new DateTime(2025, 11, 4, 9, 30, 0), new DateTime(2025, 11, 4, 9, 31, 0) }, oBars.Dates);
                Assert.Equal(new[] { 101f, 99f }, oBars.Close);

                // Interest deleted: nothing more comes for the symbol.
                m.CloseSymbol(h);
                // The first pause lets events already under way arrive; the second, 400 ms, spans
                // about 16 feed ticks in which no new Fields event may appear.
                Thread.Sleep(300);
                int nCount = oEnv.Events.Of("Fields", h).Count();
                Thread.Sleep(400);
                Assert.Equal(nCount, oEnv.Events.Of("Fields", h).Count());

                m.Terminate();
                // After Terminate the quotes service reports not connected.
                Assert.False(m.Connected(enuService.enuServiceQuotes));

                // Initialized again without a new CreateObject: the feed's events still come.
                m.Initialize("", "trader", "secret", 5);
                // A second Connect shows the adapter and the subscription outlive Terminate.
                oEnv.WaitFor(() => oEnv.Events.Of("Connect").Count() == 2, "the second connection");
            }
        }

        [Fact]
        public void ContinuousContractTakesItsFrontContractsTradesAndJoinsItsChainsHistory()
        {
            using (var oEnv = new FeedEnv(true))
            {
                RTManager m = oEnv.Manager;
                m.CreateObject("", FEED);
                m.EventsSubscribe(oEnv.Events);
                m.Initialize("", "trader", "secret", 5);
                // Unlike the first test, symbols are opened only once the connection is up.
                oEnv.WaitFor(() => oEnv.Events.Of("Connect").Any(), "the connection");

                // On the server's date (5 Nov 2025) ES rolls to ESZ5 until the second Thursday of December.
                Assert.Equal("ESZ5", m.VendorSymbol("ES", "US", "CME", enuSymbolType.enuSymbolTypeCommodity));
                // The continuous ES and the contract ESZ5 get separate handles for the same vendor
                // symbol.
                int hES = m.OpenSymbol("ES", "US", "CME", enuSymbolType.enuSymbolTypeCommodity, false);
                int hZ5 = m.OpenSymbol("ESZ5", "US", "CME", enuSymbolType.enuSymbolTypeFuture, false);
                Assert.NotEqual(0, hES);
                Assert.NotEqual(hES, hZ5);
                // ESZ5 trades at 6700 + i for i=2,5,...,89, so every ES price falls between 6702
                // and 6789.
                oEnv.WaitFor(() => oEnv.Events.Of("Fields", hES).Count(e => e.Fields.ContainsKey(enuField.enuFieldTradeTime)) >= 3, "ES trades");
                var aES = oEnv.Events.Of("Fields", hES).Where(e => e.Fields.ContainsKey(enuField.enuFieldTradeTime)).Select(e => (double)e.Fields[enuField.enuFieldLast]).ToList();
                var aZ5 = oEnv.Events.Of("Fields", hZ5).Where(e => e.Fields.ContainsKey(enuField.enuFieldTradeTime)).Select(e => (double)e.Fields[enuField.enuFieldLast]).ToList();
                Assert.All(aES, f => Assert.InRange(f, 6700, 6800));
                // ES's trades equal the first of ESZ5's, in order; aZ5 may hold more, collected
                // later.
                Assert.Equal(aZ5.Take(aES.Count), aES);

                // Daily history: ESU5 until its rollover (11 Sep), then ESZ5.
                m.UseRequestEndDate = true;
                Assert.True(m.RequestData(hES, new DateTime(2025, 9, 2), new DateTime(2025, 11, 4, 23, 59, 0), 0, enuPeriodicity.enuPeriodDaily, 1, 1, false));
                oEnv.WaitFor(() => oEnv.Events.Of("Data", hES).Any(), "ES history");
                var oBars = oEnv.Events.Of("Data", hES).Single();
                // One bar per weekday in the range: 21, 23 and 2 in its three months give 46.
                Assert.Equal(46, oBars.Dates.Length);
                Assert.Equal(new DateTime(2025, 9, 2), oBars.Dates.First());
                Assert.Equal(new DateTime(2025, 11, 4), oBars.Dates.Last());
                // Day of year 253 is the last bar from ESU5 (6500 + 253); the next, day 254,
                // already comes from ESZ5 (6600 + 254).
                int n10 = Array.IndexOf(oBars.Dates, new DateTime(2025, 9, 10));
                Assert.Equal(6500f + 253, oBars.Close[n10]);
                Assert.Equal(6600f + 254, oBars.Close[n10 + 1]);
            }
        }

        [Fact]
        public void ServerDownGivesErrorsAndNoHistory()
        {
            // DALRIZA.INI names a port with no listener.
            using (var oEnv = new FeedEnv(false))
            {
                RTManager m = oEnv.Manager;
                m.CreateObject("", FEED);
                m.EventsSubscribe(oEnv.Events);
                m.Initialize("", "trader", "secret", 2);
                int h = m.OpenSymbol("IBM", "US", "NYSE", enuSymbolType.enuSymbolTypeStock, false);

                oEnv.WaitFor(() => oEnv.Events.Of("Logon").Any(), "the logon's answer");
                // The logon fails with ServerNotAvailable, and one error comes for the streaming
                // and then one for the history connection, in that order.
                Assert.Equal(enuErrorCode.enuErrorServerNotAvailable, oEnv.Events.Of("Logon").Single().Code);
                Assert.Equal(new[] { enuErrorCode.enuErrorStreamingServerConnection, enuErrorCode.enuErrorHistoryServerConnection },
                    oEnv.Events.Of("Error").Select(e => e.Code).ToArray());
                Assert.False(m.Connected(enuService.enuServiceAll));
                // With the history server never reached, RequestData returns false.
                Assert.False(m.RequestData(h, new DateTime(2025, 11, 4), DateTime.Now, 0, enuPeriodicity.enuPeriodDaily, 1, 1, false));
            }
        }
    }
}
