using System;
using System.Globalization;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Threading;

/// <summary>
/// The line connection to one of the feed's servers (streaming or history). It tries the main
/// servers of its settings in order, then the backups ("host:port", or "host" on the default
/// port), logs on, and reads the server's lines on its own thread.
/// </summary>
internal class FeedConnection
{
    private ServerSettings moSettings;
    private string msServer = "";
    private TcpClient moTcp;
    private StreamReader moReader;
    private StreamWriter moWriter;
    private volatile bool mbConnected;
    private volatile bool mbClosing;

    public FeedConnection(ServerSettings oSettings)
    {
        this.moSettings = oSettings;
    }

    public bool Connected
    {
        get { return mbConnected; }
    }

    /// <summary>
    /// The server connected to ("host:port"), or "N/A".
    /// </summary>
    public string Server
    {
        get { return mbConnected ? msServer : "N/A"; }
    }

    /// <summary>
    /// Connects to the first server that answers the logon within the timeout and gives its time.
    /// False when none does; sError then tells what each server did.
    /// </summary>
    public bool Connect(string sUser, string sPassword, int nTimeOutSeconds, out System.DateTime dServerTime, out string sError)
    {
        int nTimeOut = Math.Max(1, nTimeOutSeconds) * 1000;
        dServerTime = System.DateTime.MinValue;
        sError = "";
        mbClosing = false;
        foreach (System.Collections.Specialized.StringCollection listServers in new[] { moSettings.MainServers, moSettings.BackupServers })
        {
            foreach (string sServer in listServers)
            {
                TcpClient oTcp = null;
                try
                {
                    string sHost = sServer.Trim();
                    int nPort = moSettings.DefaultRemotePort;
                    int nColon = sHost.LastIndexOf(':');
                    if (nColon > 0)
                    {
                        nPort = int.Parse(sHost.Substring(nColon + 1), CultureInfo.InvariantCulture);
                        sHost = sHost.Substring(0, nColon);
                    }
                    oTcp = moSettings.LocalPort > 0 ? new TcpClient(new IPEndPoint(IPAddress.Any, moSettings.LocalPort)) : new TcpClient();
                    IAsyncResult ar = oTcp.BeginConnect(sHost, nPort, null, null);
                    if (!ar.AsyncWaitHandle.WaitOne(nTimeOut))
                    {
                        throw new TimeoutException("no answer");
                    }
                    oTcp.EndConnect(ar);
                    oTcp.ReceiveTimeout = nTimeOut;
                    NetworkStream oStream = oTcp.GetStream();
                    StreamReader oReader = new StreamReader(oStream);
                    StreamWriter oWriter = new StreamWriter(oStream) { AutoFlush = true, NewLine = "\n" };
                    oWriter.WriteLine("LOGON {0} {1}", Word(sUser), Word(sPassword));
                    string[] asAnswer = Split(oReader.ReadLine());
                    if (asAnswer.Length < 3 || asAnswer[0] != "LOGON" || asAnswer[1] != "OK")
                    {
                        throw new ApplicationException("logon refused");
                    }
                    dServerTime = System.DateTime.Parse(asAnswer[2], CultureInfo.InvariantCulture);
                    oTcp.ReceiveTimeout = 0;
                    moTcp = oTcp;
                    moReader = oReader;
                    moWriter = oWriter;
                    msServer = sHost + ":" + nPort.ToString(CultureInfo.InvariantCulture);
                    mbConnected = true;
                    return true;
                }
                catch (System.Exception oException)
                {
                    if (oTcp != null)
                    {
                        oTcp.Close();
                    }
                    sError += string.Format("{0}: {1}. ", sServer, oException.Message);
                }
            }
        }
        return false;
    }

    /// <summary>
    /// Reads the server's lines on a thread of its own; when the server closes the connection (not
    /// Close), onClosed is called.
    /// </summary>
    public void Start(string sName, Action<string[]> onLine, Action onClosed)
    {
        Thread oThread = new Thread(() =>
        {
            try
            {
                string sLine;
                while ((sLine = moReader.ReadLine()) != null)
                {
                    string[] asLine = Split(sLine);
                    if (asLine.Length > 0)
                    {
                        onLine(asLine);
                    }
                }
            }
            catch (IOException)
            {
            }
            catch (ObjectDisposedException)
            {
            }
            mbConnected = false;
            if (!mbClosing)
            {
                onClosed();
            }
        });
        oThread.IsBackground = true;
        oThread.Name = sName;
        oThread.Start();
    }

    public void Send(string sFormat, params object[] aoArgs)
    {
        try
        {
            lock (moWriter)
            {
                moWriter.WriteLine(string.Format(CultureInfo.InvariantCulture, sFormat, aoArgs));
            }
        }
        catch (IOException)
        {
            // The reader thread finds the connection closed and reports it.
        }
    }

    public void Close()
    {
        mbClosing = true;
        mbConnected = false;
        if (moTcp != null)
        {
            try
            {
                moTcp.Client.Shutdown(SocketShutdown.Both);
            }
            catch (SocketException)
            {
            }
            moTcp.Close();
            moTcp = null;
        }
    }

    private static string Word(string s)
    {
        return string.IsNullOrEmpty(s) ? "-" : s.Replace(' ', '_');
    }

    private static string[] Split(string sLine)
    {
        return sLine == null ? new string[0] : sLine.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
    }
}
