// Stand-in for the product's licence server, which can't be had here. It listens on 127.0.0.1 and
// answers every "AUTHORIZE <module>" line with "REFUSED <reason>": no licence is ever granted.
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

namespace LicenceServer
{
    public sealed class LicenceServerStandIn : IDisposable
    {
        private readonly TcpListener moListener;
        private readonly Thread moThread;
        private volatile bool mbStopping;

        /// <summary>Starts listening on 127.0.0.1, on nPort or (0) a free port.</summary>
        public LicenceServerStandIn(int nPort = 0)
        {
            moListener = new TcpListener(IPAddress.Loopback, nPort);
            moListener.Start();
            moThread = new Thread(Serve) { IsBackground = true };
            moThread.Start();
        }

        public int Port => ((IPEndPoint)moListener.LocalEndpoint).Port;

        /// <summary>How many checks were asked.</summary>
        public int Requests { get; private set; }

        private void Serve()
        {
            while (!mbStopping)
            {
                TcpClient oClient;
                try { oClient = moListener.AcceptTcpClient(); }
                catch (SocketException) { return; }
                catch (ObjectDisposedException) { return; }
                using (oClient)
                using (var oStream = oClient.GetStream())
                using (var oReader = new StreamReader(oStream))
                using (var oWriter = new StreamWriter(oStream) { AutoFlush = true })
                {
                    try
                    {
                        string sLine;
                        while ((sLine = oReader.ReadLine()) != null)
                        {
                            if (!sLine.StartsWith("AUTHORIZE ")) { oWriter.WriteLine("REFUSED unknown request"); continue; }
                            Requests++;
                            oWriter.WriteLine("REFUSED no licence for " + sLine.Substring(10));
                        }
                    }
                    catch (IOException) { }
                }
            }
        }

        public void Dispose()
        {
            mbStopping = true;
            moListener.Stop();
        }

        public static void Main(string[] asArgs)
        {
            int nPort = asArgs.Length > 0 ? int.Parse(asArgs[0]) : 0;
            using (var oServer = new LicenceServerStandIn(nPort))
            {
                Console.WriteLine("Licence server stand-in on 127.0.0.1:" + oServer.Port + " (refuses every check). Enter ends it.");
                Console.ReadLine();
            }
        }
    }
}
