// Stand-in for the real-time feed's servers (the streaming and history servers that the feed adapter
// VTNaneXX80 reaches through [DalrizaRT] in DALRIZA.INI), which can't be had here. One listener on
// 127.0.0.1 serves both: it plays the ticks of a quotes file to the clients that set interest in
// their symbols, and answers history requests with bars built from the ticks already played.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace NanexxServers
{
    /// <summary>
    /// The quotes file holds one tick a line: "time,symbol,T,price,size" for a trade and
    /// "time,symbol,Q,bid,bidsize,ask,asksize" for a quote, time as yyyy-MM-dd HH:mm:ss[.fff];
    /// lines starting with # are skipped. Ticks before the start time count as played when the
    /// server starts (they are the history); the others are played one every interval while a client
    /// is logged on. The server's time is the time of the last tick played.
    ///
    /// The protocol is text lines. From the client: LOGON user password | SET symbol interest
    /// (1 trades, 2 quotes) | DEL id | HIST reqid symbol periodicity compression start end|- numrecs.
    /// From the server: LOGON OK time | SYM symbol id | SERR symbol text |
    /// STATS id time open high low last volume prevclose bid bidsize ask asksize |
    /// T id time price size volume | Q id time bid bidsize ask asksize |
    /// BAR reqid time open high low close volume | END reqid count | HERR reqid text.
    /// </summary>
    public sealed class FeedServer : IDisposable
    {
        public const int INTEREST_TRADES = 1;
        public const int INTEREST_QUOTES = 2;
        const string TIME_FORMAT = "yyyy-MM-ddTHH:mm:ss.fff";

        readonly List<Tick> mlistTicks;
        readonly Dictionary<string, int> mdicIds = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
        readonly List<SymbolState> mlistStates = new List<SymbolState>();
        readonly List<Client> mlistClients = new List<Client>();
        readonly object moLock = new object();
        readonly int mnIntervalMs;
        DateTime mdTime;
        int mnPlayed;
        TcpListener moListener;
        Thread moPlayThread;
        volatile bool mbStopping;

        public FeedServer(string sQuotesFile, DateTime dStart, int nIntervalMs)
        {
            mnIntervalMs = nIntervalMs;
            mlistTicks = ReadTicks(sQuotesFile);
            while (mnPlayed < mlistTicks.Count && mlistTicks[mnPlayed].Time < dStart)
            {
                Play(mlistTicks[mnPlayed++]);
            }
            mdTime = dStart > DateTime.MinValue || mlistTicks.Count == 0 ? dStart : mlistTicks[0].Time;
        }

        public int Port { get; private set; }

        /// <summary>
        /// Listens on 127.0.0.1 (port 0: a free one, then in Port).
        /// </summary>
        public void Start(int nPort)
        {
            moListener = new TcpListener(IPAddress.Loopback, nPort);
            moListener.Start();
            Port = ((IPEndPoint)moListener.LocalEndpoint).Port;
            moListener.BeginAcceptTcpClient(OnAccept, null);
            moPlayThread = new Thread(PlayLoop) { IsBackground = true, Name = "FeedServer play" };
            moPlayThread.Start();
        }

        public void Stop()
        {
            mbStopping = true;
            if (moListener != null) moListener.Stop();
            Client[] aoClients;
            lock (moLock) aoClients = mlistClients.ToArray();
            foreach (Client oClient in aoClients) oClient.Close();
            if (moPlayThread != null) moPlayThread.Join();
        }

        public void Dispose()
        {
            Stop();
        }

        /// <summary>
        /// NanexxServers quotesfile [port] [start yyyy-MM-ddTHH:mm:ss] [interval ms]
        /// </summary>
        public static int Main(string[] asArgs)
        {
            if (asArgs.Length == 0)
            {
                Console.Error.WriteLine("usage: NanexxServers quotesfile [port] [start yyyy-MM-ddTHH:mm:ss] [interval ms]");
                return 1;
            }
            int nPort = asArgs.Length > 1 ? int.Parse(asArgs[1], CultureInfo.InvariantCulture) : 0;
            DateTime dStart = asArgs.Length > 2 ? DateTime.Parse(asArgs[2], CultureInfo.InvariantCulture) : DateTime.MinValue;
            int nInterval = asArgs.Length > 3 ? int.Parse(asArgs[3], CultureInfo.InvariantCulture) : 500;
            FeedServer oServer = new FeedServer(asArgs[0], dStart, nInterval);
            oServer.Start(nPort);
            Console.WriteLine("Feed servers on 127.0.0.1:{0}", oServer.Port);
            Console.WriteLine("Press Enter to stop.");
            Console.ReadLine();
            oServer.Stop();
            return 0;
        }

        static List<Tick> ReadTicks(string sFile)
        {
            List<Tick> list = new List<Tick>();
            foreach (string sRaw in File.ReadAllLines(sFile))
            {
                string sLine = sRaw.Trim();
                if (sLine.Length == 0 || sLine.StartsWith("#")) continue;
                string[] a = sLine.Split(',');
                Tick t = new Tick();
                t.Time = DateTime.Parse(a[0], CultureInfo.InvariantCulture);
                t.Symbol = a[1].Trim().ToUpperInvariant();
                t.IsTrade = a[2].Trim().Equals("T", StringComparison.OrdinalIgnoreCase);
                if (t.IsTrade)
                {
                    t.Price = Num(a[3]);
                    t.Size = (int)Num(a[4]);
                }
                else
                {
                    t.Bid = Num(a[3]);
                    t.BidSize = (int)Num(a[4]);
                    t.Ask = Num(a[5]);
                    t.AskSize = (int)Num(a[6]);
                }
                list.Add(t);
            }
            // Stable by time, as the file gives them.
            return list.OrderBy(t => t.Time).ToList();
        }

        static double Num(string s)
        {
            return double.Parse(s.Trim(), CultureInfo.InvariantCulture);
        }

        static string Fmt(double f)
        {
            return f.ToString("R", CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// The tick becomes the server's present: the symbol's session figures follow it.
        /// </summary>
        void Play(Tick t)
        {
            int nId;
            if (!mdicIds.TryGetValue(t.Symbol, out nId))
            {
                nId = mlistStates.Count + 1;
                mdicIds.Add(t.Symbol, nId);
                mlistStates.Add(new SymbolState());
            }
            t.Id = nId;
            mlistStates[nId - 1].Apply(t);
            mdTime = t.Time;
        }

        void PlayLoop()
        {
            while (!mbStopping)
            {
                Thread.Sleep(mnIntervalMs);
                lock (moLock)
                {
                    if (mnPlayed >= mlistTicks.Count || !mlistClients.Any(c => c.LoggedOn)) continue;
                    Tick t = mlistTicks[mnPlayed++];
                    Play(t);
                    SymbolState st = mlistStates[t.Id - 1];
                    foreach (Client oClient in mlistClients)
                    {
                        int nInterest;
                        if (!oClient.Interests.TryGetValue(t.Id, out nInterest)) continue;
                        if (t.IsTrade && (nInterest & INTEREST_TRADES) != 0)
                        {
                            oClient.Send("T {0} {1} {2} {3} {4}", t.Id, t.Time.ToString(TIME_FORMAT, CultureInfo.InvariantCulture), Fmt(t.Price), t.Size, Fmt(st.Volume));
                        }
                        else if (!t.IsTrade && (nInterest & INTEREST_QUOTES) != 0)
                        {
                            oClient.Send("Q {0} {1} {2} {3} {4} {5}", t.Id, t.Time.ToString(TIME_FORMAT, CultureInfo.InvariantCulture), Fmt(t.Bid), t.BidSize, Fmt(t.Ask), t.AskSize);
                        }
                    }
                }
            }
        }

        void OnAccept(IAsyncResult ar)
        {
            TcpClient oTcp;
            try
            {
                oTcp = moListener.EndAcceptTcpClient(ar);
            }
            catch (Exception)
            {
                return; // the listener was stopped
            }
            if (mbStopping)
            {
                oTcp.Close();
                return;
            }
            Client oClient = new Client(oTcp);
            lock (moLock) mlistClients.Add(oClient);
            new Thread(() => Serve(oClient)) { IsBackground = true, Name = "FeedServer client" }.Start();
            moListener.BeginAcceptTcpClient(OnAccept, null);
        }

        void Serve(Client oClient)
        {
            try
            {
                string sLine;
                while ((sLine = oClient.Reader.ReadLine()) != null)
                {
                    string[] a = sLine.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                    if (a.Length == 0) continue;
                    lock (moLock)
                    {
                        Answer(oClient, a);
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (ObjectDisposedException)
            {
            }
            finally
            {
                lock (moLock) mlistClients.Remove(oClient);
                oClient.Close();
            }
        }

        void Answer(Client oClient, string[] a)
        {
            string sCommand = a[0].ToUpperInvariant();
            if (sCommand == "LOGON")
            {
                oClient.LoggedOn = true;
                oClient.Send("LOGON OK {0}", mdTime.ToString(TIME_FORMAT, CultureInfo.InvariantCulture));
                return;
            }
            if (!oClient.LoggedOn)
            {
                oClient.Send("ERR not logged on");
                return;
            }
            int nId;
            switch (sCommand)
            {
                case "SET":
                    if (!mdicIds.TryGetValue(a[1], out nId))
                    {
                        oClient.Send("SERR {0} unknown symbol", a[1]);
                        return;
                    }
                    oClient.Interests[nId] = int.Parse(a[2], CultureInfo.InvariantCulture);
                    oClient.Send("SYM {0} {1}", a[1], nId);
                    SymbolState st = mlistStates[nId - 1];
                    oClient.Send("STATS {0} {1} {2} {3} {4} {5} {6} {7} {8} {9} {10} {11}", nId, st.LastTime.ToString(TIME_FORMAT, CultureInfo.InvariantCulture),
                        Fmt(st.Open), Fmt(st.High), Fmt(st.Low), Fmt(st.Last), Fmt(st.Volume), Fmt(st.PrevClose), Fmt(st.Bid), st.BidSize, Fmt(st.Ask), st.AskSize);
                    break;
                case "DEL":
                    oClient.Interests.Remove(int.Parse(a[1], CultureInfo.InvariantCulture));
                    break;
                case "HIST":
                    SendHistory(oClient, a);
                    break;
                default:
                    oClient.Send("ERR unknown command {0}", sCommand);
                    break;
            }
        }

        /// <summary>
        /// Bars of the trades played so far between start and end (both included; "-": up to now),
        /// the last numrecs of them when numrecs is above 0. Periodicity as the program numbers it:
        /// 0 ticks, 1 minutes (compression: minutes a bar), 2 daily, 3 weekly, 4 monthly.
        /// </summary>
        void SendHistory(Client oClient, string[] a)
        {
            string sReq = a[1];
            int nId;
            if (!mdicIds.TryGetValue(a[2], out nId))
            {
                oClient.Send("HERR {0} unknown symbol {1}", sReq, a[2]);
                return;
            }
            int nPeriodicity = int.Parse(a[3], CultureInfo.InvariantCulture);
            int nCompression = Math.Max(1, int.Parse(a[4], CultureInfo.InvariantCulture));
            DateTime dStart = DateTime.Parse(a[5], CultureInfo.InvariantCulture);
            DateTime dEnd = a[6] == "-" ? DateTime.MaxValue : DateTime.Parse(a[6], CultureInfo.InvariantCulture);
            int nNumRecs = int.Parse(a[7], CultureInfo.InvariantCulture);
            if (nPeriodicity < 0 || nPeriodicity > 4 || (nPeriodicity > 1 && nCompression != 1))
            {
                oClient.Send("HERR {0} periodicity {1} compression {2} not served", sReq, nPeriodicity, nCompression);
                return;
            }

            List<Bar> listBars = new List<Bar>();
            for (int i = 0; i < mnPlayed; i++)
            {
                Tick t = mlistTicks[i];
                if (t.Id != nId || !t.IsTrade || t.Time < dStart || t.Time > dEnd) continue;
                DateTime dBar = BarTime(t.Time, nPeriodicity, nCompression);
                Bar b = listBars.Count > 0 ? listBars[listBars.Count - 1] : null;
                if (b == null || b.Time != dBar || nPeriodicity == 0)
                {
                    b = new Bar { Time = dBar, Open = t.Price, High = t.Price, Low = t.Price };
                    listBars.Add(b);
                }
                b.High = Math.Max(b.High, t.Price);
                b.Low = Math.Min(b.Low, t.Price);
                b.Close = t.Price;
                b.Volume += t.Size;
            }
            if (nNumRecs > 0 && listBars.Count > nNumRecs)
            {
                listBars.RemoveRange(0, listBars.Count - nNumRecs);
            }
            foreach (Bar b in listBars)
            {
                oClient.Send("BAR {0} {1} {2} {3} {4} {5} {6}", sReq, b.Time.ToString(TIME_FORMAT, CultureInfo.InvariantCulture), Fmt(b.Open), Fmt(b.High), Fmt(b.Low), Fmt(b.Close), Fmt(b.Volume));
            }
            oClient.Send("END {0} {1}", sReq, listBars.Count);
        }

        static DateTime BarTime(DateTime dTime, int nPeriodicity, int nCompression)
        {
            switch (nPeriodicity)
            {
                case 0: return dTime;
                case 1: return dTime.Date.AddMinutes(Math.Floor(dTime.TimeOfDay.TotalMinutes / nCompression) * nCompression);
                case 2: return dTime.Date;
                case 3: return dTime.Date.AddDays(-(((int)dTime.DayOfWeek + 6) % 7));
                default: return new DateTime(dTime.Year, dTime.Month, 1);
            }
        }

        sealed class Tick
        {
            public DateTime Time;
            public string Symbol;
            public int Id;
            public bool IsTrade;
            public double Price;
            public int Size;
            public double Bid;
            public int BidSize;
            public double Ask;
            public int AskSize;
        }

        sealed class Bar
        {
            public DateTime Time;
            public double Open, High, Low, Close, Volume;
        }

        /// <summary>
        /// A symbol's figures for its session (the day of its last trade).
        /// </summary>
        sealed class SymbolState
        {
            public DateTime LastTime;
            public double Open, High, Low, Last, Volume, PrevClose, Bid, Ask;
            public int BidSize, AskSize;

            public void Apply(Tick t)
            {
                if (t.IsTrade)
                {
                    if (t.Time.Date != LastTime.Date || Volume == 0)
                    {
                        if (Volume != 0) PrevClose = Last;
                        Open = High = Low = t.Price;
                        Volume = 0;
                    }
                    High = Math.Max(High, t.Price);
                    Low = Math.Min(Low, t.Price);
                    Last = t.Price;
                    Volume += t.Size;
                }
                else
                {
                    Bid = t.Bid;
                    BidSize = t.BidSize;
                    Ask = t.Ask;
                    AskSize = t.AskSize;
                }
                LastTime = t.Time;
            }
        }

        sealed class Client
        {
            readonly TcpClient moTcp;
            readonly StreamWriter moWriter;
            public readonly StreamReader Reader;
            public readonly Dictionary<int, int> Interests = new Dictionary<int, int>();
            public bool LoggedOn;

            public Client(TcpClient oTcp)
            {
                moTcp = oTcp;
                NetworkStream oStream = oTcp.GetStream();
                Reader = new StreamReader(oStream);
                moWriter = new StreamWriter(oStream) { AutoFlush = true, NewLine = "\n" };
            }

            public void Send(string sFormat, params object[] aoArgs)
            {
                try
                {
                    lock (moWriter) moWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, sFormat, aoArgs));
                }
                catch (IOException)
                {
                }
                catch (ObjectDisposedException)
                {
                }
            }

            public void Close()
            {
                try
                {
                    moTcp.Client.Shutdown(SocketShutdown.Both);
                }
                catch (Exception)
                {
                }
                moTcp.Close();
            }
        }
    }
}
