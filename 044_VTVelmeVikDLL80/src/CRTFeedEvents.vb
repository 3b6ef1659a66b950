''' <summary>
''' Takes the data feed's events from the real-time manager (on the main window's thread): the
''' connection's state goes into the log, and a logon that fails is told to the user. The quotes and
''' bars go to the data server (020 VTProcess80's CDataServer, an IRTManagerEvents).
''' </summary>
Friend Class CRTFeedEvents
    Implements IRTManagerEvents

    ''' <summary>
    ''' The data server is looked up on every event. TryCast gives Nothing when goDataServer is not
    ''' set or is not an IRTManagerEvents, and each handler then only logs.
    ''' </summary>
    Private ReadOnly Property DataServer() As IRTManagerEvents
        Get
            Return TryCast(VTProcess80.modMain.goDataServer, IRTManagerEvents)
        End Get
    End Property

    Public Sub OnLogon(ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnLogon
        ' The result is logged before anything else, so it is recorded even when the message box
        ' below waits for the user.
        Log("Data feed logon: {0}", nErrCode)
        If nErrCode <> enuErrorCode.enuSuccess Then
            ' TL fills %1 with the error code's name. The modal box holds this call until the user
            ' closes it, so the data server hears of the logon only afterwards.
            MsgBox(TL("Can't connect to the data feed (%1).", nErrCode.ToString()), MsgBoxStyle.Exclamation)
        End If
        ' The data server is told of every logon, whether it succeeded or failed.
        If DataServer IsNot Nothing Then DataServer.OnLogon(nErrCode)
    End Sub

    Public Sub OnConnect() Implements IRTManagerEvents.OnConnect
        Log("Data feed connected")
        If DataServer IsNot Nothing Then DataServer.OnConnect()
    End Sub

    Public Sub OnDisconnect(ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnDisconnect
        Log("Data feed disconnected: {0}", nErrCode)
        If DataServer IsNot Nothing Then DataServer.OnDisconnect(nErrCode)
    End Sub

    Public Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String) Implements IRTManagerEvents.OnError
        ' The log line puts the source first, then the description, then the code.
        Log("[Error] Data feed {0}: {1} ({2})", sSource, sErrDesc, nErrCode)
        If DataServer IsNot Nothing Then DataServer.OnError(nErrCode, sErrDesc, sSource)
    End Sub

    Public Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnSymbolError
        ' Symbol errors are logged by handle, since that is all the feed gives here.
        Log("[Error] Data feed symbol {0}: {1}", lSymbolHandle, nErrCode)
        If DataServer IsNot Nothing Then DataServer.OnSymbolError(lSymbolHandle, nErrCode)
    End Sub

    Public Sub OnStatusMessage(ByVal sMessage As String) Implements IRTManagerEvents.OnStatusMessage
        Log("Data feed: {0}", sMessage)
        If DataServer IsNot Nothing Then DataServer.OnStatusMessage(sMessage)
    End Sub

    Public Sub OnUserMessage(ByVal sMessage As String) Implements IRTManagerEvents.OnUserMessage
        Log("Data feed: {0}", sMessage)
        If DataServer IsNot Nothing Then DataServer.OnUserMessage(sMessage)
    End Sub

    ''' <summary>
    ''' Passed on without logging.
    ''' </summary>
    Public Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer) Implements IRTManagerEvents.OnTimeSinceLastUpdate
        If DataServer IsNot Nothing Then DataServer.OnTimeSinceLastUpdate(nNumSeconds)
    End Sub

    Public Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean) Implements IRTManagerEvents.OnDataChange
        ' The bar arrays go to the data server as they are; nothing is logged for data.
        If DataServer IsNot Nothing Then DataServer.OnDataChange(lSymbolHandle, nPeriodicity, nCompression, nNumRecs, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, bEndOfData, bCorrection)
    End Sub

    Public Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean) Implements IRTManagerEvents.OnFieldChange
        ' Field changes are forwarded with their count and arrays unchanged.
        If DataServer IsNot Nothing Then DataServer.OnFieldChange(lSymbolHandle, nNumFields, anFields, avValues, bCorrection)
    End Sub

    Public Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange) Implements IRTManagerEvents.OnMultiFieldChange
        If DataServer IsNot Nothing Then DataServer.OnMultiFieldChange(lSymbolHandle, nNumFieldChanges, atFieldChanges)
    End Sub

    Public Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IRTManagerEvents.OnServerCorrection
        ' Server corrections are forwarded by symbol identity and time frame, not by handle.
        If DataServer IsNot Nothing Then DataServer.OnServerCorrection(sCountry, sExchange, nSymbolType, sSymbol, nPeriodicity, nCompression)
    End Sub
End Class
