// Stand-in for the product's web service (the SOAP service behind VTWeb80's OTWebService proxy),
// which can't be had here. It listens on 127.0.0.1 and answers the calls CWebComm makes:
// - every licence, agreement, key and log-in call is refused (no, no keys, no registered items,
//   no log-in date), at once, so no check is ever passed by a timeout;
// - new message counts, data settings and data corrections come from the files of its data folder:
//     messages.txt     custnum,type,status,subject   (type 1 offers, 2 subscriptions,
//                                                     3 administrative, 4 education; status new|read)
//     corrections.txt  posted,country,exchange,symboltype,symbol,periodicity,compression
//                                                    (posted as yyyy-MM-ddTHH:mm:ss)
//     settings.txt     name=value
//   (lines starting with # are skipped);
// - reports (data feed, trade type, order execution, log-out, e-mail) are written to calls.log
//   in the data folder and acknowledged.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using System.Xml;
using System.Xml.Linq;

namespace OTWebServiceServer
{
    public sealed class OTWebServiceStandIn : IDisposable
    {
        private static readonly XNamespace SOAP = "http://schemas.xmlsoap.org/soap/envelope/";
        private readonly HttpListener moListener;
        private readonly Thread moThread;
        private readonly string msFolder;
        private readonly object moLogLock = new object();

        /// <summary>Serves on 127.0.0.1, on nPort or (0) a free port, from the files of sFolder.</summary>
        public OTWebServiceStandIn(string sFolder, int nPort = 0)
        {
            msFolder = sFolder;
            if (nPort == 0)
            {
                var oProbe = new TcpListener(IPAddress.Loopback, 0);
                oProbe.Start();
                nPort = ((IPEndPoint)oProbe.LocalEndpoint).Port;
                oProbe.Stop();
            }
            Port = nPort;
            moListener = new HttpListener();
            moListener.Prefixes.Add("http://127.0.0.1:" + nPort + "/");
            moListener.Start();
            moThread = new Thread(Serve) { IsBackground = true };
            moThread.Start();
        }

        public int Port { get; }

        /// <summary>The address to give the program (web.ini [WebService] URL).</summary>
        public string Url => "http://127.0.0.1:" + Port + "/OTWebService.asmx";

        private void Serve()
        {
            while (moListener.IsListening)
            {
                HttpListenerContext oContext;
                try { oContext = moListener.GetContext(); }
                catch (Exception ex) when (ex is HttpListenerException || ex is ObjectDisposedException || ex is InvalidOperationException) { return; }
                ThreadPool.QueueUserWorkItem(_ => Answer(oContext));
            }
        }

        private void Answer(HttpListenerContext oContext)
        {
            string sReply;
            int nStatus = 200;
            try
            {
                XDocument oRequest;
                using (var oReader = new StreamReader(oContext.Request.InputStream, Encoding.UTF8))
                    oRequest = XDocument.Load(oReader);
                XElement oCall = oRequest.Root.Element(SOAP + "Body").Elements().First();
                var oResponse = new XElement(oCall.Name.Namespace + (oCall.Name.LocalName + "Response"));
                Call(oCall, oResponse);
                sReply = Envelope(oResponse);
            }
            catch (Exception ex)
            {
                nStatus = 500;
                sReply = Envelope(new XElement(SOAP + "Fault",
                    new XElement("faultcode", "soap:Server"),
                    new XElement("faultstring", ex.Message)));
            }
            byte[] abReply = Encoding.UTF8.GetBytes(sReply);
            try
            {
                oContext.Response.StatusCode = nStatus;
                oContext.Response.ContentType = "text/xml; charset=utf-8";
                oContext.Response.ContentLength64 = abReply.Length;
                oContext.Response.OutputStream.Write(abReply, 0, abReply.Length);
                oContext.Response.Close();
            }
            catch (Exception ex) when (ex is HttpListenerException || ex is IOException || ex is ObjectDisposedException) { }
        }

        private static string Envelope(XElement oContent)
        {
            var oEnvelope = new XElement(SOAP + "Envelope", new XAttribute(XNamespace.Xmlns + "soap", SOAP), new XElement(SOAP + "Body", oContent));
            return "<?xml version=\"1.0\" encoding=\"utf-8\"?>" + oEnvelope.ToString(SaveOptions.DisableFormatting);
        }

        private void Call(XElement oCall, XElement oResponse)
        {
            XNamespace ns = oCall.Name.Namespace;
            string sMethod = oCall.Name.LocalName;
            Func<string, string> Arg = sName => (string)oCall.Element(ns + sName) ?? "";
            Func<string, int> Count = sName => oCall.Element(ns + sName)?.Elements().Count() ?? 0;
            Action<string, object> Put = (sName, oValue) => oResponse.Add(new XElement(ns + sName, Value(oValue)));
            Action<string, string, System.Collections.IEnumerable> PutArray = (sName, sItem, oItems) =>
                oResponse.Add(new XElement(ns + sName, oItems.Cast<object>().Select(o => new XElement(ns + sItem, Value(o)))));

            switch (sMethod)
            {
                // Licence, agreement and key checks: always no.
                case "CheckRegCodes":
                    Put("CheckRegCodesResult", false);
                    PutArray("abValid", "boolean", new bool[Count("asRegCodes")]);
                    break;
                case "CheckCDKeys":
                    Put("CheckCDKeysResult", false);
                    PutArray("abValid", "boolean", new bool[Count("asCDKeys")]);
                    break;
                case "DoSubscriptionCheck":
                case "HasBrokerageAgreement":
                case "HasOmniPilotAgreement":
                    Put(sMethod + "Result", false);
                    break;
                case "GetRegList":
                    Put("GetRegListResult", 0);
                    PutArray("anItemCodes", "int", new int[0]);
                    break;
                case "GetCustInfoEx":
                    Put("GetCustInfoExResult", false);
                    Put("nCustNum", 0);
                    Put("bGXTrader", false);
                    Put("sDalrizaPW", "");
                    Put("sName", "");
                    PutArray("asCDKeys", "string", new string[0]);
                    break;
                case "LoginUser":
                    Record(sMethod, Arg("sProvider"), Arg("sUserId"), Arg("sProduct"), "refused");
                    Put("LoginUserResult", DateTime.MinValue);
                    break;

                // From the data folder's files.
                case "NewMessageCount":
                    Put("NewMessageCountResult", Lines("messages.txt", 4).Count(a =>
                        a[0] == Arg("nCustNum") && a[1] == Arg("nMessageType") && a[2].Equals("new", StringComparison.OrdinalIgnoreCase)));
                    break;
                case "GetOmniDataSettings":
                    {
                        var aoSettings = Lines("settings.txt", 0).Select(a => string.Join(",", a)).Where(s => s.Contains("="))
                            .Select(s => new[] { s.Substring(0, s.IndexOf('=')).Trim(), s.Substring(s.IndexOf('=') + 1).Trim() }).ToList();
                        Put("GetOmniDataSettingsResult", aoSettings.Count);
                        PutArray("asItems", "string", aoSettings.Select(a => a[0]));
                        PutArray("asValues", "string", aoSettings.Select(a => a[1]));
                        break;
                    }
                case "GetOmniDataCorrections":
                    {
                        DateTime dSince = XmlConvert.ToDateTime(Arg("dSinceDate"), XmlDateTimeSerializationMode.Unspecified);
                        var aoNew = Lines("corrections.txt", 7)
                            .Select(a => new { dPosted = DateTime.ParseExact(a[0], "s", CultureInfo.InvariantCulture), a })
                            .Where(o => o.dPosted > dSince).OrderBy(o => o.dPosted).ToList();
                        Put("GetOmniDataCorrectionsResult", aoNew.Count);
                        Put("dMostRecentPostedDate", aoNew.Count > 0 ? aoNew.Last().dPosted : dSince);
                        PutArray("asCountry", "string", aoNew.Select(o => o.a[1]));
                        PutArray("asExchange", "string", aoNew.Select(o => o.a[2]));
                        PutArray("anSymbolType", "short", aoNew.Select(o => short.Parse(o.a[3])));
                        PutArray("asSymbol", "string", aoNew.Select(o => o.a[4]));
                        PutArray("anPeriodicity", "short", aoNew.Select(o => short.Parse(o.a[5])));
                        PutArray("anCompression", "short", aoNew.Select(o => short.Parse(o.a[6])));
                        break;
                    }

                // Reports: written to calls.log and acknowledged.
                case "SetDataFeed":
                    Record(sMethod, Arg("nCustNum"), Arg("sData1"), Arg("sData2"));
                    Put("SetDataFeedResult", true);
                    break;
                case "SetTradeType":
                    Record(sMethod, Arg("nCustNum"), Arg("bAutomatic"));
                    Put("SetTradeTypeResult", true);
                    break;
                case "SetOrderExecutionByProductEx":
                    Record(sMethod, Arg("dOrderDate"), Arg("nCustNum"), Arg("sBroker"), Arg("sProduct"), Arg("sAccount"));
                    Put("SetOrderExecutionByProductExResult", true);
                    break;
                case "SendEmail":
                    Record(sMethod, Arg("nCustNum"), Arg("sFrom"), Arg("sTo"), Arg("sSubject"), Arg("sBody"));
                    Put("SendEmailResult", true);
                    break;
                case "LogoutUser":
                    Record(sMethod, Arg("sProvider"), Arg("sUserId"), Arg("dLoginDate"), Arg("nNumSymbols"));
                    break;
                default:
                    throw new InvalidOperationException("Server did not recognize the call " + sMethod + ".");
            }
        }

        private static string Value(object oValue)
        {
            if (oValue is bool) return (bool)oValue ? "true" : "false";
            if (oValue is DateTime) return XmlConvert.ToString((DateTime)oValue, XmlDateTimeSerializationMode.Unspecified);
            return Convert.ToString(oValue, CultureInfo.InvariantCulture);
        }

        /// <summary>The comma-separated lines of a data file (at least nFields fields each).</summary>
        private IEnumerable<string[]> Lines(string sFile, int nFields)
        {
            string sPath = Path.Combine(msFolder, sFile);
            if (!File.Exists(sPath)) return new string[0][];
            return File.ReadAllLines(sPath).Where(s => s.Trim().Length > 0 && !s.TrimStart().StartsWith("#"))
                .Select(s => s.Split(',').Select(x => x.Trim()).ToArray()).Where(a => a.Length >= nFields).ToList();
        }

        private void Record(string sMethod, params string[] asValues)
        {
            lock (moLogLock)
                File.AppendAllText(Path.Combine(msFolder, "calls.log"),
                    DateTime.Now.ToString("s", CultureInfo.InvariantCulture) + " " + sMethod + " " + string.Join(" | ", asValues) + Environment.NewLine);
        }

        public void Dispose()
        {
            moListener.Close();
        }

        public static void Main(string[] asArgs)
        {
            string sFolder = asArgs.Length > 0 ? asArgs[0] : Environment.CurrentDirectory;
            int nPort = asArgs.Length > 1 ? int.Parse(asArgs[1]) : 0;
            using (var oServer = new OTWebServiceStandIn(sFolder, nPort))
            {
                Console.WriteLine("Web service stand-in at " + oServer.Url + " (data folder " + sFolder + "; refuses every licence call). Enter ends it.");
                Console.ReadLine();
            }
        }
    }
}
