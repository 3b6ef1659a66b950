Imports VTBase80

''' <summary>
''' The brokerage's access to market data: it holds one live data object per symbol (taken from
''' the program's data pack manager and given back when freed), the bars of a symbol's period,
''' and the sinks that follow a symbol's data. A sink is added once (AddNotify) and then follows
''' the symbols it is given (Notify) until it leaves them (UnNotify) or is removed.
''' </summary>
Public Class CDataManager
    Implements IDataManager

    Private moSignalWatch As IOTSignalWatch
    Private moDPMgr As IOTDPMgr
    Private mcolDataObjects As New Dictionary(Of String, IOTRTData)(StringComparer.OrdinalIgnoreCase)
    Private mcolSinks As New List(Of IOTDataNotify)
    Private mcolTickSinks As New List(Of IOTDataNotifyTicks)
    Private mcolFollowers As New Dictionary(Of String, List(Of Object))(StringComparer.OrdinalIgnoreCase)
    ' The data through which the followers of a symbol hear its ticks and trades (the signal watch's).
    Private mcolReferences As New Dictionary(Of String, IOTRTData)(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal oSignalWatch As IOTSignalWatch, ByVal oDPMgr As IOTDPMgr)
        moSignalWatch = oSignalWatch
        moDPMgr = oDPMgr
    End Sub

    Private Shared Function Key(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType)
    End Function

#Region " Sinks "

    Private Sub AddNotify(ByVal oDataNotify As IOTDataNotify) Implements IDataManager.AddNotify
        If Not mcolSinks.Contains(oDataNotify) Then mcolSinks.Add(oDataNotify)
    End Sub

    Private Sub AddNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks) Implements IDataManager.AddNotifyTicks
        If Not mcolTickSinks.Contains(oDataNotify) Then mcolTickSinks.Add(oDataNotify)
    End Sub

    ''' <summary>
    ''' The sink stops following every symbol.
    ''' </summary>
    Private Sub RemoveNotify(ByVal oDataNotify As IOTDataNotify) Implements IDataManager.RemoveNotify
        mcolSinks.Remove(oDataNotify)
        For Each sKey As String In mcolFollowers.Keys
            Leave(sKey, oDataNotify)
        Next
    End Sub

    Private Sub RemoveNotifyTicks(ByVal oDataNotify As IOTDataNotifyTicks) Implements IDataManager.RemoveNotifyTicks
        mcolTickSinks.Remove(oDataNotify)
        For Each sKey As String In mcolFollowers.Keys
            Leave(sKey, oDataNotify)
        Next
    End Sub

    ''' <summary>
    ''' The sink follows the symbol, whose data object is obtained when not held yet; it hears the
    ''' symbol's ticks (an IOTDataNotify) or trades (an IOTDataNotifyTicks) through a reference on the
    ''' symbol's data that the signal watch takes with it.
    ''' </summary>
    Private Sub Notify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) Implements IDataManager.Notify
        Follow(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)
    End Sub

    Private Sub NotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks) Implements IDataManager.NotifyTicks
        Follow(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)
    End Sub

    Private Sub UnNotify(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotify) Implements IDataManager.UnNotify
        Unfollow(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)
    End Sub

    Private Sub UnNotifyTicks(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oDataNotify As IOTDataNotifyTicks) Implements IDataManager.UnNotifyTicks
        Unfollow(sSymbol, sCountry, sExchange, nSymbolType, oDataNotify)
    End Sub

    Private Sub Follow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oSink As Object)
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim colFollowers As List(Of Object) = Nothing

        If Not mcolFollowers.TryGetValue(sKey, colFollowers) Then
            colFollowers = New List(Of Object)
            mcolFollowers.Add(sKey, colFollowers)
        End If
        If Not colFollowers.Contains(oSink) Then
            colFollowers.Add(oSink)
            If moSignalWatch IsNot Nothing Then mcolReferences(sKey) = moSignalWatch.GetDataReferenceEx(sSymbol, sCountry, sExchange, nSymbolType, TryCast(oSink, IOTDataNotify), TryCast(oSink, IOTDataNotifyTicks))
        End If
        ObtainDataObject(sSymbol, sCountry, sExchange, nSymbolType)
    End Sub

    Private Sub Unfollow(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal oSink As Object)
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        If mcolFollowers.ContainsKey(sKey) Then Leave(sKey, oSink)
    End Sub

    ''' <summary>
    ''' A follower of the symbol of sKey leaves it and gives back its reference on the symbol's data.
    ''' </summary>
    Private Sub Leave(ByVal sKey As String, ByVal oSink As Object)
        If Not mcolFollowers(sKey).Remove(oSink) OrElse moSignalWatch Is Nothing Then Exit Sub
        moSignalWatch.FreeDataReferenceEx(mcolReferences(sKey), TryCast(oSink, IOTDataNotify), TryCast(oSink, IOTDataNotifyTicks))
    End Sub

#End Region

#Region " Data objects "

    Private Function ContainsDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean Implements IDataManager.ContainsDataObject
        Return mcolDataObjects.ContainsKey(Key(sSymbol, sCountry, sExchange, nSymbolType))
    End Function

    ''' <summary>
    ''' Nothing for a symbol whose data object is not held.
    ''' </summary>
    Private Function GetDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As IOTRTData Implements IDataManager.GetDataObject
        Dim oRTData As IOTRTData = Nothing
        mcolDataObjects.TryGetValue(Key(sSymbol, sCountry, sExchange, nSymbolType), oRTData)
        Return oRTData
    End Function

    ''' <summary>
    ''' Takes the symbol's live data from the data pack manager, with its daily bars.
    ''' </summary>
    Private Sub ObtainDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IDataManager.ObtainDataObject
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oRTData As IOTRTData = Nothing
        Dim tDPSymbol As tSymbol

        If mcolDataObjects.ContainsKey(sKey) OrElse moDPMgr Is Nothing Then Exit Sub
        moDPMgr.GetDataReference(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, enuPeriodicity.enuPeriodDaily, 1, False, oRTData)
        If oRTData IsNot Nothing Then mcolDataObjects.Add(sKey, oRTData)
    End Sub

    Private Sub FreeDataObject(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements IDataManager.FreeDataObject
        Dim sKey As String = Key(sSymbol, sCountry, sExchange, nSymbolType)
        Dim oRTData As IOTRTData = Nothing

        If Not mcolDataObjects.TryGetValue(sKey, oRTData) Then Exit Sub
        mcolDataObjects.Remove(sKey)
        If moDPMgr IsNot Nothing Then moDPMgr.FreeDataReference(oRTData)
    End Sub

    Private Sub FreeDataObjects() Implements IDataManager.FreeDataObjects
        For Each oRTData As IOTRTData In New List(Of IOTRTData)(mcolDataObjects.Values)
            If moDPMgr IsNot Nothing Then moDPMgr.FreeDataReference(oRTData)
        Next
        mcolDataObjects.Clear()
    End Sub

    ''' <summary>
    ''' Takes again the data objects of every symbol that sinks follow.
    ''' </summary>
    Private Sub ObtainDataObjects() Implements IDataManager.ObtainDataObjects
        Dim asParts() As String
        For Each sKey As String In mcolFollowers.Keys
            asParts = sKey.Split(";"c)
            ObtainDataObject(asParts(0), asParts(1), asParts(2), CType(CInt(asParts(3)), enuSymbolType))
        Next
    End Sub

    ''' <summary>
    ''' The symbol's bars of the period, from the data pack manager.
    ''' </summary>
    Private Function GetDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As CNSDPBase Implements IDataManager.GetDP
        Dim tDPSymbol As tSymbol

        If moDPMgr Is Nothing Then Return Nothing
        Return TryCast(moDPMgr.GetDPEx(sSymbol, sCountry, sExchange, nSymbolType, tDPSymbol, nPeriodicity, nCompression, False), CNSDPBase)
    End Function

    ''' <summary>
    ''' A field of the symbol's live data (0 when its data object is not held).
    ''' </summary>
    Private Function GetRTFieldValue(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements IDataManager.GetRTFieldValue
        Dim oRTData As IOTRTData = GetDataObject(sSymbol, sCountry, sExchange, nSymbolType)
        If oRTData Is Nothing Then Return 0
        Return GetRTFieldValueEx(oRTData, nRTField, bRealTime, dTimeStamp)
    End Function

    ''' <summary>
    ''' The field's live value and time, or with bRealTime False its end-of-day value.
    ''' </summary>
    Private Function GetRTFieldValueEx(ByVal oRTData As IOTRTData, ByVal nRTField As enuField, ByVal bRealTime As Boolean, ByRef dTimeStamp As Date) As Double Implements IDataManager.GetRTFieldValueEx
        If bRealTime Then
            dTimeStamp = oRTData.GetRTFieldDate(nRTField)
            Return oRTData.GetRTFieldDouble(nRTField)
        End If
        Return oRTData.GetEODSingle(nRTField, dTimeStamp)
    End Function

    ''' <summary>
    ''' The last bar of oDP: its record, date and close. Nothing is changed for an empty series.
    ''' </summary>
    Private Sub GetLastBarInfo(ByVal oDP As CNSDPBase, ByVal bBroker As Boolean, ByRef nEndRec As Integer, ByRef dEndDate As Date, ByRef dLastClose As Double) Implements IDataManager.GetLastBarInfo
        If oDP Is Nothing OrElse oDP.NumRec <= 0 Then Exit Sub
        nEndRec = oDP.NumRec - 1
        dEndDate = oDP.Date(nEndRec)
        dLastClose = oDP.Close(nEndRec)
    End Sub

    Private Function ResolveSymbol(ByRef tSymbolToResolve As tSymbol, ByRef tRefSymbol As tSymbol, ByRef tSymbolResolved As tSymbol) As Boolean Implements IDataManager.ResolveSymbol
        If moDPMgr Is Nothing Then Return False
        Return moDPMgr.ResolveSymbol(tSymbolToResolve, tRefSymbol, tSymbolResolved)
    End Function

#End Region

    Private Sub Dispose() Implements IDisposable.Dispose
        FreeDataObjects()
        mcolSinks.Clear()
        mcolTickSinks.Clear()
        mcolFollowers.Clear()
    End Sub

End Class
