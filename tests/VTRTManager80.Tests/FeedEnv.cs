/*
 * Builds the setting each RTManager test runs in and records what the manager reports. The
 * constructor writes the quotes file and either starts FeedServer on it or only picks an unused
 * port. It points XDG_DATA_DIRS at a temp folder holding DALRIZA.INI with that port, creates
 * Symbols.mdb and installs it in the static goGlobals. Last, it starts an STA thread that makes a
 * control and the RTManager and then runs a message loop. Tests poll EventRecorder through WaitFor
 * while events arrive under a lock, and Dispose tears down the manager, loop, server, database and
 * variable.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using NanexxServers;
using VTBase80;

namespace VTRTManager80.Tests
{
    /// <summary>
    /// The feed's servers (the stand-in, in-process on a free 127.0.0.1 port) playing a quotes file
    /// from 5 Nov 2025 09:30 on, DALRIZA.INI naming them in the machine's shared data folder (a temp
    /// folder here), the symbols database with the ES commodity, and an RTManager made on a UI thread
    /// of its own with a subscriber that records its events.
    /// </summary>
    internal sealed class FeedEnv : IDisposable
    {
        /// <summary>
        /// Feed playback begins here: Quotes writes live ticks at START plus whole seconds and
        /// history before START.Date.
        /// </summary>
        public static readonly DateTime START = new DateTime(2025, 11, 5, 9, 30, 0);
        /// <summary>
        /// A new folder per FeedEnv, so repeated runs do not share quotes, INI or database files.
        /// </summary>
        public readonly string Dir = Path.Combine(Path.GetTempPath(), "VTRTManager80.Tests", Guid.NewGuid().ToString("N"));
        public readonly EventRecorder Events = new EventRecorder();
        public RTManager Manager;
        public FeedServer Server;
        /// <summary>
        /// Read once at construction so Dispose can put back whatever value, possibly null, the
        /// process had.
        /// </summary>
        readonly string msOldXdg = Environment.GetEnvironmentVariable("XDG_DATA_DIRS");
        readonly Thread moUiThread;
        /// <summary>
        /// Created on the UI thread; Dispose calls Invoke on it to end that thread's message loop.
        /// </summary>
        Control moUi;

        /// <param name="bServerUp">False: DALRIZA.INI names a port nobody listens on.</param>
        public FeedEnv(bool bServerUp)
        {
            Directory.CreateDirectory(Dir);
            string sQuotes = Path.Combine(Dir, "quotes.csv");
            File.WriteAllText(sQuotes, Quotes());
            int nPort;
            // With the server down, binding a listener to port 0 lets the OS pick a free loopback
            // port, and stopping it at once leaves the INI naming a port nobody listens on.
            if (bServerUp)
            {
                // Plays sQuotes from START at one tick every 25 ms; Start(0) leaves the port to
                // the server and Port reads back the one it got.
                Server = new FeedServer(sQuotes, START, 25);
                Server.Start(0);
                nPort = Server.Port;
            }
            else
            {
                var oListener = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
                oListener.Start();
                nPort = ((System.Net.IPEndPoint)oListener.LocalEndpoint).Port;
                oListener.Stop();
            }
            // Set before the RTManager exists, so the manager finds DALRIZA.INI in Dir when it
            // looks for the shared data folder.
            Environment.SetEnvironmentVariable("XDG_DATA_DIRS", Dir);
            // SS1 and HS1 name the same port, so with the server down both streaming and history
            // fail, giving the two connection errors ServerDownGivesErrorsAndNoHistory expects.
            File.WriteAllText(Path.Combine(Dir, "DALRIZA.INI"), string.Format("[DalrizaRT]\r\nSS1=127.0.0.1:{0}\r\nHS1=127.0.0.1:{0}\r\n", nPort));

            DAO.Database oDB = VCheck.modGlobals.goDBEngine.CreateDatabase(Path.Combine(Dir, "Symbols.mdb"), ";LANGID=0x0409;CP=1252;COUNTRY=0");
            oDB.Execute("CREATE TABLE [Commodities] ([Commodity] TEXT(20), [LastTrading] TEXT(50), [RolloverRule] TEXT(50), [Months] TEXT(12), [CCMonths] TEXT(12), [FirstNotice] TEXT(50))");
            // One commodity row for ES with months HMUZ, last trading on the third Friday and
            // rollover on the second Thursday; the ES tests derive ESZ5 and the ESU5-to-ESZ5
            // switch from it.
            oDB.Execute("INSERT INTO [Commodities] VALUES ('ES', 'Third Friday', 'Second Thursday', 'HMUZ', '', '')");
            // goGlobals is static, so a new CGlobals replaces whatever a previous test left;
            // Dispose closes the database it holds.
            VTUtility80.modUtilityMain.goGlobals = new VTUtility80.CGlobals();
            VTUtility80.modUtilityMain.goGlobals.gdbSymbols = oDB;

            // Holds the constructor until the UI thread has built Manager and set UiThreadId, so
            // callers never see Manager null.
            var oReady = new ManualResetEvent(false);
            moUiThread = new Thread(() =>
            {
                moUi = new Control();
                // Creates the control on this thread so Invoke calls from other threads run here.
                moUi.CreateControl();
                Manager = new RTManager();
                // Set before oReady is signalled, so every event recorded afterwards can compare
                // its thread with it.
                Events.UiThreadId = Thread.CurrentThread.ManagedThreadId;
                oReady.Set();
                // A message loop without a form; it ends only through Application.ExitThread,
                // which Dispose invokes.
                Application.Run();
            });
            // STA as Windows Forms controls require; background so a loop that never ends does not
            // keep the test process alive.
            moUiThread.SetApartmentState(ApartmentState.STA);
            moUiThread.IsBackground = true;
            moUiThread.Start();
            oReady.WaitOne();
        }

        /// <summary>
        /// History before the start: IBM's trades of 4 Nov 09:30-09:31; ESU5 and ESZ5 one trade a
        /// weekday from 2 Sep (ESU5 until 19 Sep), at 6500 and 6600 plus the day of the year.
        /// From the start, one tick every 25 ms: IBM trades and quotes, ESZ5 trades, and one IBM
        /// trade at 150, far off the others.
        /// </summary>
        static string Quotes()
        {
            var sb = new StringBuilder();
            // Four IBM trades the day before, two per minute, which RTManagerTests expects as
            // minute bars closing at 101 and 99.
            sb.AppendLine("2025-11-04 09:30:10,IBM,T,100,100");
            sb.AppendLine("2025-11-04 09:30:40,IBM,T,101,200");
            sb.AppendLine("2025-11-04 09:31:05,IBM,T,102,300");
            sb.AppendLine("2025-11-04 09:31:50,IBM,T,99,400");
            // Daily history covers weekdays only and stops before START's date.
            for (DateTime d = new DateTime(2025, 9, 2); d < START.Date; d = d.AddDays(1))
            {
                if (d.DayOfWeek == DayOfWeek.Saturday || d.DayOfWeek == DayOfWeek.Sunday) continue;
                // ESU5 stops after its last trading day; e.g. day of year 253 gives ESU5 at 6753
                // and ESZ5 at 6853.
                if (d <= new DateTime(2025, 9, 19)) sb.AppendFormat("{0:yyyy-MM-dd} 10:00:00,ESU5,T,{1},1\n", d, 6500 + d.DayOfYear);
                sb.AppendFormat("{0:yyyy-MM-dd} 10:00:00,ESZ5,T,{1},1\n", d, 6600 + d.DayOfYear);
            }
            // 90 live ticks, one per feed second from START, kind chosen by i%3: i=0,3,...,87 are
            // IBM trades at 100 + i/100 (i=3 gives 100.03), i%3==1 IBM quotes with bid and ask 0.2
            // apart and sizes 5 and 7, i%3==2 ESZ5 trades at 6700 + i.
            for (int i = 0; i < 90; i++)
            {
                string sTime = START.AddSeconds(i).ToString("yyyy-MM-dd HH:mm:ss");
                // i=31 would have been a quote; 150 is about 50% above the nearby trades, so the
                // manager is expected to drop it as a bad tick.
                if (i == 31) sb.AppendFormat("{0},IBM,T,150,5\n", sTime);
                else if (i % 3 == 0) sb.AppendFormat(CultureInfo.InvariantCulture, "{0},IBM,T,{1},10\n", sTime, 100 + i * 0.01);
                else if (i % 3 == 1) sb.AppendFormat(CultureInfo.InvariantCulture, "{0},IBM,Q,{1},5,{2},7\n", sTime, 99.9 + i * 0.01, 100.1 + i * 0.01);
                else sb.AppendFormat("{0},ESZ5,T,{1},2\n", sTime, 6700 + i);
            }
            return sb.ToString();
        }

        /// <summary>
        /// Polls every 20 ms for up to 15 s; the timeout message lists every recorded event to show
        /// how far the feed got.
        /// </summary>
        public void WaitFor(Func<bool> delCondition, string sWhat)
        {
            DateTime dEnd = DateTime.Now.AddSeconds(15);
            while (!delCondition())
            {
                if (DateTime.Now > dEnd) throw new TimeoutException("Waited in vain for " + sWhat + ". Events: " + Events.Describe());
                Thread.Sleep(20);
            }
        }

        public void Dispose()
        {
            // The manager goes first, while the message loop and server are still running.
            if (Manager != null) Manager.DestroyObject();
            // Mono's message loop does not end on ExitThread without a form: the thread is a
            // background one and ends with the test run.
            moUi.Invoke(new MethodInvoker(Application.ExitThread));
            // Server is null when the FeedEnv was built with the server down.
            if (Server != null) Server.Stop();
            VTUtility80.modUtilityMain.goGlobals.gdbSymbols.Close();
            // Passing back a null value removes the variable again if it was unset before.
            Environment.SetEnvironmentVariable("XDG_DATA_DIRS", msOldXdg);
        }
    }

    /// <summary>
    /// RTManager's subscriber: keeps every event it is given, with whether it came on the UI thread.
    /// </summary>
    internal sealed class EventRecorder : IRTManagerEvents
    {
        /// <summary>
        /// One recorded callback: Fields holds field changes, Dates and Close the records of a data
        /// change, and Code the error code where the callback has one.
        /// </summary>
        public sealed class Ev
        {
            public string Kind;
            public int Handle;
            public enuErrorCode Code;
            public bool OnUiThread;
            public Dictionary<enuField, object> Fields = new Dictionary<enuField, object>();
            public DateTime[] Dates;
            public float[] Close;
        }

        /// <summary>
        /// Written by FeedEnv on the UI thread before the manager exists, and read by every Add.
        /// </summary>
        public int UiThreadId;
        /// <summary>
        /// Written on the callback thread and read on the test thread, so each access locks it.
        /// </summary>
        readonly List<Ev> mlist = new List<Ev>();

        public List<Ev> All
        {
            // Returns a copy taken under the lock, so callers can enumerate while new events
            // arrive.
            get { lock (mlist) return mlist.ToList(); }
        }

        public IEnumerable<Ev> Of(string sKind, int nHandle = 0)
        {
            // nHandle 0 matches every handle; events with no symbol are recorded under handle 0,
            // so Of("Connect") finds them.
            return All.Where(e => e.Kind == sKind && (nHandle == 0 || e.Handle == nHandle));
        }

        public string Describe()
        {
            // Used in WaitFor's timeout message to show what came before the wait gave up.
            return string.Join(", ", All.Select(e => e.Kind + "(" + e.Handle + "," + e.Code + ")"));
        }

        Ev Add(string sKind, int nHandle, enuErrorCode nCode = enuErrorCode.enuSuccess)
        {
            // OnUiThread lets tests check that RTManager raises events on the thread it was made
            // on.
            var e = new Ev { Kind = sKind, Handle = nHandle, Code = nCode, OnUiThread = Thread.CurrentThread.ManagedThreadId == UiThreadId };
            lock (mlist) mlist.Add(e);
            return e;
        }

        public void OnLogon(enuErrorCode nErrCode) { Add("Logon", 0, nErrCode); }
        public void OnDisconnect(enuErrorCode nErrCode) { Add("Disconnect", 0, nErrCode); }
        public void OnConnect() { Add("Connect", 0); }
        public void OnSymbolError(int lSymbolHandle, enuErrorCode nErrCode) { Add("SymbolError", lSymbolHandle, nErrCode); }
        /// <summary>
        /// Only the arrival is kept; the message text is dropped.
        /// </summary>
        public void OnStatusMessage(string sMessage) { Add("Status", 0); }
        public void OnUserMessage(string sMessage) { Add("User", 0); }
        public void OnError(enuErrorCode nErrCode, string sErrDesc, string sSource) { Add("Error", 0, nErrCode); }
        public void OnTimeSinceLastUpdate(int nNumSeconds) { Add("TimeSinceLastUpdate", 0); }
        public void OnServerCorrection(string sCountry, string sExchange, enuSymbolType nSymbolType, string sSymbol, enuPeriodicity nPeriodicity, short nCompression) { Add("Correction", 0); }

        public void OnDataChange(int lSymbolHandle, enuPeriodicity nPeriodicity, short nCompression, int nNumRecs, DateTime[] adDateTime, float[] afOpen, float[] afHigh, float[] afLow, float[] afClose, float[] afVolume, float[] afOpenInt, bool bEndOfData, bool bCorrection)
        {
            Ev e = new Ev { Kind = "Data", Handle = lSymbolHandle, OnUiThread = Thread.CurrentThread.ManagedThreadId == UiThreadId };
            // The arrays may be longer than nNumRecs; only the first nNumRecs entries are records.
            e.Dates = adDateTime.Take(nNumRecs).ToArray();
            e.Close = afClose.Take(nNumRecs).ToArray();
            lock (mlist) mlist.Add(e);
        }

        public void OnFieldChange(int lSymbolHandle, short nNumFields, enuField[] anFields, object[] avValues, bool bCorrection)
        {
            Ev e = Add("Fields", lSymbolHandle);
            // Only the first nNumFields pairs count; a field repeated within one change keeps its
            // last value.
            for (int i = 0; i < nNumFields; i++) e.Fields[anFields[i]] = avValues[i];
        }

        /// <summary>
        /// Each change of the merged event counts as one Fields event.
        /// </summary>
        public void OnMultiFieldChange(int lSymbolHandle, int nNumFieldChanges, t_RTFieldChange[] atFieldChanges)
        {
            for (int n = 0; n < nNumFieldChanges; n++)
            {
                OnFieldChange(lSymbolHandle, atFieldChanges[n].nNumFields, atFieldChanges[n].anFields, atFieldChanges[n].aoValues, atFieldChanges[n].bCorrection);
            }
        }
    }
}
