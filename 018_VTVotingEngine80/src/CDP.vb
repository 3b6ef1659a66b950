' Stores one symbol's bar series as parallel arrays (open, high, low, close, volume, open
' interest, dates, close dates and TBO values), all guarded by one ReaderWriterLock. AddBar writes
' under the writer lock, either appending a bar or overwriting the newest bar when its TBO
' matches. The Arr* accessors return copies under the reader lock. Calculations are kept in a
' sorted list keyed by their unique ID and run once as soon as they are added, and the ATR members
' read results through GetDPCalculation. Date/TBO conversion uses this series' own trade period
' when periodicity and compression match and otherwise asks the data point manager. Any exception
' the native-exception filter accepts is logged, and the member then returns its type's default
' value (Nothing, 0 or False).
Option Strict Off
Option Explicit On

Imports System.Threading
Imports System.Runtime.InteropServices
Imports VTBase80
Imports C1.Win.C1TrueDBGrid
Imports VTUtility80
Imports VTSystems80
<ComClass("DB3FC111-E028-40C1-94DF-8AB1170A5BD9", "0D8942EB-F644-4642-8762-0A80EF4CB5CB")> _
Partial Public Class CDP
    Inherits COTDPBase
    Implements IDisposable
    ''' <summary>
    ''' One second as a fraction of a day in the Date/OLE day scale: 1 / 86400 =
    ''' 1.1574074074074073E-05, so adding it to a date moves it forward one second.
    ''' </summary>
    Const DATE_SECOND As Double = 1.1574074074074073E-05 '1 second
    Const RANGELIMIT As Single = 0.5!
    '
    Private Const SPREAD_OP_NONE As Integer = 0
    Private Const SPREAD_OP_ADDAB As Integer = 1
    Private Const SPREAD_OP_SUBAB As Integer = 2
    Private Const SPREAD_OP_SUBBA As Integer = 3
    Private Const SPREAD_OP_MULTAB As Integer = 4
    Private Const SPREAD_OP_DIVAB As Integer = 5
    Private Const SPREAD_OP_DIVBA As Integer = 6
    Private Const DEF_CC_DP_SIZE As Integer = 200

    '====================================================================================
    '   Constructor specific variable declarations 
    '====================================================================================

    'general info
    Private msSymbol As String
    Private msCountry As String
    Private msExchange As String
    Private mnSymbolType As enuSymbolType
    ''' <summary>
    ''' Tick size used only for CACHE, BARRONS and ECONOMIC symbol types, which TickSize answers
    ''' from here instead of from the trade period object.
    ''' </summary>
    Private mdTickSize As Double

    '   variable declarations for Primary Data Point
    Private msName As String
    Private msGroup As String
    Private mfCalcParam As Single
    Private mnCalcParamUnit As enuPriceUnit
    Private mnCalcATRPeriods As Integer

    Private mfUserParam1 As Single


    '====================================================================================
    '   "Helper" object references are seen as private because their interface has
    '    already been provided through property.
    '====================================================================================

    'Reference to helper objects


    'Part of Multi-Dimensional DP 
    Private moPeriod As IPeriod
    ''' <summary>
    ''' Trade period matching this series' own periodicity and compression; the conversion members
    ''' reuse it when the requested periodicity and compression equal its own, instead of asking
    ''' moDPMgr.
    ''' </summary>
    Private moTradePeriodPC As INSTradePeriodPC
    ''' <summary>
    ''' Supplies trade periods for the same symbol, country and exchange at other periodicities or
    ''' compressions.
    ''' </summary>
    Private moDPMgr As IOTDPMgr
    Private moCOTCmdtyData As CCOTCommodityDataBase 'CCOTCommodityData
    Private moSeasonalityData As CSeasonalityBase 'CSeasonalityData
    Private moProfitData As IProfitData
    Private moOptionData As IOptionable
    '
    'one time initialized flag
    Private mbOHLC As Boolean = True
    Private mbOHLCCalculated As Boolean
    ''' <summary>
    ''' Set by UpdateCOTData whenever new COT data is stored.
    ''' </summary>
    Private mbCOTUpdate As Boolean
    ''' <summary>
    ''' Capacity requested from ResizeArrays when the first bar is appended to an empty series;
    ''' InitialSize changes it, so a new value only matters before that first append.
    ''' </summary>
    Private mnInitialSize As Integer = 100
    Private mbFilterBadTicks As Boolean
    '
    'Data Point Arrays
    ' arr members should never change lowerbound from 0
    Private moDataLock As New ReaderWriterLock()
    ''' <summary>
    ''' Count of filled bar slots; the arrays can be larger than this, so index mlNumRec - 1 is the
    ''' newest bar and UBound(madDate) + 1 is the capacity.
    ''' </summary>
    Private mlNumRec As Integer

    'Arrays for DataPoint and Any Cyclic DataPoint
    Private mafOpen() As Single
    Private mafHigh() As Single
    Private mafLow() As Single
    Private mafClose() As Single
    Private mafVolume() As Single
    Private madDate() As Date
    ''' <summary>
    ''' AddBar fills this only for periods that are not time based, where it copies the bar's own
    ''' date.
    ''' </summary>
    Private madCloseDate() As Date
    Private mafOpenInt() As Single
    ''' <summary>
    ''' TBO of each bar, compared by AddBar against the incoming TBO before the newest bar may be
    ''' overwritten.
    ''' </summary>
    Private malTBO() As Integer         'DPs from subhourly (since 9/20/12) but other times as well can have same TBO closes

    'Calculation object collection
    Private mbDirty As Boolean  'arrays have changed.
    ''' <summary>
    ''' Keyed by each calculation's UniqueID; SortedList.Add throws on a duplicate key, so a
    ''' calculation with an ID already present is not added or recalculated.
    ''' </summary>
    Private mcolCalculations As New SortedList
    Private mdLastCalcDate As Date
    Private mdOpenCalcDate As Date
    Private mbUseOHLCForNTB As Boolean


    '===================================================
    ' spread specific variable declarations 
    '===================================================

    'for SPREAD only -- pair trader pair.  Pair traders will be the spread DP and non pair traders will be the component symbol
    Private moDp1 As IOTDP
    Private moDP2 As IOTDP
    Private mfPairWt1 As Single
    Private mfPairWt2 As Single
    Private mafRatios() As Single
    Private mnSpreadoperator As enuSpreadOperation

    Private mbPairTrader As Boolean
    'collection of child DataPoints
    Private mcolChildDPs As Dictionary(Of String, CDP)

    ''' <summary>
    ''' Only swaps the stored reference and raises the update flag; no lock is taken and nothing is
    ''' recalculated here.
    ''' </summary>
    Public Overrides Sub UpdateCOTData(ByVal oCOTData As CCOTCommodityDataBase)
        Dim sTag As String = String.Empty
        Try
            moCOTCmdtyData = oCOTData
            mbCOTUpdate = True
            '

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Sub

    ''' <summary>
    ''' With bLastBar False the bar is appended as a new slot; with bLastBar True the OHLC, volume
    ''' and open interest of the existing newest bar are overwritten, but only if that bar's TBO
    ''' equals lTBO, so the date and TBO of an updated bar never change.
    ''' </summary>
    Public Overrides Sub AddBar(ByVal dDate As Date, _
                       ByVal lTBO As Integer, _
                       ByVal fOpen As Single, _
                       ByVal fHigh As Single, _
                       ByVal fLow As Single, _
                       ByVal fClose As Single, _
                       ByVal fVolume As Single, _
                       ByVal fOpenInt As Single, _
                       ByVal bLastBar As Boolean)

        Dim sTag As String = String.Empty

        Try

            ' The lock is taken before the inner Try, so a timed-out acquire throws straight to
            ' the outer Catch without calling ReleaseWriterLock on a lock this thread does not
            ' hold.
            moDataLock.AcquireWriterLock(TIMEOUT)

            Try

                ' With mlNumRec = 0 this is ReDim malTBO(-1), a zero-length array, so the TBO
                ' lookup below and ArrTBO never see Nothing after the first call.
                If malTBO Is Nothing Then
                    ReDim malTBO(mlNumRec - 1)
                End If

                If bLastBar Then


                    ' Nothing to update in an empty series; Exit Sub still passes through the
                    ' Finally, so the writer lock is released.
                    If mlNumRec = 0 Then
                        Exit Sub
                    ElseIf malTBO(mlNumRec - 1) <> lTBO Then
                        Exit Sub
                    End If

                Else
                    ' Growth check: with 100 slots filled and UBound(madDate) = 99, 100 <= 99
                    ' fails and ResizeArrays is asked for mlNumRec + 32 = 132; while a free slot
                    ' remains, no resize happens.
                    If mlNumRec > 0 Then
                        'Increase size of arrays if necessary
                        If mlNumRec <= UBound(madDate) Then
                            'ok
                        Else
                            ResizeArrays(True, mlNumRec + 32)
                        End If
                    Else
                        ' First bar of an empty series: arrays are sized from mnInitialSize rather
                        ' than grown by 32.
                        ResizeArrays(False, mnInitialSize)
                    End If

                    ' The count is raised before the writes, so every index below is the new
                    ' newest slot, mlNumRec - 1.
                    mlNumRec = mlNumRec + 1
                    malTBO(mlNumRec - 1) = lTBO
                    madDate(mlNumRec - 1) = dDate

                    ' Time-based periods leave the close date of a new bar untouched here.
                    If Not moPeriod.TimeBased Then
                        madCloseDate(mlNumRec - 1) = dDate
                    End If
                End If
                'Putting the data into a structure
                mafOpen(mlNumRec - 1) = fOpen
                mafHigh(mlNumRec - 1) = fHigh
                mafLow(mlNumRec - 1) = fLow
                mafClose(mlNumRec - 1) = fClose
                mafVolume(mlNumRec - 1) = fVolume
                mafOpenInt(mlNumRec - 1) = fOpenInt

            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Sub

    ''' <summary>
    ''' Adding and calculating happen under one writer lock, so no reader can find the calculation
    ''' in the list before its first Calculate has finished. ReaderWriterLock lets the writer thread
    ''' also take reader locks, so Calculate can call this object's reader-locked members without
    ''' deadlocking.
    ''' </summary>
    Public Overrides Sub AddCalculation(ByVal oCalculation As CCalculationsBase)
        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireWriterLock(TIMEOUT)
            Try
                'AddCalculation and Calculate are atomic
                mcolCalculations.Add(oCalculation.UniqueID, oCalculation)
                oCalculation.Calculate(Me, 0)

            Finally
                moDataLock.ReleaseWriterLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a copy of the whole backing array, including capacity slots past mlNumRec, so
    ''' callers must bound loops by the bar count rather than the array length; edits to the copy
    ''' never reach the stored data.
    ''' </summary>
    Public Overrides Function ArrClose() _
    As Single()

        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafClose Is Nothing Then
                    ArrClose = Nothing
                    Exit Function
                Else

                    ' Clone of a Single array copies every value, so the copy stays valid after
                    ' later AddBar calls or resizes.
                    ArrClose = CType(mafClose.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Function

    ''' <summary>
    ''' Nothing until ratios have been stored in mafRatios; otherwise a copy of that array, as with
    ''' the price arrays.
    ''' </summary>
    Public Overrides Function ArrPairRatio() _
    As Single()

        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafRatios Is Nothing Then
                    ArrPairRatio = Nothing
                    Exit Function
                Else

                    ArrPairRatio = CType(mafRatios.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Function

    ''' <summary>
    ''' Copy of the bar dates; unused slots past mlNumRec hold the default Date.
    ''' </summary>
    Public Overrides Function ArrDate() _
    As Date()

        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If madDate Is Nothing Then
                    ArrDate = Nothing
                    Exit Function
                Else

                    ArrDate = CType(madDate.Clone(), Date())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

        End Try
    End Function

    Public Overrides Function ArrHigh() _
    As Single()


        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafHigh Is Nothing Then
                    ArrHigh = Nothing
                    Exit Function
                Else
                    ArrHigh = CType(mafHigh.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

        End Try
    End Function
    Public Overrides Function ArrLow() _
    As Single()

        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafLow Is Nothing Then
                    ArrLow = Nothing
                    Exit Function
                Else
                    ArrLow = CType(mafLow.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

        End Try
    End Function
    Public Overrides Function ArrOpen() _
    As Single()

        Dim sTag As String = String.Empty

        Try

            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafOpen Is Nothing Then
                    ArrOpen = Nothing
                    Exit Function
                Else
                    ArrOpen = CType(mafOpen.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

        End Try
    End Function
    ''' <summary>
    ''' Unlike the price accessors, this is a read-only property rather than a function, but it
    ''' follows the same locking and copy rule.
    ''' </summary>
    Public Overrides ReadOnly Property ArrOpenInt() _
    As Single()
        Get
            Dim sTag As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    If mafOpenInt Is Nothing Then
                        ArrOpenInt = Nothing
                        Exit Property
                    Else
                        ArrOpenInt = CType(mafOpenInt.Clone(), Single())
                    End If
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

            End Try
        End Get
    End Property
    ''' <summary>
    ''' Before the first append this can be a zero-length array rather than Nothing, because AddBar
    ''' creates malTBO empty when the series has no bars.
    ''' </summary>
    Public Overrides ReadOnly Property ArrTBO() _
    As Integer()
        Get
            Dim sTag As String = String.Empty

            Try

                moDataLock.AcquireReaderLock(TIMEOUT)
                Try
                    If malTBO Is Nothing Then
                        ArrTBO = Nothing
                        Exit Property
                    Else
                        ArrTBO = CType(malTBO.Clone(), Integer())
                    End If
                Finally
                    moDataLock.ReleaseReaderLock()
                End Try

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

            End Try
        End Get
    End Property
    Public Overrides Function ArrVolume() _
    As Single()

        Dim sTag As String = String.Empty

        Try
            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                If mafVolume Is Nothing Then
                    ArrVolume = Nothing
                    Exit Function
                Else
                    ArrVolume = CType(mafVolume.Clone(), Single())
                End If
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)

        End Try
    End Function
    'END OF CUSTOMIZATION FUNCTIONS
    '####################################################################

    'added v5.1

    Public Overrides ReadOnly Property ATR(nRec As Integer) As Single
        Get
            Dim sTag As String = String.Empty
            Try
                Dim oCalc As CCalculationsBase
                Dim alParam() As Single = New Single() {14}
                oCalc = GetDPCalculation(enuDPCalculationType.TMRAverageTrueRange, enuTerm.SHORT, alParam)
                ATR = oCalc.SingleData(CShort(0), nRec)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property
    Public ReadOnly Property ArrATR() As Single()
        Get
            Dim sTag As String = String.Empty
            Try
                Dim oCalc As CCalculationsBase
                Dim alParam() As Single = New Single() {14}
                oCalc = GetDPCalculation(enuDPCalculationType.TMRAverageTrueRange, enuTerm.SHORT, alParam)
                ArrATR = oCalc.ArraySingleData(CShort(0))
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Same as ATR with a caller-chosen period count, widened to Single in the parameter array,
    ''' e.g. lPeriods = 20 gives {20.0}; ATREx(n, 14) reads the same calculation as ATR(n).
    ''' </summary>
    Public Overrides ReadOnly Property ATREx(nRec As Integer, lPeriods As Integer) As Single
        Get
            Dim sTag As String = String.Empty
            Try
                Dim oCalc As CCalculationsBase
                Dim alParam() As Single = New Single() {lPeriods}
                oCalc = GetDPCalculation(enuDPCalculationType.TMRAverageTrueRange, enuTerm.SHORT, alParam)
                ATREx = oCalc.SingleData(CShort(0), nRec)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The identifier must be the same UniqueID that AddCalculation used as the key.
    ''' </summary>
    Public Overrides Function CalculationExist(ByVal sIdentifier As String) As Boolean
        Dim sTag As String = String.Empty

        Try


            moDataLock.AcquireReaderLock(TIMEOUT)
            Try
                CalculationExist = mcolCalculations.ContainsKey(sIdentifier)
            Finally
                moDataLock.ReleaseReaderLock()
            End Try

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Function

    Public Overrides ReadOnly Property Compression() As Short

        Get
            Dim sTag As String = String.Empty


            Try
                ' Taken from the period object, not from moTradePeriodPC.
                Compression = moPeriod.Compression

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property TickSize() As Double

        Get
            Dim sTag As String = String.Empty

            Try
                ' These three symbol types use the stored tick size; every other type defers to
                ' the trade period object.
                If mnSymbolType = enuSymbolType.CACHE OrElse mnSymbolType = enuSymbolType.BARRONS _
                   OrElse mnSymbolType = enuSymbolType.ECONOMIC Then
                    TickSize = mdTickSize
                Else
                    TickSize = moTradePeriodPC.TickSize
                End If

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property


    'added v6.23
    Public Overrides Property InitialSize() As Integer
        Get
            Dim sTag As String = String.Empty

            Try
                InitialSize = mnInitialSize

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get

        Set(ByVal Value As Integer)

            mnInitialSize = Value   'since 01/27/00
        End Set
    End Property

    ''' <summary>
    ''' A periodicity of -100 or Sequential means this series' own periodicity. Example: Sequential
    ''' with this series' compression resolves to moTradePeriodPC; the same periodicity with another
    ''' compression is fetched from moDPMgr for the same symbol, country and exchange.
    ''' </summary>
    Public Overrides Function ConvertDateToTBO(ByVal dDate As Date, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Integer
        Dim sTag As String = String.Empty

        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            If nPeriodicity = -100 Or nPeriodicity = enuPeriodicity.Sequential Then
                nPeriodicity = moPeriod.Periodicity
            End If

            With moTradePeriodPC

                If .Periodicity = nPeriodicity And _
                   .Compression = nCompression Then
                    oTradePeriodPC = moTradePeriodPC
                Else
                    ' A different period of the same instrument is obtained from the manager on
                    ' each call; nothing here caches it.
                    oTradePeriodPC = moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                End If
            End With

            ConvertDateToTBO = oTradePeriodPC.ConvertDateToTBO(dDate)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Function

    ''' <summary>
    ''' Inverse of ConvertDateToTBO, with the same substitution of -100 or Sequential by this
    ''' series' own periodicity and the same choice between the own and a manager-supplied trade
    ''' period.
    ''' </summary>
    Public Overrides Function ConvertTBOToDate(ByVal lTBO As Integer, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Dim sTag As String = String.Empty

        Try
            Dim oTradePeriodPC As INSTradePeriodPC

            If nPeriodicity = -100 Or nPeriodicity = enuPeriodicity.Sequential Then
                nPeriodicity = moPeriod.Periodicity
            End If

            With moTradePeriodPC
                If .Periodicity = nPeriodicity And _
                   .Compression = nCompression Then
                    oTradePeriodPC = moTradePeriodPC
                Else
                    oTradePeriodPC = moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                End If
            End With

            ConvertTBOToDate = oTradePeriodPC.ConvertTBOToDate(lTBO)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
        End Try
    End Function

    ''' <summary>
    ''' Unlike the conversion functions, no -100 or Sequential substitution is made, so such a
    ''' periodicity only matches if the own trade period reports that value; otherwise it is passed
    ''' straight to the manager.
    ''' </summary>
    Public Overrides ReadOnly Property TradePeriod(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) _
    As INSTradePeriodPC
        Get
            Dim sTag As String = String.Empty

            Try
                With moTradePeriodPC
                    If .Periodicity = nPeriodicity And .Compression = nCompression Then
                        TradePeriod = moTradePeriodPC
                    Else
                        TradePeriod = moDPMgr.GetTradePeriod(.Symbol, .Country, .Exchange, nPeriodicity, nCompression)
                    End If
                End With

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Country captured for this series; the manager lookups above read the country from
    ''' moTradePeriodPC instead.
    ''' </summary>
    Public Overrides ReadOnly Property Country() As String
        Get
            Dim sTag As String = String.Empty

            Try

                Country = msCountry

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sTag)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sTag, False)
            End Try
        End Get
    End Property

End Class
