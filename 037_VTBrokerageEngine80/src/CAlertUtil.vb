Imports VTBase80

''' <summary>
''' Helpers of the alert managers: the keys under which alerts of a symbol (and of a symbol's
''' period) are kept, the live data field an alert watches, and the newest pattern of an
''' analysis.
''' </summary>
Public Class CAlertUtil

    ''' <summary>
    ''' The symbol of alerts that watch every symbol.
    ''' </summary>
    Public Const AllSymbols As String = "All Symbols"
    Public Const DefaultCountry As String = ""
    Public Const DefaultExchange As String = ""
    Public Const DefaultSymbolType As enuSymbolType = enuSymbolType.enuSymbolTypeStock

    ''' <summary>
    ''' A pattern-check time that means none was recorded.
    ''' </summary>
    Private Shared ReadOnly mdNoTimeStamp As Date = #1/2/1970#

    Private Sub New()
    End Sub

    Public Shared Function CollectionKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As String
        Return (sSymbol & ";" & sCountry & ";" & sExchange & ";" & CInt(nSymbolType)).ToUpperInvariant()
    End Function

    Public Shared Function SignalKey(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String
        Return CollectionKey(sSymbol, sCountry, sExchange, nSymbolType) & ";" & CInt(nPeriodicity) & ";" & nCompression
    End Function

    ''' <summary>
    ''' The live data field a price alert watches.
    ''' </summary>
    Public Shared Function TranslateAlertToRTField(ByVal nRTField As IAlertManager.enuAlertType) As enuField
        Select Case nRTField
            Case IAlertManager.enuAlertType.ALERT_rtOpen : Return enuField.enuFieldOpen
            Case IAlertManager.enuAlertType.ALERT_rtHigh, IAlertManager.enuAlertType.ALERT_rt52WeekHigh : Return enuField.enuFieldHigh
            Case IAlertManager.enuAlertType.ALERT_rtLow, IAlertManager.enuAlertType.ALERT_rt52WeekLow : Return enuField.enuFieldLow
            Case IAlertManager.enuAlertType.ALERT_rtPrevClose : Return enuField.enuFieldPrevClose
            Case IAlertManager.enuAlertType.ALERT_rtBid : Return enuField.enuFieldBid
            Case IAlertManager.enuAlertType.ALERT_rtAsk : Return enuField.enuFieldAsk
            Case IAlertManager.enuAlertType.ALERT_rtVolume : Return enuField.enuFieldVolume
            Case IAlertManager.enuAlertType.ALERT_rtOpenInt : Return enuField.enuFieldOpenInt
            Case IAlertManager.enuAlertType.ALERT_rtTradeSize : Return enuField.enuFieldTradeSize
            Case IAlertManager.enuAlertType.ALERT_rtBidSize : Return enuField.enuFieldBidSize
            Case IAlertManager.enuAlertType.ALERT_rtAskSize : Return enuField.enuFieldAskSize
            Case Else : Return enuField.enuFieldLast
        End Select
    End Function

    ''' <summary>
    ''' The name of the value an alert watches, as the alert popup shows it.
    ''' </summary>
    Public Shared Function AlertTypeName(ByVal nRTField As IAlertManager.enuAlertType) As String
        Select Case nRTField
            Case IAlertManager.enuAlertType.ALERT_NewSignal, IAlertManager.enuAlertType.ALERT_NewSignalAnySymbol : Return TL("New Signal")
            Case IAlertManager.enuAlertType.ALERT_NewPattern, IAlertManager.enuAlertType.ALERT_NewPatternAnySymbol : Return TL("New Pattern")
            Case IAlertManager.enuAlertType.ALERT_rt52WeekHigh : Return TL("52 Week High")
            Case IAlertManager.enuAlertType.ALERT_rt52WeekLow : Return TL("52 Week Low")
            Case IAlertManager.enuAlertType.ALERT_rtNet : Return TL("Net Change")
            Case IAlertManager.enuAlertType.ALERT_rtNetPct : Return TL("Net Change %")
            Case Else : Return TL(TranslateAlertToRTField(nRTField).ToString().Replace("enuField", ""))
        End Select
    End Function

    ''' <summary>
    ''' The latest time a pattern alert of the symbol and period fired: patterns older than that
    ''' were seen already. 2 January 1970 when none has.
    ''' </summary>
    Public Shared Function GetTimeStampPatternChecked(ByVal sSymbol As String, ByVal colAlerts As SortedList, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Return LatestPatternHit(sSymbol, colAlerts.Values, nPeriodicity, nCompression)
    End Function

    Public Shared Function GetTimeStampPatternCheckedVT(ByVal sSymbol As String, ByVal colAlerts As INSCollection, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Return LatestPatternHit(sSymbol, colAlerts.Values, nPeriodicity, nCompression)
    End Function

    Private Shared Function LatestPatternHit(ByVal sSymbol As String, ByVal colAlerts As ICollection, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim dLatest As Date = mdNoTimeStamp

        For Each oAlert As IAlert In colAlerts
            If (oAlert.RTField = IAlertManager.enuAlertType.ALERT_NewPattern OrElse oAlert.RTField = IAlertManager.enuAlertType.ALERT_NewPatternAnySymbol) AndAlso _
               oAlert.Periodicity = nPeriodicity AndAlso oAlert.Compression = nCompression AndAlso _
               (oAlert.RTField = IAlertManager.enuAlertType.ALERT_NewPatternAnySymbol OrElse StrComp(oAlert.Symbol, sSymbol, CompareMethod.Text) = 0) AndAlso _
               oAlert.DateHit > dLatest Then
                dLatest = oAlert.DateHit
            End If
        Next
        Return dLatest
    End Function

    ''' <summary>
    ''' The newest pattern of the analysis. bNone is True when there is none.
    ''' </summary>
    Public Shared Function GetPattern(ByVal atPatternInfo() As TypePatternInfo, ByRef bNone As Boolean) As TypePatternInfo
        Dim tNewest As New TypePatternInfo

        bNone = (atPatternInfo Is Nothing OrElse atPatternInfo.Length = 0)
        If bNone Then Return tNewest
        tNewest = atPatternInfo(0)
        For Each tPattern As TypePatternInfo In atPatternInfo
            If tPattern.dDate > tNewest.dDate Then tNewest = tPattern
        Next
        Return tNewest
    End Function

End Class
