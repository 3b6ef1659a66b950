Imports VTBase80
Imports System.Threading
Imports System.Runtime.InteropServices

Partial Public Class CDP
    Inherits VTBase80.COTDPBase


#Region "Private Member Variables"

    ''' <summary>
    ''' Passed to every AcquireReaderLock and AcquireWriterLock call here. If the lock is not
    ''' granted within 10000 ms, ReaderWriterLock throws ApplicationException rather than waiting
    ''' on. Whether that is logged or passed up depends on the catch filter.
    ''' </summary>
    Private Const TIMEOUT As Integer = 10000 'milliseconds (10 seconds)

#End Region

#Region "Public Properties To CDP Class"

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: Dirty(read)
    'Purpose:   Returns true if the data has been modified since load.
    'Imports:   None
    'Exports:   NA/BOOLEAN          True if data has been modified otherwise false.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides ReadOnly Property Dirty() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    ' The Return inside the inner Try still runs Finally, so the reader lock is
                    ' released before the value reaches the caller.
                    Return mbDirty
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                ' When the filter accepts the exception it is logged and the getter runs off its
                ' end, so it returns False. Every member here follows the same pattern and returns
                ' 0, Nothing or a default Date on failure, which a caller cannot tell apart from a
                ' real value.
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: OHLC(read)
    'Purpose:   Returns true if the data is OHLC, false if simple closing.
    'Imports:   None
    'Exports:   NA/BOOLEAN          True if data is OHLC otherwise false.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides ReadOnly Property OHLC() As Boolean
        Get
            Dim sName As String = String.Empty
            Try
                ' Computed on first read and cached by the flag; the flag is tested without the
                ' data lock.
                If Not mbOHLCCalculated Then
                    CalculateOHLC()
                End If
                Return mbOHLC
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: Exchange(read)
    'Purpose:   Retrieves the exchange name.
    '           Required for interface.
    'Imports:   None
    'Exports:   String       The exchange name.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides ReadOnly Property Exchange() As String
        Get
            Dim sName As String = String.Empty
            Try
                Return msExchange
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    Public Overrides Function FindRecordByDate(ByVal dDate As Date) As Integer
        Dim sName As String = String.Empty
        Try
            Return FindDate(madDate, dDate)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    Public Overrides Function FindRecordByCloseDate(ByVal dDate As Date) As Integer
        Dim sName As String = String.Empty
        Try
            ' Checked before any lock is taken, so the throw needs no release. Close dates are
            ' served only for periods that are not time-based.
            If moPeriod.TimeBased Then Throw New ApplicationException("FindRecordByCloseDate: Close bar date not valid for time-based timeframes.")

            Return FindDate(madCloseDate, dDate)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    Public Overrides Function FindRecordByTBO(ByVal lTBO As Integer) As Integer
        Dim sName As String = String.Empty
        Try
            Return FindTBO(lTBO)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: GetCalculation
    'Purpose:   Retrieve a calculation from the collection using the
    '           unique identifier.
    'Imports:   sIdentifier         The value returned by the corresponding
    '                                   calculation GetID function.
    'Exports:   NA/CCalculations    CCalculation object reference.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetCalculation(ByVal sIdentifier As String) As VTBase80.CCalculationsBase
        Dim sName As String = String.Empty

        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                ' The non-generic SortedList indexer returns Nothing for an unknown key, so a
                ' missing identifier yields Nothing rather than an error. A Nothing identifier
                ' throws ArgumentNullException.
                Return mcolCalculations.Item(sIdentifier)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    'NEW FOR NSX
    Public Overrides Function GetDP(ByVal nType As VTBase80.enuDPConfirmation, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As VTBase80.CNSDPBase
        Dim sName As String = String.Empty
        Dim oDP As VTBase80.CNSDPBase
        Dim nSymbolType As VTBase80.enuSymbolType
        Dim sCountry As String
        Dim sExchange As String
        Dim sSymbol As String

        Try
            ' The same market at the same periodicity and compression returns this instance
            ' without going to the manager. Confirmation type 0 is the only one served; any other
            ' raises &H80004001 before any fetch.
            If nType = 0 AndAlso moPeriod.Periodicity = nPeriodicity AndAlso moPeriod.Compression = nCompression Then
                oDP = CType(Me, VTBase80.CNSDPBase)
            Else

                If nType = 0 Then
                    sSymbol = msSymbol
                    sCountry = msCountry
                    sExchange = msExchange
                    nSymbolType = mnSymbolType
                Else
                    Err.Raise(&H80004001)
                End If

                ' An empty symbol skips the fetch and returns Nothing.
                If Len(sSymbol) > 0 Then
                    oDP = GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)
                Else
                    oDP = Nothing
                End If
            End If

            Return oDP
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: GetDPCalculation
    'Purpose:   Add a calculation to the database calculation collection.
    'Imports:   nType               The type of calculation using enuDPCalculationTyp enumeration.
    '           nTerm               The long or short term value as defined in enuTerm enumeration.
    '           afParam             Array of parameters corresponding to the calculation's ParameterNames array.
    'Exports:   NA/CCalculations    CCalculation object reference.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetDPCalculation(ByVal nType As VTBase80.enuDPCalculationType, ByVal nTerm As VTBase80.enuTerm, ByRef afParam() As Single) As VTBase80.CCalculationsBase
        Dim sName As String = String.Empty
        Dim oCalcBase As VTBase80.CCalculationsBase
        Dim lParam As Integer
        Dim sKey As String

        Try
            ' Writer lock, because the collection may change and mbCOTUpdate is cleared. The early
            ' Return for an unknown type still releases the lock through Finally.
            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                Select Case nType
                    Case VTBase80.enuDPCalculationType.OTDPVolatility
                        oCalcBase = New VTIndi80.CCalc_DPVolatility
                    Case VTBase80.enuDPCalculationType.OTDPTrendLines
                        oCalcBase = New VTIndi80.CCalc_DPTrendLines
                    Case VTBase80.enuDPCalculationType.OTDPZigZags
                        oCalcBase = New VTIndi80.CCalc_DPZigZags
                    Case VTBase80.enuDPCalculationType.FSMovingAvg
                        oCalcBase = New VTIndi80.CCalc_SimpleMovAvg
                    Case VTBase80.enuDPCalculationType.OTDPMedian
                        oCalcBase = New VTIndi80.CCalc_DPMedian
                    Case VTBase80.enuDPCalculationType.OTDPCOTData
                        oCalcBase = New VTIndi80.CCalc_DPCOTData
                    Case VTBase80.enuDPCalculationType.OTDPPtAndFigure
                        oCalcBase = New VTIndi80.CCalc_PointAndFigure
                    Case VTBase80.enuDPCalculationType.OTDPSWLevels
                        oCalcBase = New VTIndi80.CCalc_DPSWLevels
                    Case VTBase80.enuDPCalculationType.OTEquityCurve
                        oCalcBase = New VTIndi80.CCalc_EquityCurve
                    Case VTBase80.enuDPCalculationType.OTOptionP_LCurves
                        oCalcBase = New VTIndi80.CCalc_OptionP_LCurves
                    Case VTBase80.enuDPCalculationType.OTWildersPivots
                        oCalcBase = New VTIndi80.CCalc_WildersPivots
                    Case VTBase80.enuDPCalculationType.OTDynamicTarget
                        oCalcBase = New VTIndi80.CCalc_DynamicTarget
                    Case Else
                        ' Logged, not raised. The caller gets Nothing, no calculation is added and
                        ' mbCOTUpdate keeps its value.
                        VTBase80.modOTError.Log("GetDPCalculation: Unknown calculation type: " & nType)
                        Return Nothing
                End Select

                oCalcBase.Term = nTerm
                'Set parameters
                If Not afParam Is Nothing Then
                    ' afParam must hold at least NumParameters values, because a shorter array
                    ' throws on GetValue. Extra values are ignored. When afParam is Nothing, the
                    ' calculation keeps the values it was constructed with.
                    For lParam = 0 To oCalcBase.NumParameters - 1
                        oCalcBase.ParameterValue(lParam) = CSng(afParam.GetValue(lParam))
                    Next
                End If

                ' The key is read only after Term and the parameters have been applied to the new
                ' object. If an entry with this key exists and no COT update is pending, that
                ' entry is returned and the new object is dropped.
                sKey = oCalcBase.UniqueID
                'If already defined in collection and no COT update is pending, reuse it
                If mcolCalculations.ContainsKey(sKey) AndAlso mbCOTUpdate = False Then
                    ' Retrieve pre-existing calculation
                    GetDPCalculation = mcolCalculations.Item(sKey)
                Else
                    'If defined in collection, remove the existing and replace
                    'with the new
                    If mbCOTUpdate = True AndAlso mcolCalculations.ContainsKey(sKey) Then
                        ' The old entry is removed before the new one is added, so only one
                        ' calculation holds this key.
                        mcolCalculations.Remove(sKey)
                    End If
                    AddCalculation(oCalcBase)
                    GetDPCalculation = oCalcBase
                End If

                ' Cleared after every call that reaches a known calculation type. A pending COT
                ' update therefore forces replacement only on the next request whose key already
                ' exists, and later calls reuse again. An unknown type returns before this line
                ' and leaves the flag set.
                mbCOTUpdate = False
            Finally
                moDataLock.ReleaseWriterLock()
            End Try
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: IsSymbolInVTFocusList
    'Purpose:   Check if symbol is in VT Focus List (recently accessed)
    '           or not.  Used to implement caching strategy for data feed.
    'Imports:   String Sybol, Country, Exchange, nSymbolType
    'Exports:   Boolean
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function IsSymbolInVTFocusList(ByVal sSymbol As String, _
                                          ByVal sCountry As String, ByVal sExchange As String, _
                                          ByVal nSymbolType As VTBase80.enuSymbolType) As Boolean
        Dim sName As String = String.Empty

        Try
            ' Membership is decided by the manager against the list named "VTFocusList"; this
            ' instance adds nothing of its own to the check.
            Return moDPMgr.InList("VTFocusList", sSymbol, sCountry, sExchange, nSymbolType)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    Public Overrides Function GetDPEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short) As VTBase80.CNSDPBase
        Dim sName As String = String.Empty

        Try
            ' bKeepReference is always False on this path; call GetDPExEx directly to have the
            ' manager keep a reference.
            Return GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, nPeriodicity, nCompression, False)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: GetDPExEx
    'Purpose:   Retrieve a specific time series (Daily, Weekly, and so forth)
    '           and COMPRESSION using the data maintained by the OTDPMgr
    '           collection object.
    'Imports:   sSymbol         The symbol of the market.
    '           sCountry        The incorporating country.
    '           sExchange       The incorporating exchange.
    '           nSymbolType     The type of market.
    '           nPeriodicity    The periodicity  of the new time series.
    '           nCompression    The compression scalar for the periodicity.
    '           bKeepReference  Passed to the manager to keep a reference
    '                           to the resource.
    'Exports:   CNSDPBase   The derived instance of CNSDPBase.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetDPExEx(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, _
            ByVal nSymbolType As VTBase80.enuSymbolType, ByVal nPeriodicity As VTBase80.enuPeriodicity, ByVal nCompression As Short, _
            ByVal bKeepReference As Boolean _
    ) As VTBase80.CNSDPBase
        Dim sName As String = String.Empty

        Try
            ' True only when the requested market is this one: symbol, country and exchange are
            ' compared case-insensitively and the symbol type must match exactly. And evaluates
            ' all four comparisons; none short-circuits.
            Dim bKeepInternalRef As Boolean = StrComp(sSymbol, msSymbol, CompareMethod.Text) = 0 And _
                            StrComp(sCountry, msCountry, CompareMethod.Text) = 0 And _
                            StrComp(sExchange, msExchange, CompareMethod.Text) = 0 And _
                            nSymbolType = mnSymbolType
            ' Always describes this instance's own market, whatever market is requested.
            Dim tSymbol As VTBase80.tSymbol
            tSymbol.sSymbol = msSymbol
            tSymbol.sCountry = msCountry
            tSymbol.sExchange = msExchange
            tSymbol.nSymbolType = mnSymbolType
            Return moDPMgr.GetDPExEx(sSymbol, sCountry, sExchange, nSymbolType, tSymbol, nPeriodicity, nCompression, bKeepInternalRef, bKeepReference)
        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Project:   VTVotingEngine80
    'Object:    CDP()
    'Procedure: Initialize
    'Purpose:   Initialize the data series.
    'Imports:   sSymbol             The symbol used to identify the market.
    '           sCountry            The incorporating country.
    '           sExchange           The incorporating exchange.
    '           nSymbolType         The type of market.
    '           dTickSize           The minimum price increment.
    '           oPeriod             Defines the time frame to be loaded.
    '           oTradePeriod        Defines the trading period of the market.
    '           oDPMgr              Reference to OTDPMgr which manages resources used by this DP.
    'Exports:   None
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub Initialize(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As VTBase80.enuSymbolType, ByVal dTickSize As Double, ByVal oPeriod As VTBase80.IPeriod, ByVal oTradePeriod As VTBase80.INSTradePeriodPC, ByVal oDPMgr As VTBase80.IOTDPMgr, ByVal oCOTCmdtyData As VTBase80.CCOTCommodityDataBase, ByVal oSeasonalityData As VTBase80.CSeasonalityBase, ByVal bSetTradePeriodDP As Boolean)
        'Option to set TradePeriod DP
        Dim sName As String = String.Empty

        Try
            InitializeInternal(sSymbol, sCountry, sExchange, nSymbolType, dTickSize, oPeriod, oTradePeriod, oDPMgr, oCOTCmdtyData, oSeasonalityData, bSetTradePeriodDP)

        Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
            modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
        End Try
    End Sub

#End Region

#Region "Property Procedures and Descendant Methods"

    'Property Get to fetch number of records set by Initialize
    Public Overrides ReadOnly Property NumRec() As Integer
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mlNumRec
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property Open(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    ' nRec indexes the loaded arrays directly. A value outside them throws
                    ' IndexOutOfRangeException, which meets the catch filter like any other
                    ' failure; the same holds for every indexed property below.
                    Return mafOpen(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property High(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mafHigh(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property Low(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mafLow(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property Close(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mafClose(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property Volume(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mafVolume(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property OpenInt(ByVal nRec As Integer) As Single
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return mafOpenInt(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property [Date](ByVal nRec As Integer) As Date
        Get
            Dim sName As String = String.Empty

            Try
                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return madDate(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    'Methods and properties below are being set in the initialize method.
    Public Overrides ReadOnly Property CloseDate(ByVal nRec As Integer) As Date
        Get
            Dim sName As String = String.Empty

            Try
                ' Checked before the lock is taken, so this throw needs no release.
                If moPeriod.TimeBased Then Throw New ApplicationException("CloseDate: Close bar date not valid for time-based timeframes.")

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    Return madCloseDate(nRec)
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try

        End Get
    End Property

    Public Overrides Property ProfitData() As VTBase80.IProfitData
        Get
            Dim sName As String = String.Empty

            Try
                Return moProfitData
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get

        Set(ByVal oProfitData As VTBase80.IProfitData)
            moProfitData = oProfitData
        End Set
    End Property

    Public Overrides Property OptionData() As VTBase80.IOptionable
        Get
            Dim sName As String = String.Empty

            Try
                Return moOptionData
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get

        Set(ByVal Value As VTBase80.IOptionable)
            moOptionData = Value
        End Set
    End Property

    Public Overrides ReadOnly Property SupportsOptions() As Boolean
        Get
            Dim sName As String = String.Empty

            Try
                ' No option data means no option support, not an error.
                If moOptionData Is Nothing Then Return False
                Return moOptionData.SupportsOptions
            Catch exc As Exception When modOTError.FilterNativeException(IntPtr.Zero, sName)
                modOTError.LogError(exc, Err.Number, Err.Description, exc.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sName, False)
            End Try
        End Get
    End Property

#End Region

End Class
