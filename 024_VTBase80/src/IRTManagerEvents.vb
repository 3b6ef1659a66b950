Imports System
Imports System.Runtime.InteropServices


''' <summary>
''' Member order fixes the COM vtable, so append new events at the end. Most events identify a
''' symbol by lSymbolHandle, but OnServerCorrection identifies it by country, exchange, symbol type
''' and symbol, so a receiver must be able to map between the two. In OnDataChange the date, open,
''' high, low, close, volume and open-interest arrays are parallel: the same index in each belongs
''' to the same bar. In OnFieldChange, anFields and avValues are also parallel with nNumFields
''' entries. Because nNumFields is a Short, one call carries at most 32767 fields.
''' OnMultiFieldChange counts its changes with an Integer instead. OnDataChange and OnFieldChange
''' carry a bCorrection flag, so a receiver must not treat corrected values as new ticks. OnLogon
''' and OnDisconnect report an error code, while OnConnect reports none. OnTimeSinceLastUpdate gives
''' whole seconds as an Integer.
''' </summary>
<Guid("33C2DD26-8B51-4EB2-87CF-D245460409AA")> Public Interface IRTManagerEvents

    '--------------------------------------------------------------------
    '   OnLogon
    '       Connection Manager login executed
    '--------------------------------------------------------------------
    Sub OnLogon(ByVal nErrCode As enuErrorCode)

    '--------------------------------------------------------------------
    '   OnDisconnect
    '       Connection Manager terminated
    '--------------------------------------------------------------------
    Sub OnDisconnect(ByVal nErrCode As enuErrorCode)

    '--------------------------------------------------------------------
    '   OnConnect
    '   Connection Manager connected
    '--------------------------------------------------------------------
    Sub OnConnect()

    '--------------------------------------------------------------------
    '   OnSymbolError
    '       General Error message related to a Handle or Symbol
    '--------------------------------------------------------------------
    Sub OnSymbolError(ByVal lSymbolHandle As Integer, ByVal nErrCode As enuErrorCode)

    '--------------------------------------------------------------------
    '   OnStatusMessage
    '       Send a status message from RTManagerBase
    '
    '   sMessage    String              Status message
    '--------------------------------------------------------------------
    Sub OnStatusMessage(ByVal sMessage As String)

    '--------------------------------------------------------------------
    '   OnUserMessage
    '       Send a Special User message from RTManagerBase
    '
    '   sMessage    String              Status message
    '--------------------------------------------------------------------
    Sub OnUserMessage(ByVal sMessage As String)

    '--------------------------------------------------------------------
    '   OnError
    '       Send An error from RTManagerBase
    '
    '   nErrCode    enuErrorCode        Error Code
    '   sErrDesc    String              Error description
    '   sSource     String              Error Source
    '--------------------------------------------------------------------
    Sub OnError(ByVal nErrCode As enuErrorCode, ByVal sErrDesc As String, ByVal sSource As String)

    '--------------------------------------------------------------------
    '   OnTimeSinceLastUpdate
    '       Get the time since the last update from the data feeder
    '
    '   nNumSeconds     Integer     Number of seconds
    '--------------------------------------------------------------------
    Sub OnTimeSinceLastUpdate(ByVal nNumSeconds As Integer)

    '--------------------------------------------------------------------
    '   OnDataChange
    '       Bar definition for a Symbol has changed
    '
    '   lSymbolHandle   Long        Reference of the Symbol list
    '   nPeriodicity    enuPeriodicity      Periodicity of the change
    '   nCompression    Integer     Compression
    '   nNumRecs        Integer     Number of changed/added records
    '                               negative value means bars were deleted
    '   adDateTime      Array(Date) Dates (nNumRecs records)
    '   afOpen          Array(Single) Open Prices (nNumRecs records)
    '   afHigh          Array(Single) High Prices (nNumRecs records)
    '   afLow           Array(Single) Low Prices (nNumRecs records)
    '   afClose         Array(Single) Prices (nNumRecs records)
    '   afVolume        Array(Single) Values (nNumRecs records)
    '   afOpenInt       Array(Single) Open interest values (nNumRecs records)
    '                               sets a boolean to indicate that last bar data is end of the bar
    '  bEndOfData      Boolean     Enf of bar data 
    '                               If Incorrect the data has not been accepted and a correction is needed 
    '                               Setting a boolead to ontify data correction
    '--------------------------------------------------------------------
    Sub OnDataChange(ByVal lSymbolHandle As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nNumRecs As Integer, ByVal adDateTime() As Date, ByVal afOpen() As Single, ByVal afHigh() As Single, ByVal afLow() As Single, ByVal afClose() As Single, ByVal afVolume() As Single, ByVal afOpenInt() As Single, ByVal bEndOfData As Boolean, ByVal bCorrection As Boolean)

    '--------------------------------------------------------------------
    '   OnFieldChange
    '       One of more fields for a Symbol have been updated
    '
    '   lSymbolHandle   Long        Handle of the Symbol list
    '   nNumFields      Integer     Number of fields changed
    '   anFields        Array(Server.enuFields)  Fields changed
    '   avValues        Array(Variant)          Values changed
    '--------------------------------------------------------------------
    Sub OnFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFields As Short, ByVal anFields() As enuField, ByVal avValues() As Object, ByVal bCorrection As Boolean)

    '--------------------------------------------------------------------
    '   OnMultiFieldChange
    '       Sent in case of Level 2 Quotes for a Symbol have been updated
    '
    '   lSymbolHandle   Integer        Handle of the Symbol list
    '   nNumFieldChanges     Integer     Number of fields changed
    '   atFieldChanges        t_RTFieldChange[]  Fields changed
    '--------------------------------------------------------------------
    Sub OnMultiFieldChange(ByVal lSymbolHandle As Integer, ByVal nNumFieldChanges As Integer, ByVal atFieldChanges() As t_RTFieldChange)

    '--------------------------------------------------------------------
    '   OnServerCorrection
    '       Server correction on a Range of records
    '
    '   sCountry        String          Country of the symbol
    '   sExchange       String          Exchange of the symbol
    '   nSymbolType     enuSymbolType   Symbol Type
    '   sSymbol         String          Symbol
    '   nPeriodicity    enuPeriodicity  Periodicity of the correction
    '   nCompression    Integer         Compression
    '--------------------------------------------------------------------
    Sub OnServerCorrection(ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
End Interface
