' Keeps the strategy manager's timeframe selection, test and profit settings, training and
' test-period dates, signal query cleanup, dynamic-optimization warning, symbol gathering and
' fixed block descriptors. The test settings and the two dates are read from and written to the
' shared profile INI object goProfileIni, while the warning's answer is kept in the global goIni.
' LoadTestSettings and SaveTestSettings must keep identical section and key names so that saved
' values round-trip. Each member runs inside a Try whose Catch filter calls FilterNativeException
' to fill sNativeInfo and then logs through LogError. When an error is caught there, a function
' returns its type's default value: Nothing, False, 0 or Date.MinValue.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80

Partial Public Class CStrategyManager
    Inherits VTBase80.CStrategyBlockBase

    Implements VTUtility80.IStrategyManager

    'Objects

    'Properties

    Private Const INI_ITEM_DATE_TRAINING As String = "NeuralNetwork Training Date"
    ''' <summary>
    ''' Section shared by TrainingDate and DateTestPeriod, so both dates sit together in the profile
    ''' INI.
    ''' </summary>
    Private Const INI_SECT_TODO As String = "To Do List"

    ''' <summary>
    ''' Builds a display string for a strategy's selected timeframes: "ALL" when the all-periods
    ''' flag is set, "NONE" when no timeframes are stored, or otherwise a comma-separated list of
    ''' each period's short description in the stored order.
    ''' </summary>
    Public Function GetTimeFrameDescription(ByVal sStrategy As String) As String Implements VTUtility80.IStrategyManager.GetTimeFrameDescription

        Dim i As Integer
        Dim nCnt As Integer
        Dim nPeriodicity() As enuPeriodicity
        Dim nCompression() As Short
        Dim oPeriod As CPeriod
        Dim bAllPeriods As Boolean
        Dim sStr As String
        Dim sNativeInfo As String = String.Empty

        Try
            sStr = vbNullString
            ' LoadStrategyTimeFrames fills the two arrays ByRef and returns how many entries are
            ' valid, so indexes 0 to nCnt-1 of nPeriodicity and nCompression describe the same
            ' timeframe.
            nCnt = LoadStrategyTimeFrames(sStrategy, bAllPeriods, nPeriodicity, nCompression)

            ' The all-periods flag is tested first, so the arrays are ignored whenever it is set,
            ' even if they hold entries.
            If (bAllPeriods = True) Then
                sStr = "ALL"
            ElseIf (nCnt > 0) Then
                For i = 0 To nCnt - 1
                    oPeriod = CProfile.GetPeriod(nPeriodicity(i), nCompression(i))

                    ' The separator is prepended only from the second item on, so three periods a,
                    ' b and c give "a, b, c" with no leading or trailing comma.
                    sStr = CStr(IIf(i > 0, sStr & ", ", "")) & oPeriod.XShortDescriptionTL

                Next
            Else
                sStr = "NONE"
            End If

            GetTimeFrameDescription = sStr

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Explicit interface member that forwards to the public method, so callers through
    ''' IStrategyManager and direct callers share one implementation.
    ''' </summary>
    Private Function IVTUtilityStrategy_IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean Implements VTUtility80.IStrategyManager.IsTimeFrameEnabledForStrategy
        IVTUtilityStrategy_IsTimeFrameEnabledForStrategy = Me.IsTimeFrameEnabledForStrategy(sStrategy, nPeriodicity, nCompression)
    End Function

    'Given the strategy name and a timeframe descriptor, indicate if a brain should be created for the timeframe given
    Public Function IsTimeFrameEnabledForStrategy(ByVal sStrategy As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Boolean
        'if ALL is selected for a strategy, then return true
        'if ALL is not selected check for this time frame for a specific strategy
        'if ALL is not selected, check if the maximum periodicity is within the hourly range 
        '- base the decision in losing intraday data after 1 month in IB instead of end of day time frames

        Dim oPeriod As CPeriod
        ' Set when any period in mcolPeriods has an intraday base periodicity; it decides whether
        ' the requested period is flagged for GetTimeFrameEnabled.
        Dim bIntradayPresent As Boolean
        Dim bIsIntradayPeriod As Boolean
        Dim sNativeInfo As String = String.Empty

        Try
            ' The scan stops at the first intraday period, because one is enough to set the flag.
            For Each oPeriod In mcolPeriods.Values
                If (CPeriod.IsIntradayPeriodicity(oPeriod.BasePeriodicity) = True) Then
                    bIntradayPresent = True
                    Exit For
                End If
            Next

            oPeriod = CProfile.GetPeriod(nPeriodicity, nCompression)
            If (bIntradayPresent = False) Then
                ' The intraday flag can only become True when no configured period is intraday;
                ' otherwise it stays False for every request.
                bIsIntradayPeriod = (oPeriod.Periodicity = CType(2, enuPeriodicity))
            End If

            ' The timeframe counts as enabled if its own description is enabled for the strategy
            ' or if the strategy's "ALL" entry is. OrElse skips the "ALL" lookup when the specific
            ' one already returns True.
            IsTimeFrameEnabledForStrategy = GetTimeFrameEnabled(sStrategy, oPeriod.Description, bIsIntradayPeriod) OrElse _
                    GetTimeFrameEnabled(sStrategy, "ALL", False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Removes every query definition in the profile database whose name contains "SignalStats" or
    ''' "MasterStrategySignals". It does nothing when no profile database is open.
    ''' </summary>
    Public Sub KillSignalQueries()

        Dim n As Integer
        Dim sNativeInfo As String = String.Empty

        Try
            If (goGlobals.gdbProfile Is Nothing) Then Exit Sub

            ' Walks the collection from the last index down, because a deletion shifts the items
            ' that follow it. A forward loop would skip entries and run past the shrinking end.
            For n = goGlobals.gdbProfile.QueryDefs.Count - 1 To 0 Step -1
                ' CompareMethod.Text makes the match case-insensitive, and a result above zero
                ' means the text appears anywhere in the name.
                If (InStr(1, goGlobals.gdbProfile.QueryDefs.Item(n).Name, "SignalStats", CompareMethod.Text) > 0) Then
                    goGlobals.gdbProfile.QueryDefs.Delete(goGlobals.gdbProfile.QueryDefs.Item(n).Name)
                ElseIf (InStr(1, goGlobals.gdbProfile.QueryDefs.Item(n).Name, "MasterStrategySignals", CompareMethod.Text) > 0) Then
                    goGlobals.gdbProfile.QueryDefs.Delete(goGlobals.gdbProfile.QueryDefs.Item(n).Name)
                End If
            Next n

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    'returns the date of the last training for all periodicities
    Public Function TrainingDate() As Date

        Dim sNativeInfo As String = String.Empty

        Try
            ' Date.MinValue is returned when the key is absent, so callers can treat that value as
            ' "no training recorded".
            TrainingDate = modUtilityMain.goProfileIni.LoadData(INI_SECT_TODO, INI_ITEM_DATE_TRAINING, Date.MinValue)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Reads the test and profit settings from the profile INI into the ByRef arguments, using a
    ''' default for each key that is missing. If a read fails partway, the arguments already read
    ''' hold new values and the rest keep the caller's values.
    ''' </summary>
    Public Sub LoadTestSettings(ByRef bFloatingTestPeriod As Boolean, ByRef nBackTestPeriod As Integer, ByRef nForwardTestPeriod As Integer, ByRef oFixedPeriod As CPeriod, ByRef dFixedStartDate As Date, ByRef dFixedEndDate As Date, ByRef nProfitPerShare As enuCalculationMethod, ByRef fSlippage As Single, ByRef fEntryCommission As Single, ByRef fExitCommission As Single, ByRef bDontOptimize As Boolean, ByRef bOptimizedBackTest As Boolean)
        'Purpose: Returns data from the current .INI file

        Dim sNativeInfo As String = String.Empty

        Try
            bFloatingTestPeriod = modUtilityMain.goProfileIni.LoadData("Time Periods", "FloatingBacktest", True)
            ' Default back-test length is 250 and default forward-test length is 0.
            ' SaveTestSettings writes these to the same LenBT and LenFT keys.
            nBackTestPeriod = modUtilityMain.goProfileIni.LoadData("Time Periods", "LenBT", 250)
            nForwardTestPeriod = modUtilityMain.goProfileIni.LoadData("Time Periods", "LenFT", 0)

            Dim nCompression As Short
            Dim enumPeriodicity As enuPeriodicity
            ' The stored periodicity and compression, with defaults 4 and 1, are combined into a
            ' new CPeriod rather than loaded as one object.
            enumPeriodicity = modUtilityMain.goProfileIni.LoadData("Time Periods", "UpdatePeriodicity", 4)
            ' CShort raises an overflow error for a stored compression outside the Short range,
            ' which ends the remaining reads.
            nCompression = CShort(modUtilityMain.goProfileIni.LoadData("Time Periods", "UpdateCompression", 1))
            oFixedPeriod = New CPeriod(enumPeriodicity, nCompression)

            ' Both dates default to the current time when absent, so a new profile starts with an
            ' empty fixed window.
            dFixedStartDate = modUtilityMain.goProfileIni.LoadData("Time Periods", "FixedStartDate", Now)
            dFixedEndDate = modUtilityMain.goProfileIni.LoadData("Time Periods", "FixedEndDate", Now)

            ' Option Strict Off lets the LoadData results be assigned straight to the enum and
            ' Single arguments without explicit casts.
            nProfitPerShare = modUtilityMain.goProfileIni.LoadData("Profit Calculation", "CalculationMethod", 0)
            fSlippage = modUtilityMain.goProfileIni.LoadData("Profit Calculation", "Slippage", 0.02F)
            fEntryCommission = modUtilityMain.goProfileIni.LoadData("Profit Calculation", "EntryCommission", 0.01F)
            fExitCommission = modUtilityMain.goProfileIni.LoadData("Profit Calculation", "ExitCommission", 0.01F)

            ' The INI key names here differ from the parameter names, so a rename must change
            ' these keys and those in SaveTestSettings together.
            bDontOptimize = modUtilityMain.goProfileIni.LoadData("Time Periods", "DontTestOpenPositions", False)
            bOptimizedBackTest = modUtilityMain.goProfileIni.LoadData("Time Periods", "DynamicBacktest", False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the same keys that LoadTestSettings reads. Enums and the compression are stored as
    ''' Integer so they read back against the integer defaults.
    ''' </summary>
    Public Sub SaveTestSettings(ByVal bFloatingTestPeriod As Boolean, ByVal nBackTestPeriod As Integer, ByVal nForwardTestPeriod As Integer, ByVal oFixedPeriod As CPeriod, ByVal dFixedStartDate As Date, ByVal dFixedEndDate As Date, ByVal nProfitPerShare As enuCalculationMethod, ByVal fSlippage As Single, ByVal fEntryCommission As Single, ByVal fExitCommission As Single, ByVal bDontOptimize As Boolean, ByVal bOptimizedBackTest As Boolean)
        'Purpose: Saves data to the current .INI file

        Dim sNativeInfo As String = String.Empty

        Try
            modUtilityMain.goProfileIni.SaveData("Time Periods", "FloatingBacktest", bFloatingTestPeriod)
            modUtilityMain.goProfileIni.SaveData("Time Periods", "LenBT", nBackTestPeriod)
            modUtilityMain.goProfileIni.SaveData("Time Periods", "LenFT", nForwardTestPeriod)

            ' oFixedPeriod must not be Nothing. Otherwise the error stops the save after the three
            ' earlier keys have been written, leaving the INI partly updated.
            modUtilityMain.goProfileIni.SaveData("Time Periods", "UpdatePeriodicity", CInt(oFixedPeriod.Periodicity))
            modUtilityMain.goProfileIni.SaveData("Time Periods", "UpdateCompression", CInt(oFixedPeriod.Compression))

            modUtilityMain.goProfileIni.SaveData("Time Periods", "FixedStartDate", dFixedStartDate)
            modUtilityMain.goProfileIni.SaveData("Time Periods", "FixedEndDate", dFixedEndDate)

            modUtilityMain.goProfileIni.SaveData("Profit Calculation", "CalculationMethod", CInt(nProfitPerShare))
            modUtilityMain.goProfileIni.SaveData("Profit Calculation", "Slippage", fSlippage)
            modUtilityMain.goProfileIni.SaveData("Profit Calculation", "EntryCommission", fEntryCommission)
            modUtilityMain.goProfileIni.SaveData("Profit Calculation", "ExitCommission", fExitCommission)

            modUtilityMain.goProfileIni.SaveData("Time Periods", "DontTestOpenPositions", bDontOptimize)
            modUtilityMain.goProfileIni.SaveData("Time Periods", "DynamicBacktest", bOptimizedBackTest)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Property ChangedBackTest() As Date
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                'make sure that the date isn't in the future
                If (mdChangedBackTest > Now) Then mdChangedBackTest = Now

                ' The future-date clamp above writes back into mdChangedBackTest, so once a read
                ' has happened the stored future value is replaced by that moment's time.
                ChangedBackTest = mdChangedBackTest

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dValue As Date)
            ' The setter stores any date unchanged; the clamp is applied only on read.
            mdChangedBackTest = dValue
        End Set
    End Property

    'Date for the current selected test period (as opposed to the last test period)
    Public Property DateTestPeriod() As Date
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                ' Read from the INI on every access with no caching, and Date.MinValue is returned
                ' when nothing has been saved.
                DateTestPeriod = modUtilityMain.goProfileIni.LoadData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, Date.MinValue)

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal dValue As Date)
            ' Written straight to the INI, so the next Get returns it without a separate save.
            modUtilityMain.goProfileIni.SaveData(INI_SECT_TODO, INI_ITEM_DATE_TEST_PERIOD, dValue)
        End Set
    End Property

    Public Sub RefreshProfile()

        Dim sNativeInfo As String = String.Empty

        Try
            ' Skips the reload when the profile INI object has not been created, so calling this
            ' early does not fail.
            If (modUtilityMain.goProfileIni Is Nothing) = False Then
                modUtilityMain.goProfileIni.Reload()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' Returns True when the caller should stop. It returns False at once if dynamic optimization
    ''' is not in effect. Otherwise it either shows a confirmation dialog or reuses the answer
    ''' stored in the global INI when the user has turned the dialog off.
    ''' </summary>
    Public Function WarnAboutDynamicOptimizationPerformance(ByVal nForwardTest As Integer, ByVal bForce As Boolean) As Boolean
        'nForwardTest=-1 then it is automatic

        Dim fMsg As frmConfirm
        Dim bShow As Boolean
        Dim bProceed As Boolean
        Dim eRet As System.Windows.Forms.DialogResult
        Dim sNativeInfo As String = String.Empty

        Try
            If HasDynamicOptimizationSetings(nForwardTest) = False Then
                WarnAboutDynamicOptimizationPerformance = False
                Exit Function
            End If

            ' Both values default to True, so the dialog appears the first time. If it is later
            ' switched off, the stored Proceed answer is reused without asking again.
            bShow = goGlobals.goIni.LoadData("DynOptPerformanceWarning", "ShowWarning", True)
            bProceed = goGlobals.goIni.LoadData("DynOptPerformanceWarning", "Proceed", True)

            If bShow = True Then
                fMsg = New frmConfirm
                fMsg.Initialize(TL("Dynamic Optimization Warning"), TL("Dynamic optimization and a forward test period has been detected. This will significantly increase the amount of time of your analysis."), TL("Do you want to proceed?"))
                eRet = fMsg.ShowDialog
                ' The dialog's show-again choice is read back into bShow after the dialog closes,
                ' then saved, which decides whether later calls ask again.
                fMsg.GetValues(bShow)

                ' Any result other than Yes, including closing the dialog, counts as not
                ' proceeding and is stored as such.
                bProceed = (eRet = System.Windows.Forms.DialogResult.Yes)
                goGlobals.goIni.SaveData("DynOptPerformanceWarning", "ShowWarning", bShow)
                goGlobals.goIni.SaveData("DynOptPerformanceWarning", "Proceed", bProceed)

                fMsg.Dispose()
            End If

            ' Inverted because the function reports "stop", not "proceed". For example, a stored
            ' Proceed of True returns False.
            WarnAboutDynamicOptimizationPerformance = Not bProceed

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Decides whether dynamic optimization with a forward test applies. A negative nForwardTest
    ''' means automatic and defers to the profile's analyze settings, zero means no, and any
    ''' positive value means yes. For example, -1 with a floating back test and nLenFT = 20 gives
    ''' True.
    ''' </summary>
    Public Function HasDynamicOptimizationSetings(ByVal nForwardTest As Integer) As Boolean
        'nForwardTest=-1 then it is automatic

        Dim tSettings As TypeAnalyzeSettings
        Dim sNativeInfo As String = String.Empty

        Try
            If nForwardTest < 0 Then
                ' GetAnalyzeSettings fills tSettings ByRef. Only its floating-backtest flag and
                ' forward length are checked here.
                modUtilityMain.goProfile.GetAnalyzeSettings(Nothing, enuPeriodicity.enuPeriodInvalid, 0, tSettings)
                ' Both conditions must hold for True: a floating back test and a forward-test
                ' length above zero.
                If (tSettings.bFloatingBacktest = False) OrElse (tSettings.nLenFT <= 0) Then
                    HasDynamicOptimizationSetings = False
                    Exit Function
                End If
            ElseIf nForwardTest = 0 Then
                HasDynamicOptimizationSetings = False
                Exit Function
            End If

            HasDynamicOptimizationSetings = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Joins the symbols reported by every strategy into one array, in collection order, growing
    ''' the buffer as needed and trimming it to the exact count at the end.
    ''' </summary>
    Public Function GetBlockSymbols() As String()
        'Purpose: Serialize all the symbols out

        Dim nCnt As Integer
        Dim sSymbols() As String
        Dim sTempSym() As String
        Dim oStrat As CStrategyMain
        Dim sNativeInfo As String = String.Empty

        Try
            nCnt = 0
            ' ReDim takes an upper bound, so two strategies give 31 slots as a first guess of
            ' about fifteen symbols per strategy.
            ReDim sSymbols(mcolStrategies.Count * 15)
            'go through the strategies and get the symbols
            For Each oStrat In mcolStrategies.Values

                sTempSym = oStrat.GetBlockSymbols

                If (sTempSym IsNot Nothing) Then

                    ' Grows only when the next copy would not fit. For example, with nCnt = 28, 5
                    ' new symbols and 31 slots, the upper bound becomes 32, which gives exactly 33
                    ' slots.
                    If (nCnt + sTempSym.Length > sSymbols.Length) Then ReDim Preserve sSymbols(nCnt + sTempSym.Length - 1)
                    sTempSym.CopyTo(sSymbols, nCnt)
                    nCnt = nCnt + sTempSym.Length

                End If
            Next

            ' Trims the unused slots. When no strategy returns symbols, nCnt is 0 and the upper
            ' bound of -1 gives an empty array rather than Nothing.
            ReDim Preserve sSymbols(nCnt - 1)

            GetBlockSymbols = sSymbols

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Uses the runtime type, so a derived class reports its own full type name.
    ''' </summary>
    Public Overrides Function Name() As String
        Dim sNativeInfo As String = String.Empty

        Try
            Name = Me.GetType.ToString

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function Description() As String
        Dim sNativeInfo As String = String.Empty

        Try
            Description = "Manages multiple strategies."

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    Public Overrides Function LongDescription() As String
        Dim sNativeInfo As String = String.Empty

        Try
            LongDescription = "Manages multiple strategies, able to determine the best strategy."

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Constant block descriptors: the manager reports no symbol of its own, timeframe 0, and False
    ''' for multiple connections, tracks, vote and filters.
    ''' </summary>
    Public Overrides ReadOnly Property Symbol() As String
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Symbol = ""

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property Timeframe() As Integer
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                Timeframe = 0

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' False means the block does not accept more than one connection.
    ''' </summary>
    Public Overrides ReadOnly Property AcceptsMultipleConnections() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                AcceptsMultipleConnections = False

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasTracks() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                HasTracks = False

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The manager does not report a vote of its own.
    ''' </summary>
    Public Overrides ReadOnly Property HasVote() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                HasVote = False

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property HasFilters() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty

            Try
                HasFilters = False

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeInfo)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

End Class
