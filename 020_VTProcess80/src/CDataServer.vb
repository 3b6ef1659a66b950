Option Strict Off
Option Explicit On
Imports VTBase80
Imports VTUtility80

''' <summary>
''' Hands out each symbol's data (CRTData): one object per symbol, shared by every chart, analysis
''' and list that asks for it, and released when the last of them frees it. While the program is
''' connected to the data feed (the real-time manager, 043) the data server opens each symbol on the
''' feed and passes the feed's quotes and bars on to that symbol's data.
''' </summary>
<ComClass(CDataServer.ClassId, CDataServer.InterfaceId)> _
Public Class CDataServer
    Implements IRTManagerEvents, IDataServer

    Public Const ClassId As String = "12011E19-6D4C-4445-834B-A9A896CA27F3"
    Public Const InterfaceId As String = "D028D424-CAEB-4948-BEF1-A3EFDF8A216C"

    ' Each symbol's data by its key, and the data of each symbol the feed has open by its handle.
    Private ReadOnly mcolData As New Dictionary(Of String, CRTData)
    Private ReadOnly mcolHandles As New Dictionary(Of Integer, CRTData)
    ' The data whose history requests are waiting for an answer.
    Private ReadOnly mcolTimeouts As New List(Of CRTData)

    Private moRTManager As VTRTManager80.RTManager
    Private mbAllSessions As Boolean
    Private mbEOD As Boolean
    Private mnTimeout As Integer = 120
    Private mnMaxBarsSaved As Integer = 2000

#Region " References "

    ''' <summary>
    ''' The data of a symbol; one reference more on it, for oNotify (which may be Nothing). A new
    ''' symbol gets the default data source and, while the feed is connected, a feed handle.
    ''' </summary>
    Public Function GetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, Optional ByVal oNotify As IOTDataNotify = Nothing) As CRTData
        Return GetReferenceVT(sSymbol, "", sCountry, sExchange, "", nSymbolType, False, False, oNotify)
    End Function

    ''' <summary>
    ''' GetReference with a listener of the symbol's trades as well.
    ''' </summary>
    Public Function GetReferenceEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oNotify As IOTDataNotify, ByVal oNotifyTicks As IOTDataNotifyTicks) As CRTData
        Dim oData As CRTData = GetReferenceVT(sSymbol, "", sCountry, sExchange, "", nSymbolType, False, False, oNotify)
        If oNotifyTicks IsNot Nothing Then
            ' The first reference is taken again with the tick listener, so one free releases both.
            oData.FreeReference(oNotify, Nothing)
            oData.AddReference(oNotify, oNotifyTicks)
        End If
        Return oData
    End Function

    ''' <summary>
    ''' Whether the data's source holds a daily bar of its symbol.
    ''' </summary>
    Private Shared Function SourceHoldsBars(ByVal oData As CRTData) As Boolean
        Dim adDate() As Date = Nothing, afValues() As Single = Nothing, dUpdated As Date
        Return goOTProcessCallback.GetLoadSave(oData.DataSource, "").LoadData(oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType, "", enuProfileMode.enuEOD, 1, Now, enuPeriodicity.Daily, 1, adDate, afValues, afValues, afValues, afValues, afValues, afValues, dUpdated) > 0
    End Function

    ''' <summary>
    ''' A reference the caller keeps (and frees with FreeReferenceEx).
    ''' </summary>
    Public Function KeepGetReference(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As CRTData
        Return GetReferenceVT(sSymbol, "", sCountry, sExchange, "", nSymbolType, False, False, Nothing)
    End Function

    ''' <summary>
    ''' GetReference for a symbol of a list or group: its name and group are kept with the data
    ''' (the first non-empty ones given). bStartRT starts its real-time data at once, with
    ''' bRequestData its missing history.
    ''' </summary>
    Public Function GetReferenceVT(ByVal sSymbol As String, ByVal sName As String, ByVal sCountry As String, ByVal sExchange As String, ByVal sGroup As String, ByVal nSymbolType As enuSymbolType, Optional ByVal bStartRT As Boolean = False, Optional ByVal bRequestData As Boolean = False, Optional ByVal oNotify As IOTDataNotify = Nothing) As CRTData
        Dim sKey As String = CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oData As CRTData = Nothing

        SyncLock mcolData
            If Not mcolData.TryGetValue(sKey, oData) Then
                oData = New CRTData
                oData.Symbol = sSymbol
                oData.Country = sCountry
                oData.Exchange = sExchange
                oData.SymbolType = nSymbolType
                oData.AllSessions = mbAllSessions
                If goOTProcessCallback IsNot Nothing Then
                    oData.SetDataSourceDirect(goOTProcessCallback.GetDefaultDataSource(), "")
                    ' A symbol whose bars the default source doesn't hold keeps the program's own store.
                    If oData.DataSource <> modMain.NATIVEDATASOURCE AndAlso Not SourceHoldsBars(oData) Then oData.SetDataSourceDirect(modMain.NATIVEDATASOURCE, "")
                End If
                mcolData.Add(sKey, oData)
            End If
        End SyncLock
        If Len(oData.Name) = 0 AndAlso Len(sName) > 0 Then oData.Name = sName
        If Len(oData.Group) = 0 AndAlso Len(sGroup) > 0 Then oData.Group = sGroup

        oData.AddReference(oNotify, Nothing)
        If oData.Handle = 0 AndAlso oData.Enabled AndAlso RTConnected(enuService.enuServiceQuotes) Then
            OpenHandle(oData, oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
        End If
        If bStartRT Then oData.StartRT(bRequestData)
        Return oData
    End Function

    ''' <summary>
    ''' Releases one reference of oNotify (and the trade listener taken with it) on the data. With
    ''' the last one the symbol's data is saved, closed on the feed and dropped.
    ''' </summary>
    Public Sub FreeReference(ByVal oData As IOTRTData, ByVal oNotify As IOTDataNotify, Optional ByVal oNotifyTicks As IOTDataNotifyTicks = Nothing)
        Dim oRTData As CRTData = TryCast(oData, CRTData)
        If oRTData Is Nothing Then Exit Sub

        oRTData.FreeReference(oNotify, oNotifyTicks)
        If oRTData.ReferenceCount > 0 Then Exit Sub

        SyncLock mcolData
            mcolData.Remove(CProcessUtils.Key(oRTData.Symbol, oRTData.Country, oRTData.Exchange, oRTData.SymbolType))
        End SyncLock
        RemoveTimeout(oRTData)
        oRTData.SaveData()
        CloseHandle(oRTData, True)
        oRTData.Destroy()
    End Sub

    Public Sub FreeReferenceEx(ByVal oData As IOTRTData)
        FreeReference(oData, Nothing)
    End Sub

    ''' <summary>
    ''' True when the data server holds the symbol; sGroup gets the group it was asked for under.
    ''' </summary>
    Public Function IsSymbolInList(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByRef sGroup As String) As Boolean
        Dim oData As CRTData = Nothing
        SyncLock mcolData
            If Not mcolData.TryGetValue(CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType), oData) Then Return False
        End SyncLock
        sGroup = oData.Group
        Return True
    End Function

#End Region

#Region " The data feed "

    ''' <summary>
    ''' The real-time manager of the connected data feed, Nothing while not connected. Every symbol
    ''' held is opened on a new feed.
    ''' </summary>
    Public Property RTManager() As VTRTManager80.RTManager
        Get
            Return moRTManager
        End Get
        Set(ByVal Value As VTRTManager80.RTManager)
            Dim oData As CRTData
            For Each oData In DataList()
                CloseHandle(oData, False)
            Next
            moRTManager = Value
            If moRTManager Is Nothing Then Exit Property
            For Each oData In DataList()
                If oData.Enabled Then OpenHandle(oData, oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
            Next
        End Set
    End Property

    Public Function RTConnected(ByVal nService As enuService) As Boolean
        If moRTManager Is Nothing Then Return False
        Return moRTManager.Connected(nService)
    End Function

    ''' <summary>
    ''' Opens the symbol on the feed (all sessions or the regular one) and asks for the fields its
    ''' data watches.
    ''' </summary>
    Public Sub OpenHandle(ByVal oData As CRTData, ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        Dim nHandle As Integer

        If moRTManager Is Nothing OrElse oData.Handle <> 0 Then Exit Sub
        nHandle = moRTManager.OpenSymbol(sSymbol, sCountry, sExchange, nSymbolType, mbAllSessions)
        If nHandle = 0 Then Exit Sub
        SyncLock mcolHandles
            mcolHandles(nHandle) = oData
        End SyncLock
        oData.Handle = nHandle
        oData.SetFieldInterest()
    End Sub

    ''' <summary>
    ''' Closes the symbol on the feed. bFinal: the data goes away (its waiting requests too).
    ''' </summary>
    Public Sub CloseHandle(ByVal oData As CRTData, ByVal bFinal As Boolean)
        Dim nHandle As Integer = oData.Handle

        If bFinal Then RemoveTimeout(oData)
        If nHandle = 0 Then Exit Sub
        SyncLock mcolHandles
            mcolHandles.Remove(nHandle)
        End SyncLock
        oData.Handle = 0
        If moRTManager IsNot Nothing Then moRTManager.CloseSymbol(nHandle)
    End Sub

    ''' <summary>
    ''' The fields the feed delivers for a handle.
    ''' </summary>
    Public WriteOnly Property FieldInterest(ByVal nHandle As Integer) As enuField
        Set(ByVal Value As enuField)
            If moRTManager IsNot Nothing AndAlso nHandle <> 0 Then moRTManager.RequestFields(nHandle, Value)
        End Set
    End Property

    ''' <summary>
    ''' Seconds a history request may take.
    ''' </summary>
    Public Property Timeout() As Integer
        Get
            Return mnTimeout
        End Get
        Set(ByVal Value As Integer)
            mnTimeout = Value
        End Set
    End Property

    Public Sub AddTimeOut(ByVal oData As CRTData)
        SyncLock mcolTimeouts
            If Not mcolTimeouts.Contains(oData) Then mcolTimeouts.Add(oData)
        End SyncLock
    End Sub

    Public Sub RemoveTimeout(ByVal oData As CRTData)
        SyncLock mcolTimeouts
            mcolTimeouts.Remove(oData)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Sends again the history requests that took too long; drops the data that waits no more.
    ''' </summary>
    Public Sub CheckTimeOuts()
        Dim aoData() As CRTData
        SyncLock mcolTimeouts
            aoData = mcolTimeouts.ToArray()
        End SyncLock
        For Each oData As CRTData In aoData
            If Not oData.CheckTimeOut() Then RemoveTimeout(oData)
        Next
    End Sub

    ''' <summary>
    ''' End-of-day mode: no real-time data, and the data is not saved by the data server.
    ''' </summary>
    Public Property EOD() As Boolean
        Get
            Return mbEOD
        End Get
        Set(ByVal Value As Boolean)
            mbEOD = Value
        End Set
    End Property

    ''' <summary>
    ''' The fewest bars that are kept in a symbol's saved data.
    ''' </summary>
    Public Property MaxBarsSaved() As Integer
        Get
            Return mnMaxBarsSaved
        End Get
        Set(ByVal Value As Integer)
            mnMaxBarsSaved = Value
        End Set
    End Property

    ''' <summary>
    ''' The regular session or all sessions (extended hours), for every symbol held.
    ''' </summary>
    Public ReadOnly Property AllSessions() As Boolean
        Get
            Return mbAllSessions
        End Get
    End Property

    Public Sub UpdateAllSessions(ByVal bAllSessions As Boolean)
        mbAllSessions = bAllSessions
        For Each oData As CRTData In DataList()
            oData.AllSessions = bAllSessions
        Next
    End Sub

    ''' <summary>
    ''' The data in use loaded again from its store (once a download has updated the store).
    ''' </summary>
    Public Sub ReloadAllData()
        For Each oData As CRTData In DataList()
            oData.ReloadData(False, False)
        Next
    End Sub

    Private Function DataList() As CRTData()
        SyncLock mcolData
            Return New List(Of CRTData)(mcolData.Values).ToArray()
        End SyncLock
    End Function

    Private Function DataOfHandle(ByVal nHandle As Integer) As CRTData
        Dim oData As CRTData = Nothing
        SyncLock mcolHandles
            mcolHandles.TryGetValue(nHandle, oData)
        End SyncLock
        Return oData
    End Function

#End Region

#Region " IRTManagerEvents: the feed's events "

    Private Sub OnLogon(ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnLogon
    End Sub

    ''' <summary>
    ''' On (re)connection the symbols held are opened on the feed.
    ''' </summary>
    Private Sub OnConnect() Implements IRTManagerEvents.OnConnect
        If moRTManager Is Nothing Then Exit Sub
        For Each oData As CRTData In DataList()
            If oData.Enabled AndAlso oData.Handle = 0 Then OpenHandle(oData, oData.Symbol, oData.Country, oData.Exchange, oData.SymbolType)
        Next
    End Sub

    ''' <summary>
    ''' The feed's handles are gone with the connection.
    ''' </summary>
    Private Sub OnDisconnect(ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnDisconnect
        SyncLock mcolHandles
            For Each oData As CRTData In mcolHandles.Values
                oData.Handle = 0
            Next
            mcolHandles.Clear()
        End SyncLock
    End Sub

    Private Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String) Implements IRTManagerEvents.OnError
    End Sub

    Private Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode) Implements IRTManagerEvents.OnSymbolError
        Dim oData As CRTData = DataOfHandle(lSymbolHandle)
        If oData IsNot Nothing Then oData.OnSymbolError(nErrCode)
    End Sub

    Private Sub OnStatusMessage(ByVal sMessage As String) Implements IRTManagerEvents.OnStatusMessage
    End Sub

    Private Sub OnUserMessage(ByVal sMessage As String) Implements IRTManagerEvents.OnUserMessage
    End Sub

    Private Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer) Implements IRTManagerEvents.OnTimeSinceLastUpdate
        CheckTimeOuts()
    End Sub

    Private Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean) Implements IRTManagerEvents.OnDataChange
        Dim oData As CRTData = DataOfHandle(lSymbolHandle)
        If oData IsNot Nothing Then oData.OnDataChange(nPeriodicity, nCompression, nNumRecs, adDateTime, afOpen, afHigh, afLow, afClose, afVolume, afOpenInt, bEndOfData, bCorrection)
    End Sub

    Private Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean) Implements IRTManagerEvents.OnFieldChange
        Dim oData As CRTData = DataOfHandle(lSymbolHandle)
        If oData IsNot Nothing Then oData.OnFieldChange(nNumFields, anFields, avValues, bCorrection)
    End Sub

    Private Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange) Implements IRTManagerEvents.OnMultiFieldChange
        Dim oData As CRTData = DataOfHandle(lSymbolHandle)
        If oData IsNot Nothing Then oData.OnMultiFieldChange(nNumFieldChanges, atFieldChanges)
    End Sub

    ''' <summary>
    ''' Corrected bars on the server: the symbol's missing data is asked for again.
    ''' </summary>
    Private Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) Implements IRTManagerEvents.OnServerCorrection
        Dim oData As CRTData = Nothing
        SyncLock mcolData
            If Not mcolData.TryGetValue(CProcessUtils.Key(sSymbol, sCountry, sExchange, nSymbolType), oData) Then Exit Sub
        End SyncLock
        oData.RequestMissingData(True)
    End Sub

#End Region

#Region " IDataServer "

    ''' <summary>
    ''' Tools > Options' user interaction optimizations, as the options dialog gives them.
    ''' </summary>
    Public Property UIDetectorFeatureEnabled() As Boolean Implements IDataServer.UIDetectorFeatureEnabled

    ''' <summary>
    ''' The period of a periodicity and compression.
    ''' </summary>
    Default Public ReadOnly Property Period(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IPeriod Implements IDataServer.Period
        Get
            Return CProfile.GetPeriod(nPeriodicity, nCompression)
        End Get
    End Property

#End Region

End Class
