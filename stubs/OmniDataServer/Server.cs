// Stand-in for the OmniData gateway and distribution servers, which can't be had here. It listens
// on 127.0.0.1 and answers the data library's (025) requests from the files of its data folder:
//   accounts.txt                 user,password[,entitlement;entitlement...] (e.g. OmniScans:US:1)
//   admin.txt                    optional message at logon: id|title|text
//   <country>/<list>/*.txt|.zip  the daily data files (Q/C/S/D + yyyyMMdd) a data update sends
//   <country>/<list>/subscriptions.txt   name,market date,last updated (yyyy-MM-dd)
//   history/<symbol>.csv         date,open,high,low,close,volume
//   options/<symbol>.csv         option symbol,unit,bid,ask,open,high,low,last,prev close,volume,
//                                prev volume,open interest,iv,delta,gamma,theta,vega,date
//   optionable/<symbol>.csv      date,rate,call IV A..E,call IV avg,put IV A..E,put IV avg,
//                                call volume,put volume,call OI,put OI
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;

namespace OmniDataServer
{
    public sealed class Server
    {
        // The service's codes (the data library's enuNSError) and message types (enuDataCommand).
        private const byte ERR_NONE = 0, ERR_INVALID_USER = 7, ERR_INVALID_COOKIE = 8, ERR_NO_DATA = 20, ERR_BAD_REQUEST = 24;
        private const byte MSG_ERROR = 1, MSG_LOGIN = 2, MSG_LOGOUT = 3, MSG_HISTORY = 4, MSG_OPTION_CHAIN = 6,
            MSG_OPTIONABLE_HISTORY = 7, MSG_PING = 9, MSG_DATA_UPDATE = 10, MSG_SUBSCRIPTIONS_UPDATE = 11, MSG_FILE = 12, MSG_MESSAGE_SEEN = 13;
        // The cookie a client sends when its settings point it at a distribution server directly.
        private const int DIRECT_COOKIE = 987654321;

        // The program's TripleDES key and IV of the credentials it sends.
        private static readonly byte[] Key = Encoding.ASCII.GetBytes("VelmeVikBrokerageKey2008");
        private static readonly byte[] IV = Encoding.ASCII.GetBytes("VVBrkIV8");

        private readonly string msData;
        private TcpListener moGateway, moDistribution;
        private readonly HashSet<int> mcolCookies = new HashSet<int>();
        private readonly Random moRandom = new Random();
        private volatile bool mbStopping;

        public Server(string sDataFolder) { msData = sDataFolder; }

        public int GatewayPort => ((IPEndPoint)moGateway.LocalEndpoint).Port;
        public int DistributionPort => ((IPEndPoint)moDistribution.LocalEndpoint).Port;

        /// <summary>Listens on the ports (0 takes a free one).</summary>
        public void Start(int nGatewayPort, int nDistributionPort)
        {
            moGateway = new TcpListener(IPAddress.Loopback, nGatewayPort);
            moDistribution = new TcpListener(IPAddress.Loopback, nDistributionPort);
            moGateway.Start();
            moDistribution.Start();
            StartAccepting(moGateway, true);
            StartAccepting(moDistribution, false);
        }

        public void Stop()
        {
            mbStopping = true;
            moGateway?.Stop();
            moDistribution?.Stop();
        }

        private void StartAccepting(TcpListener oListener, bool bGateway)
        {
            new Thread(() =>
            {
                while (!mbStopping)
                {
                    TcpClient oClient;
                    try { oClient = oListener.AcceptTcpClient(); }
                    catch (SocketException) { return; }
                    catch (ObjectDisposedException) { return; }
                    new Thread(() => Serve(oClient, bGateway)) { IsBackground = true }.Start();
                }
            }) { IsBackground = true }.Start();
        }

        private void Serve(TcpClient oClient, bool bGateway)
        {
            using (oClient)
            {
                NetworkStream s = oClient.GetStream();
                try
                {
                    Message m;
                    while ((m = Message.Read(s)) != null)
                    {
                        if (m.Type == MSG_LOGOUT) return;
                        foreach (byte[] ab in (bGateway ? Gateway(m) : Distribution(m)))
                            s.Write(ab, 0, ab.Length);
                        s.Flush();
                    }
                }
                catch (IOException) { }
                catch (ObjectDisposedException) { }
            }
        }

        private static string Decrypt(byte[] ab)
        {
            if (ab == null || ab.Length == 0) return "";
            using (var oDES = new TripleDESCryptoServiceProvider())
            using (var d = oDES.CreateDecryptor(Key, IV))
                return Encoding.UTF8.GetString(d.TransformFinalBlock(ab, 0, ab.Length));
        }

        private static byte[][] One(Message m) => new[] { m.ToBytes() };

        private static byte[][] Error(byte nError, string sText) => One(new Message(MSG_ERROR).Set(1, nError).Set(2, sText));

        private string[] Lines(string sFile)
        {
            string sPath = Path.Combine(msData, sFile);
            return File.Exists(sPath) ? File.ReadAllLines(sPath).Where(l => l.Trim().Length > 0).ToArray() : new string[0];
        }

        #region Gateway

        private IEnumerable<byte[]> Gateway(Message m)
        {
            switch (m.Type)
            {
                case MSG_LOGIN:
                    return Login(Decrypt(m.Get(1) as byte[]), Decrypt(m.Get(2) as byte[]));
                case MSG_MESSAGE_SEEN:
                    File.AppendAllText(Path.Combine(msData, "admin.seen"), m.GetInt(1) + Environment.NewLine);
                    return new byte[0][];
                default:
                    return Error(ERR_BAD_REQUEST, "Unknown request");
            }
        }

        private IEnumerable<byte[]> Login(string sUser, string sPassword)
        {
            var oReply = new Message(MSG_LOGIN);
            string[] asAccount = Lines("accounts.txt").Select(l => l.Split(',')).FirstOrDefault(a => a.Length >= 2 && a[0].Trim() == sUser);
            if (asAccount == null || asAccount[1].Trim() != sPassword)
                return One(oReply.Set(20, ERR_INVALID_USER));

            int nCookie;
            lock (mcolCookies)
            {
                nCookie = moRandom.Next(1, int.MaxValue);
                mcolCookies.Add(nCookie);
            }
            string[] asAdmin = Lines("admin.txt").Select(l => l.Split('|')).FirstOrDefault(a => a.Length == 3);
            int nMessageId = asAdmin == null ? 0 : int.Parse(asAdmin[0]);
            bool bSeen = Lines("admin.seen").Contains(nMessageId.ToString());
            oReply.Set(20, ERR_NONE).Set(8, moRandom.Next()).Set(30, "127.0.0.1").Set(31, DistributionPort).Set(12, nCookie)
                .Set(50, asAccount.Length > 2 ? asAccount[2].Split(';').Select(e => e.Trim()).Where(e => e.Length > 0).ToArray() : new string[0])
                .Set(40, nMessageId).Set(41, asAdmin?[1] ?? "").Set(42, asAdmin?[2] ?? "")
                .Set(43, (byte)(asAdmin != null && !bSeen ? 1 : 0));
            return One(oReply);
        }

        #endregion

        #region Distribution

        private IEnumerable<byte[]> Distribution(Message m)
        {
            switch (m.Type)
            {
                case MSG_LOGIN:
                    bool bKnown;
                    lock (mcolCookies) bKnown = mcolCookies.Contains(m.GetInt(12)) || m.GetInt(12) == DIRECT_COOKIE;
                    return One(new Message(MSG_LOGIN).Set(20, bKnown ? ERR_NONE : ERR_INVALID_COOKIE).Set(8, moRandom.Next()));
                case MSG_PING:
                    return One(new Message(MSG_PING));
                case MSG_DATA_UPDATE:
                case MSG_SUBSCRIPTIONS_UPDATE:
                    return DataUpdate(m);
                case MSG_HISTORY:
                    return History(m);
                case MSG_OPTION_CHAIN:
                    return OptionChain(m);
                case MSG_OPTIONABLE_HISTORY:
                    return OptionableHistory(m);
                default:
                    return Error(ERR_NO_DATA, "Not available");
            }
        }

        private static string ListName(int nType)
        {
            switch (nType)
            {
                case 1: return "Stocks";
                case 3: return "Indexes";
                case 6: return "Futures";
                case 8: return "Funds";
                case 13: return "Optionables";
                case 14: return "OptionablesV2";
                default: return "Type" + nType;
            }
        }

        private static DateTime FileDate(string sFile)
        {
            string s = Path.GetFileNameWithoutExtension(sFile);
            DateTime.TryParseExact(s.Length > 1 ? s.Substring(1) : "", "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, out DateTime d);
            return d;
        }

        /// <summary>
        /// The data files dated after the client's last complete date (a data update) or those it
        /// asks for again, with the newest dates and the subscriptions; then the files themselves.
        /// </summary>
        private IEnumerable<byte[]> DataUpdate(Message m)
        {
            bool bData = m.Type == MSG_DATA_UPDATE;
            string sFolder = Path.Combine(msData, m.GetString(0), ListName(m.GetByte(1)));
            DateTime dComplete = m.GetDate(2);
            var asRequested = new HashSet<string>((m.Get(6) as string[]) ?? new string[0], StringComparer.OrdinalIgnoreCase);

            var asFiles = new List<string>();
            if (bData && Directory.Exists(sFolder))
                foreach (string sFile in Directory.GetFiles(sFolder).OrderBy(f => f))
                {
                    string sName = Path.GetFileName(sFile);
                    if (sName.Equals("subscriptions.txt", StringComparison.OrdinalIgnoreCase)) continue;
                    if (FileDate(sFile) > dComplete.Date || asRequested.Contains(sName)) asFiles.Add(sFile);
                }

            DateTime dNewComplete = dComplete, dNewUpdated = m.GetDate(3);
            foreach (string sFile in asFiles)
            {
                if (FileDate(sFile) > dNewComplete) dNewComplete = FileDate(sFile);
                if (File.GetLastWriteTime(sFile) > dNewUpdated) dNewUpdated = File.GetLastWriteTime(sFile);
            }

            string[][] asSubs = Lines(Path.Combine(m.GetString(0), ListName(m.GetByte(1)), "subscriptions.txt")).Select(l => l.Split(',')).Where(a => a.Length == 3).ToArray();
            var oReply = new Message(m.Type).Set(10, asFiles.Count).Set(2, dNewComplete).Set(3, dNewUpdated)
                .Set(13, m.GetDate(13)).Set(14, m.GetDate(14))
                .Set(20, (short)asSubs.Length)
                .Set(11, (int)asFiles.Sum(f => new FileInfo(f).Length));
            if (asSubs.Length > 0)
            {
                oReply.Set(21, asSubs.Select(a => a[0].Trim()).ToArray())
                    .Set(22, asSubs.Select(a => DateTime.Parse(a[1], CultureInfo.InvariantCulture)).ToArray())
                    .Set(23, asSubs.Select(a => DateTime.Parse(a[2], CultureInfo.InvariantCulture)).ToArray());
            }
            var colOut = new List<byte[]> { oReply.ToBytes() };
            foreach (string sFile in asFiles)
            {
                byte[] abContent = File.ReadAllBytes(sFile);
                colOut.Add(new Message(MSG_FILE).Set(1, Path.GetFileName(sFile))
                    .Set(2, (byte)(sFile.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) ? 1 : 0)).Set(3, abContent.Length).ToBytes());
                colOut.Add(abContent);
            }
            return colOut;
        }

        private static float F(string s) => float.Parse(s, CultureInfo.InvariantCulture);
        private static DateTime D(string s) => DateTime.Parse(s, CultureInfo.InvariantCulture);

        private IEnumerable<byte[]> History(Message m)
        {
            DateTime dStart = m.GetDate(6), dEnd = m.GetDate(7);
            string[][] aRows = Lines(Path.Combine("history", m.GetString(1) + ".csv")).Select(l => l.Split(','))
                .Where(a => D(a[0]) >= dStart.Date && D(a[0]) <= dEnd).ToArray();
            if (aRows.Length == 0) return Error(ERR_NO_DATA, m.GetString(1) + ": no history");
            return One(new Message(MSG_HISTORY).Set(5, (byte)(dStart <= new DateTime(1900, 1, 1) ? 1 : 0)).Set(8, (short)aRows.Length)
                .Set(9, aRows.Select(a => D(a[0])).ToArray())
                .Set(10, aRows.Select(a => F(a[1])).ToArray()).Set(11, aRows.Select(a => F(a[2])).ToArray())
                .Set(12, aRows.Select(a => F(a[3])).ToArray()).Set(13, aRows.Select(a => F(a[4])).ToArray())
                .Set(14, aRows.Select(a => F(a[5])).ToArray()));
        }

        private IEnumerable<byte[]> OptionChain(Message m)
        {
            string[][] aRows = Lines(Path.Combine("options", m.GetString(1) + ".csv")).Select(l => l.Split(',')).ToArray();
            if (aRows.Length == 0) return Error(ERR_NO_DATA, m.GetString(1) + ": no option chain");
            Func<int, float[]> col = n => aRows.Select(a => F(a[n])).ToArray();
            return One(new Message(MSG_OPTION_CHAIN).Set(5, m.GetDate(5)).Set(6, DateTime.Now).Set(7, aRows.Length)
                .Set(8, aRows.Select(a => a[0].Trim()).ToArray()).Set(10, aRows.Select(a => short.Parse(a[1])).ToArray())
                .Set(11, col(2)).Set(12, col(3)).Set(13, col(4)).Set(14, col(5)).Set(15, col(6)).Set(16, col(7))
                .Set(17, col(8)).Set(18, col(9)).Set(27, col(10)).Set(19, col(11)).Set(20, col(12)).Set(21, col(13))
                .Set(22, col(14)).Set(23, col(15)).Set(24, col(16)).Set(26, aRows.Select(a => D(a[17])).ToArray()));
        }

        private IEnumerable<byte[]> OptionableHistory(Message m)
        {
            DateTime dStart = m.GetDate(6), dEnd = m.GetDate(7);
            string[][] aRows = Lines(Path.Combine("optionable", m.GetString(1) + ".csv")).Select(l => l.Split(','))
                .Where(a => D(a[0]) >= dStart.Date && D(a[0]) <= dEnd).ToArray();
            if (aRows.Length == 0) return Error(ERR_NO_DATA, m.GetString(1) + ": no optionable history");
            Func<int, float[]> col = n => aRows.Select(a => a.Length > n ? F(a[n]) : 0f).ToArray();
            var oReply = new Message(MSG_OPTIONABLE_HISTORY).Set(5, (byte)(dStart <= new DateTime(1900, 1, 1) ? 1 : 0))
                .Set(8, aRows.Length).Set(9, aRows.Select(a => D(a[0])).ToArray()).Set(10, col(1));
            for (byte i = 0; i < 12; i++) oReply.Set((byte)(11 + i), col(2 + i));
            return One(oReply.Set(24, col(14)).Set(25, col(15)).Set(26, col(16)).Set(27, col(17)));
        }

        #endregion
    }

    public static class Program
    {
        /// <summary>OmniDataServer &lt;data folder&gt; [gateway port] [distribution port]</summary>
        public static int Main(string[] args)
        {
            if (args.Length < 1)
            {
                Console.Error.WriteLine("usage: OmniDataServer <data folder> [gateway port] [distribution port]");
                return 2;
            }
            var oServer = new Server(args[0]);
            oServer.Start(args.Length > 1 ? int.Parse(args[1]) : 0, args.Length > 2 ? int.Parse(args[2]) : 0);
            Console.WriteLine("OmniData gateway on 127.0.0.1:{0}, distribution on 127.0.0.1:{1}", oServer.GatewayPort, oServer.DistributionPort);
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
