// Stand-in for the GXTrader (Transcend) FIX server and its gateway, which can't be had here. It
// listens on 127.0.0.1 and speaks the client's FIX dialect: "8=FIX.4.2" messages with length and
// checksum, the RSA key exchange by e-mail (35=C) after which both sides wrap their messages in
// AES ("8=SSL256", IV in tag 58, data after tag 9757), logon, heartbeats and test requests, the
// routes (Xa), accounts (Xb), position (Xc) and account (Xd) messages whose XML is in tag 213,
// and orders: new (D), cancel (F) and replace (G), answered with execution reports (8) and
// cancel rejects (9). The gateway port answers a logon with the server's address.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Xml.Linq;

namespace GXTraderServer
{
    public sealed class GXTraderServerStandIn : IDisposable
    {
        private readonly Book moBook;
        private readonly TcpListener moListener;
        private readonly TcpListener moGatewayListener;
        private readonly List<Session> mcolSessions = new List<Session>();
        private readonly RSACryptoServiceProvider moRSA = new RSACryptoServiceProvider(2048);
        private volatile bool mbStopping;

        /// <summary>
        /// Reads the settings file and listens on 127.0.0.1: the server on nPort, the gateway on
        /// nGatewayPort (0 for free ports).
        /// </summary>
        public GXTraderServerStandIn(string sSettingsFile, int nPort = 0, int nGatewayPort = 0)
        {
            moBook = new Book(new Settings(sSettingsFile));
            moListener = new TcpListener(IPAddress.Loopback, nPort);
            moListener.Start();
            moGatewayListener = new TcpListener(IPAddress.Loopback, nGatewayPort);
            moGatewayListener.Start();
            new Thread(() => Accept(moListener, false)) { IsBackground = true, Name = "GXT server" }.Start();
            new Thread(() => Accept(moGatewayListener, true)) { IsBackground = true, Name = "GXT gateway" }.Start();
        }

        public int Port { get { return ((IPEndPoint)moListener.LocalEndpoint).Port; } }

        public int GatewayPort { get { return ((IPEndPoint)moGatewayListener.LocalEndpoint).Port; } }

        /// <summary>Messages received, as "type user" lines, for the console and the tests.</summary>
        public readonly List<string> Received = new List<string>();

        /// <summary>The last sequence numbers of each user's session: next to send | next expected.</summary>
        public readonly Dictionary<string, string> SequenceNumbers = new Dictionary<string, string>();

        /// <summary>Ends every client connection at once, as a server that goes down would.</summary>
        public void DropConnections()
        {
            lock (mcolSessions)
            {
                foreach (Session oSession in mcolSessions) oSession.Drop();
            }
        }

        private void Accept(TcpListener oListener, bool bGateway)
        {
            while (!mbStopping)
            {
                TcpClient oClient;
                try { oClient = oListener.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                var oSession = new Session(this, oClient, bGateway);
                lock (mcolSessions) mcolSessions.Add(oSession);
                new Thread(oSession.Run) { IsBackground = true, Name = "GXT session" }.Start();
            }
        }

        private void Ended(Session oSession)
        {
            lock (mcolSessions) mcolSessions.Remove(oSession);
        }

        public void Dispose()
        {
            mbStopping = true;
            moListener.Stop();
            moGatewayListener.Stop();
            DropConnections();
        }

        public static void Main(string[] asArgs)
        {
            if (asArgs.Length < 1)
            {
                Console.WriteLine("GXTraderServer.exe <settings.ini> [port] [gateway port]");
                return;
            }
            int nPort = asArgs.Length > 1 ? int.Parse(asArgs[1]) : 0;
            int nGatewayPort = asArgs.Length > 2 ? int.Parse(asArgs[2]) : 0;
            using (var oServer = new GXTraderServerStandIn(asArgs[0], nPort, nGatewayPort))
            {
                Console.WriteLine("GXTrader server stand-in on 127.0.0.1:" + oServer.Port + ", gateway on 127.0.0.1:" + oServer.GatewayPort + ". Enter ends it.");
                if (Console.ReadLine() == null) Thread.Sleep(Timeout.Infinite);
            }
        }

        /// <summary>One client connection.</summary>
        private sealed class Session
        {
            private static readonly CultureInfo Invariant = CultureInfo.InvariantCulture;
            private const char SOH = '\u0001';

            private readonly GXTraderServerStandIn moServer;
            private readonly Book moBook;
            private readonly TcpClient moClient;
            private readonly NetworkStream moStream;
            private readonly bool mbGateway;
            private readonly object moSendLock = new object();
            private bool mbKeySent;
            private byte[] mabAESKey;
            private string msVersion = "FIX.4.2";
            private string msClientCompID = "";
            private string msUser = "";
            private bool mbLoggedIn;
            private int mnHeartBtInt = 30;
            private int mnSendSeq = 1;
            private int mnReadSeq = 1;
            private DateTime mdLastSent = DateTime.Now;

            public Session(GXTraderServerStandIn oServer, TcpClient oClient, bool bGateway)
            {
                moServer = oServer;
                moBook = oServer.moBook;
                moClient = oClient;
                moStream = oClient.GetStream();
                mbGateway = bGateway;
            }

            public void Drop()
            {
                try
                {
                    moClient.Client.LingerState = new LingerOption(true, 0);
                    moClient.Close();
                }
                catch (Exception) { }
            }

            public void Run()
            {
                try
                {
                    while (true)
                    {
                        if (moStream.DataAvailable)
                        {
                            Dictionary<string, string> colMsg = ReadMessage();
                            if (colMsg == null) break;
                            if (!Handle(colMsg)) break;
                        }
                        else if (moClient.Client.Poll(0, SelectMode.SelectRead) && moClient.Client.Available == 0)
                        {
                            break;      // the client closed the connection
                        }
                        else
                        {
                            if (mbLoggedIn && DateTime.Now >= mdLastSent.AddSeconds(mnHeartBtInt)) Send("0", "");
                            Thread.Sleep(10);
                        }
                    }
                }
                catch (Exception) { }
                finally
                {
                    if (msUser.Length > 0 && !mbGateway)
                    {
                        lock (moServer.SequenceNumbers) moServer.SequenceNumbers[msUser] = mnSendSeq + "|" + mnReadSeq;
                    }
                    try { moClient.Close(); } catch (Exception) { }
                    moServer.Ended(this);
                }
            }

            // --- Framing and encryption ---

            private byte[] ReadExactly(int nCount)
            {
                var abData = new byte[nCount];
                int nRead = 0;
                while (nRead < nCount)
                {
                    int n = moStream.Read(abData, nRead, nCount - nRead);
                    if (n <= 0) return null;
                    nRead += n;
                }
                return abData;
            }

            /// <summary>
            /// One message: "8=...", "9=length", then length bytes and the 7-byte checksum field.
            /// An SSL message is decrypted to the FIX message it wraps.
            /// </summary>
            private Dictionary<string, string> ReadMessage()
            {
                var oHead = new List<byte>();
                int nSeparators = 0;
                while (nSeparators < 2)
                {
                    int nByte = moStream.ReadByte();
                    if (nByte < 0) return null;
                    oHead.Add((byte)nByte);
                    if (nByte == 1) nSeparators++;
                }
                string sHead = Encoding.ASCII.GetString(oHead.ToArray());
                string[] asHead = sHead.Split(SOH);
                int nLength = int.Parse(asHead[1].Substring(2), Invariant);
                byte[] abBody = ReadExactly(nLength + 7);
                if (abBody == null) return null;

                byte[] abMessage;
                if (sHead.StartsWith("8=SSL"))
                {
                    string sBody = Encoding.ASCII.GetString(abBody);
                    int nIV = sBody.IndexOf(SOH + "58=", StringComparison.Ordinal) + 4;
                    int nData = sBody.IndexOf(SOH + "9757=", StringComparison.Ordinal) + 6;
                    byte[] abIV = Convert.FromBase64String(sBody.Substring(nIV, nData - 6 - nIV));
                    using (var oAES = NewAES())
                    using (var oDecryptor = oAES.CreateDecryptor(mabAESKey, abIV))
                    {
                        abMessage = oDecryptor.TransformFinalBlock(abBody, nData, nLength - 1 - nData);
                    }
                }
                else
                {
                    abMessage = oHead.Concat(abBody).ToArray();
                }

                string sMessage = Encoding.ASCII.GetString(abMessage);
                var colFields = new Dictionary<string, string>();
                foreach (string sField in sMessage.Split(SOH))
                {
                    int nEqual = sField.IndexOf('=');
                    if (nEqual > 0 && !colFields.ContainsKey(sField.Substring(0, nEqual))) colFields.Add(sField.Substring(0, nEqual), sField.Substring(nEqual + 1));
                }
                return colFields;
            }

            private static Aes NewAES()
            {
                var oAES = Aes.Create();
                oAES.KeySize = 256;
                oAES.Mode = CipherMode.CBC;
                oAES.Padding = PaddingMode.PKCS7;
                return oAES;
            }

            private void Send(string sType, string sBody, int nSeqOverride = 0)
            {
                lock (moSendLock)
                {
                    int nSeq = nSeqOverride > 0 ? nSeqOverride : mnSendSeq++;
                    string sData = "35=" + sType + SOH + "34=" + nSeq + SOH + "49=GXTSERVER" + SOH + "56=" + msClientCompID + SOH +
                                   "52=" + DateTime.UtcNow.ToString("yyyyMMdd-HH:mm:ss", Invariant) + SOH + sBody;
                    sData = "8=" + msVersion + SOH + "9=" + sData.Length + SOH + sData;
                    int nSum = Encoding.ASCII.GetBytes(sData).Sum(b => (int)b) % 256;
                    byte[] abMessage = Encoding.ASCII.GetBytes(sData + "10=" + nSum.ToString("000") + SOH);

                    if (mabAESKey != null)
                    {
                        using (var oAES = NewAES())
                        {
                            oAES.Key = mabAESKey;
                            oAES.GenerateIV();
                            byte[] abCipher;
                            using (var oEncryptor = oAES.CreateEncryptor()) abCipher = oEncryptor.TransformFinalBlock(abMessage, 0, abMessage.Length);
                            string sHeader = "35=C" + SOH + "58=" + Convert.ToBase64String(oAES.IV) + SOH + "9757=";
                            var oWrapped = new List<byte>(Encoding.ASCII.GetBytes("8=SSL256" + SOH + "9=" + (abCipher.Length + sHeader.Length + 1) + SOH + sHeader));
                            oWrapped.AddRange(abCipher);
                            oWrapped.AddRange(Encoding.ASCII.GetBytes(SOH + "10=000" + SOH));
                            abMessage = oWrapped.ToArray();
                        }
                    }
                    moStream.Write(abMessage, 0, abMessage.Length);
                    mdLastSent = DateTime.Now;
                }
            }

            private static string F(string sTag, object oValue)
            {
                return sTag + "=" + Convert.ToString(oValue, Invariant) + SOH;
            }

            private static string Get(Dictionary<string, string> colMsg, string sTag)
            {
                string sValue;
                return colMsg.TryGetValue(sTag, out sValue) ? sValue : "";
            }

            private void EMail(string sThreadID, string sSubject, string sData)
            {
                Send("C", F("164", sThreadID) + F("147", sSubject) + F("33", 1) + F("58", sData));
            }

            private void SendXml(string sType, XElement oXml)
            {
                string sXml = oXml.ToString(SaveOptions.DisableFormatting);
                Send(sType, F("212", sXml.Length) + F("213", sXml));
            }

            // --- Messages ---

            /// <summary>False when the session is over.</summary>
            private bool Handle(Dictionary<string, string> colMsg)
            {
                string sType = Get(colMsg, "35");
                msVersion = Get(colMsg, "8");
                msClientCompID = Get(colMsg, "49");
                if (sType == "A" && Get(colMsg, "141") == "Y") mnReadSeq = 1;
                int nSeq;
                if (int.TryParse(Get(colMsg, "34"), out nSeq) && Get(colMsg, "43") != "Y") mnReadSeq = nSeq + 1;
                lock (moServer.Received) moServer.Received.Add(sType + " " + Get(colMsg, "553"));

                switch (sType)
                {
                    case "0":
                    case "4":
                        return true;
                    case "1":
                        Send("0", F("112", Get(colMsg, "112")));
                        return true;
                    case "2":
                        // Nothing is sent again: a gap fill moves the client on to the next number.
                        Send("4", F("43", "Y") + F("123", "Y") + F("36", mnSendSeq), int.Parse(Get(colMsg, "7"), Invariant));
                        return true;
                    case "5":
                        // The session ends when the client, having logged out, closes the connection.
                        Send("5", "");
                        mbLoggedIn = false;
                        return true;
                    case "A":
                        Logon(colMsg);
                        return true;
                    case "C":
                        return ReceivedEMail(colMsg);
                }
                if (!mbLoggedIn)
                {
                    Send("3", F("45", Get(colMsg, "34")) + F("58", "Not logged in."));
                    return true;
                }
                lock (moBook.oLock)
                {
                    switch (sType)
                    {
                        case "D": NewOrder(colMsg); break;
                        case "F": CancelOrder(colMsg); break;
                        case "G": ReplaceOrder(colMsg); break;
                        default: Send("3", F("45", Get(colMsg, "34")) + F("58", "Unsupported message type " + sType + ".")); break;
                    }
                }
                return true;
            }

            private void Logon(Dictionary<string, string> colMsg)
            {
                string sReset = Get(colMsg, "141") == "Y" ? "Y" : "N";
                int nHeartBtInt;
                if (int.TryParse(Get(colMsg, "108"), out nHeartBtInt) && nHeartBtInt > 0) mnHeartBtInt = nHeartBtInt;
                if (sReset == "Y") mnSendSeq = 1;

                if (mbGateway)
                {
                    mbLoggedIn = true;
                    Send("A", F("98", 0) + F("108", mnHeartBtInt) + F("141", sReset) + F("9780", "Y") + F("9781", "127.0.0.1") +
                              F("9782", moServer.Port) + F("9783", "Y") + F("9784", "GXTrader server available."));
                    return;
                }

                string sUser = Get(colMsg, "553");
                string sPassword;
                if (mabAESKey == null)
                {
                    Send("3", F("45", Get(colMsg, "34")) + F("58", "Logon refused: the session is not encrypted."));
                    return;
                }
                if (!moBook.colUsers.TryGetValue(sUser, out sPassword) || sPassword != Get(colMsg, "554"))
                {
                    Send("3", F("45", Get(colMsg, "34")) + F("58", "Invalid user ID or password."));
                    return;
                }
                msUser = sUser;
                mbLoggedIn = true;
                Send("A", F("98", 0) + F("108", mnHeartBtInt) + F("141", sReset));
                lock (moBook.oLock)
                {
                    SendXml("Xa", new XElement("Routes", moBook.colRoutes.Select(r => new XElement("Route", new XAttribute("Name", r.Key), r.Value))));
                    List<string> colIDs;
                    if (!moBook.colUserAccounts.TryGetValue(sUser, out colIDs)) colIDs = new List<string>();
                    SendXml("Xb", new XElement("Accounts", colIDs.Select(s => moBook.AccountXml(moBook.colAccounts[s]))));
                }
                if (moBook.sWelcome.Length > 0) EMail("GXT-" + DateTime.Now.Ticks, "GXT Welcome", moBook.sWelcome);
            }

            private bool ReceivedEMail(Dictionary<string, string> colMsg)
            {
                string sThread = Get(colMsg, "164");
                string sSubject = Get(colMsg, "147");
                if (sSubject == "Encryption")
                {
                    mbKeySent = true;
                    EMail(sThread, "Re: Encryption", "RSA:" + Convert.ToBase64String(moServer.moRSA.ExportCspBlob(false)));
                }
                else if (sSubject == "EncryptionKey" && mbKeySent)
                {
                    string sKey = Get(colMsg, "58");
                    lock (moServer.moRSA) mabAESKey = moServer.moRSA.Decrypt(Convert.FromBase64String(sKey.Substring(sKey.IndexOf(':') + 1)), true);
                    EMail(sThread, "Re: EncryptionKey", "");
                }
                else if (sSubject.Equals("GXT easy to borrow list", StringComparison.OrdinalIgnoreCase) && mbLoggedIn)
                {
                    EMail(sThread, "Re: " + sSubject, moBook.sEasyToBorrow);
                }
                return true;
            }

            private Account UserAccount(string sAccount)
            {
                List<string> colIDs;
                if (moBook.colUserAccounts.TryGetValue(msUser, out colIDs) && colIDs.Contains(sAccount, StringComparer.OrdinalIgnoreCase)) return moBook.colAccounts[sAccount];
                return null;
            }

            private static string Direction(Dictionary<string, string> colMsg)
            {
                switch (Get(colMsg, "54"))
                {
                    case "1": return Get(colMsg, "77") == "C" ? "COVER" : "BUY";
                    case "2": return "SELL";
                    case "5": return "SHORT";
                    default: return "";
                }
            }

            private static double Price(Dictionary<string, string> colMsg, string sTag)
            {
                string sValue = Get(colMsg, sTag);
                return sValue.Length == 0 ? 0 : double.Parse(sValue, Invariant);
            }

            private void ExecutionReport(Order oOrder, char cExecType, string sOrigOrderID, Fill oFill)
            {
                Send("8", F("1", oOrder.sAccount) + F("37", oOrder.sServerID) + F("11", oOrder.sOrderID) +
                          (sOrigOrderID.Length > 0 ? F("41", sOrigOrderID) : "") + F("17", moBook.NextServerID()) + F("20", 0) +
                          F("150", cExecType) + F("39", oOrder.cStatus) + F("55", oOrder.sSymbol) + F("167", oOrder.sSecurityType) +
                          F("54", oOrder.IsBuy ? "1" : (oOrder.sDirection == "SHORT" ? "5" : "2")) + F("38", oOrder.nQuantity) +
                          F("14", oOrder.Filled) + F("151", oOrder.Remaining) + F("6", oOrder.AveragePrice.ToString("0.########", Invariant)) +
                          (oFill != null ? F("31", oFill.dPrice.ToString("0.########", Invariant)) + F("32", Math.Abs(oFill.nQuantity)) : "") +
                          F("60", DateTime.UtcNow.ToString("yyyyMMdd-HH:mm:ss.fff", Invariant)) +
                          (oOrder.sText.Length > 0 ? F("58", oOrder.sText) : ""));
            }

            /// <summary>The order's position and account as they are now.</summary>
            private void Updates(Order oOrder)
            {
                SendXml("Xc", moBook.PositionXml(oOrder.oPosition));
                SendXml("Xd", moBook.AccountXml(moBook.colAccounts[oOrder.sAccount]));
            }

            /// <summary>
            /// This runs only when an order is placed or replaced, and quotes never move, so an
            /// order that cannot fill then stays live until it is cancelled or replaced; nothing
            /// fills it later as prices change, as the real server would.
            /// </summary>
            private void TryFill(Order oOrder)
            {
                double? dPrice = moBook.FillPrice(oOrder);
                if (dPrice == null) return;
                Fill oFill = moBook.FillOrder(oOrder, dPrice.Value);
                ExecutionReport(oOrder, '2', "", oFill);
            }

            private void NewOrder(Dictionary<string, string> colMsg)
            {
                Account oAccount = UserAccount(Get(colMsg, "1"));
                var oOrder = new Order
                {
                    sOrderID = Get(colMsg, "11"),
                    sServerID = moBook.NextServerID(),
                    sAccount = Get(colMsg, "1"),
                    sSymbol = Get(colMsg, "55"),
                    sSecurityType = Get(colMsg, "167"),
                    sDirection = Direction(colMsg),
                    cOrderType = (Get(colMsg, "40") + "?")[0],
                    cTIF = (Get(colMsg, "59") + "0")[0],
                    nQuantity = int.Parse(Get(colMsg, "38"), Invariant),
                    dLimitPrice = Price(colMsg, "44"),
                    dStopPrice = Price(colMsg, "99"),
                    sUTCTransactionTime = Get(colMsg, "60"),
                    cStatus = '0'
                };
                if (oAccount == null || oOrder.sDirection.Length == 0 || oOrder.nQuantity <= 0)
                {
                    oOrder.cStatus = '8';
                    oOrder.sText = oAccount == null ? "Unknown account " + oOrder.sAccount + "." : "Invalid order.";
                    oOrder.oPosition = new Position { sHistoricalID = "" };
                    ExecutionReport(oOrder, '8', "", null);
                    return;
                }
                oOrder.oPosition = moBook.FindPosition(oAccount, oOrder.sSymbol, oOrder.sSecurityType);
                oOrder.oPosition.colOrders.Add(oOrder);
                ExecutionReport(oOrder, '0', "", null);
                TryFill(oOrder);
                Updates(oOrder);
            }

            private void CancelOrder(Dictionary<string, string> colMsg)
            {
                Account oAccount = UserAccount(Get(colMsg, "1"));
                Order oOrder = oAccount == null ? null : moBook.FindOrder(oAccount, Get(colMsg, "41"));
                if (oOrder == null || !oOrder.IsLive)
                {
                    Send("9", F("1", Get(colMsg, "1")) + F("11", Get(colMsg, "11")) + F("41", Get(colMsg, "41")) +
                              F("39", oOrder == null ? '8' : oOrder.cStatus) + F("434", 1) + F("58", oOrder == null ? "Unknown order." : "Too late to cancel."));
                    return;
                }
                oOrder.sOrderID = Get(colMsg, "11");
                oOrder.cStatus = '4';
                ExecutionReport(oOrder, '4', Get(colMsg, "41"), null);
                Updates(oOrder);
            }

            private void ReplaceOrder(Dictionary<string, string> colMsg)
            {
                Account oAccount = UserAccount(Get(colMsg, "1"));
                Order oOrder = oAccount == null ? null : moBook.FindOrder(oAccount, Get(colMsg, "41"));
                if (oOrder == null || !oOrder.IsLive)
                {
                    Send("9", F("1", Get(colMsg, "1")) + F("11", Get(colMsg, "11")) + F("41", Get(colMsg, "41")) +
                              F("39", oOrder == null ? '8' : oOrder.cStatus) + F("434", 2) + F("58", oOrder == null ? "Unknown order." : "Too late to replace."));
                    return;
                }
                oOrder.sOrderID = Get(colMsg, "11");
                oOrder.nQuantity = int.Parse(Get(colMsg, "38"), Invariant);
                oOrder.cOrderType = (Get(colMsg, "40") + "?")[0];
                oOrder.cTIF = (Get(colMsg, "59") + "0")[0];
                oOrder.dLimitPrice = Price(colMsg, "44");
                oOrder.dStopPrice = Price(colMsg, "99");
                ExecutionReport(oOrder, '5', Get(colMsg, "41"), null);
                TryFill(oOrder);
                Updates(oOrder);
            }
        }
    }
}
