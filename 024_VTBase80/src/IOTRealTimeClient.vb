' Declares the event sink that a real-time feed calls: logon, connect and disconnect results,
' field and bar updates per Integer symbol handle, errors and messages, the seconds since the last
' update, and server corrections keyed by symbol and period.
Imports System
Imports System.Runtime.InteropServices

<Guid("1087CABD-ECCB-4620-B59D-807C128D3A36")> _
Public Interface IOTRealTimeClient
    Sub OnLogon(ByVal nErrCode As enuErrorCode)
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)
    Sub OnConnect()
    ''' <summary>
    ''' Field updates arrive as parallel arrays, with nNumFields field ids matched by index to
    ''' values typed Object; bCorrection comes with each batch.
    ''' </summary>
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, _
                    ByVal nNumFields As Short, _
                    ByVal anArrFields() As enuField, _
                    ByVal aoArrvalues() As Object, _
                    ByVal bCorrection As Boolean)
    ''' <summary>
    ''' Bar updates arrive as parallel arrays of nNumRecs entries: date-times as Double beside
    ''' Single open, high, low, close, volume and open interest, with bEndOfData and bCorrection
    ''' passed per batch.
    ''' </summary>
    Sub OnDataChange(ByVal lSymbolHandle As Integer, _
                    ByVal nPeriodicity As enuPeriodicity, _
                    ByVal nCompression As Short, _
                    ByVal nNumRecs As Integer, _
                    ByVal adArrDateTime() As Double, _
                    ByVal afOpen() As Single, _
                    ByVal afHigh() As Single, _
                    ByVal afLow() As Single, _
                    ByVal afClose() As Single, _
                    ByVal afVolume() As Single, _
                    ByVal afOpenInt() As Single, _
                    ByVal bEndOfData As Boolean, _
                    ByVal bCorrection As Boolean)
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, _
                    ByVal nErrCode As enuErrorCode)
    Sub OnStatusMessage(ByVal sMessage As String)
    Sub OnUserMessage(ByVal sMessage As String)
    Sub OnError(ByVal nErrCode As enuErrorCode, _
                    ByVal sErrDesc As String, _
                    ByVal sSource As String)
    Sub OnTimeSinceLastUpdate(ByVal lNumSeconds As Integer)
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, _
                    ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, _
                    ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
