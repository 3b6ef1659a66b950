Option Strict Off
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTUtility80
Imports VTProcess80

''' <summary>
''' ComClass exposes this class to COM under the given class and interface GUIDs; changing them
''' changes the identity COM clients bind to.
''' </summary>
<ComClass("7ACD13D1-6045-403B-B70F-1E66A1E7C5DF", "B8786A23-06BC-4758-B31B-9C7B08FEAEFB")> _
Public Class CSeasonalityModule
    Implements VTBase80.ISeasonalityModuleBase

    ''' <summary>
    ''' These codes are used as integer keys in each month's inner SortedList, next to the year
    ''' keys, and the Calculate routines write them as literals (1 quarterly, 2 monthly average, 3
    ''' std dev, 4 z-score, 5 normalized, 6 directional), so renumbering here must be matched there.
    ''' Real calendar years are far above 6, so the two kinds of key do not collide.
    ''' </summary>
    Enum enuSeasonalityStats
        enuQuarterly = 1
        enuMonthly = 2
        enuStdDev = 3
        enuZScore = 4
        enuDirectional = 6
        enuNormalized = 5
    End Enum
    ''' <summary>
    ''' Created lazily by ShowUI and set back to Nothing in FormClosed; Analyze and Dispose do
    ''' nothing while it is Nothing.
    ''' </summary>
    Private moFrm As frmSeasonality
    ''' <summary>
    ''' Kept so that a form created later by ShowUI gets the same parent window.
    ''' </summary>
    Private mnParentHandle As Integer

    Private mbMarketRelative As Boolean
    ''' <summary>
    ''' Used only when mbMarketRelative is set; GetDPRef resolves this text to a full symbol before
    ''' loading its daily data.
    ''' </summary>
    Private msRefSymbol As String = "$SPX"
    ''' <summary>
    ''' mnYearStart and mnYearEnd bound which years' returns are recorded and averaged; mnYearEnd
    ''' takes the clock's year when the object is built, and LoadSettings may overwrite both.
    ''' </summary>
    Private mnYearStart As Integer = 1990
    Private mnYearEnd As Integer = Now.Year
    ''' <summary>
    ''' When set, the normalized, std dev and z-score rows are appended below the year rows of the
    ''' table.
    ''' </summary>
    Private mbShowStats As Boolean

    ''' <summary>
    ''' The four colors are held, exposed through properties and persisted here; no calculation in
    ''' this class reads them.
    ''' </summary>
    Private moColorUpAbove As Color = Color.Green
    Private moColorUp As Color = Color.LightGreen
    Private moColorDown As Color = Color.LightSalmon
    Private moColorDownBelow As Color = Color.Red

    ''' <summary>
    ''' Both thresholds are persisted under ThresholdAvg and ThresholdDirectional and exposed
    ''' through properties of the same names.
    ''' </summary>
    Private mfThresholdAvg As Single = 0.03!    '   used for calculating quarterly/monthly seasonality value
    Private mfThresholdDirectional As Single = 0.75!    '   used for determine directional bias

    ' ********************************************************************************
    '   Initialize
    '   Returns:  nothing
    '   In:
    '       nParentHandle:  handle of the parent window
    '       bLoadSettings:  load the saved settings
    ' ********************************************************************************
    Public Sub Initialize(ByVal nParentHandle As Integer, ByVal bLoadSettings As Boolean) Implements ISeasonalityModuleBase.Initialize
        ' sTag is appended to the logged stack text after the exception filter runs; the same
        ' catch pattern recurs in every guarded member below.
        Dim sTag As String = String.Empty

        Try

            mnParentHandle = nParentHandle

            ' -- set parent form
            If Not moFrm Is Nothing Then
                ' Only when the form already exists: SetWindowLong with GWW_HWNDPARENT swaps its
                ' owner window to the new handle; a form created later gets the handle through
                ' ShowUI instead.
                SetWindowLong(moFrm.Handle.ToInt32, GWW_HWNDPARENT, nParentHandle)
            End If

            ' Each setting read falls back to the field's current value, so keys missing from the
            ' store keep the defaults declared above.
            If bLoadSettings Then LoadSettings()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Sub

    ' ********************************************************************************
    '   Analyze
    '   Returns:  nothing
    '   In:
    '       sSymbol:    (required) symbol to process
    '       sCountry:   (optional) country for the symbol
    '       sExchange: (optional)  exchange for the symbol
    '       nSymbolType:    (required)  -- see enuSymbolType
    '       bReloadData:    (required)  tells CSM whether to reload the data
    '   Purpose:    sets/resets the symbol and initiates the processing
    '               when the UI is shown
    ' ********************************************************************************
    Public Sub Analyze(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, ByVal bReloadData As Boolean) Implements ISeasonalityModuleBase.Analyze
        Dim sTag As String = String.Empty
        Dim colData As New SortedList(Of String, SortedList(Of Integer, Single))
        Dim dtSeasonality As DataTable
        Dim oDP As COTDPBase
        Dim oDPRef As CNSDPBase
        Dim oDPSeasonality As VTVotingEngine80.CDP
        Dim oData As VTProcess80.CRTData = Nothing
        Dim oDataRef As VTProcess80.CRTData = Nothing
        Dim sSymName As String
        Dim sSymSubGroup As String

        Try
            ' Analyze has nothing to show until ShowUI has created the form, so calling it earlier
            ' returns without loading anything.
            If moFrm Is Nothing Then Exit Sub

            goMouse.Busy()

            ' The table has Year, twelve month abbreviations and Annual, fourteen columns in all,
            ' which is the width every row array added later must match.
            dtSeasonality = InitSeasonality()

            ' Reference data is loaded once here and passed both to GetSeasonalityDP for the
            ' per-day relative series and to the CalculateYield overload that takes a reference
            ' DP; when not market-relative, oDPRef stays Nothing and both compute raw figures.
            If mbMarketRelative Then
                GetDPRef(msRefSymbol, oDataRef, oDPRef)
            End If

            ' Name, subgroup, data object, daily DP and seasonality DP all come back through ByRef
            ' parameters; with an empty symbol the call returns early with an empty daily
            ' seasonality DP and oData left Nothing.
            GetSeasonalityDP(sSymbol, sCountry, sExchange, nSymbolType, _
                sSymName, sSymSubGroup, _
                mnYearStart, mnYearEnd, bReloadData, oDPRef, oData, oDP, oDPSeasonality)

            '   calculate yield per year/month (raw or market-relative)
            CalculateYield(oDP, oDPRef, mnYearStart, mnYearEnd, mbMarketRelative, mbShowStats, colData)

            '   convert them to DataTable
            If Not oDP Is Nothing AndAlso _
                    oDP.NumRec > 1 Then
                ' Rows span the first through last year actually in the data, not
                ' mnYearStart..mnYearEnd, and need more than one bar. Years outside the chosen
                ' range get rows with only the year filled, because CalculateYieldRaw records
                ' nothing for them; e.g. data 1985–2024 with range 1990–2024 gives 40 year rows,
                ' the five from 1985 to 1989 blank.
                ConvertToDataTable(colData, dtSeasonality, oDP.Date(0).Year, oDP.Date(oDP.NumRec - 1).Year, mbShowStats)
            End If

            '   update the UI
            moFrm.UpdateInfo(sSymbol, sCountry, sExchange, nSymbolType, sSymName, sSymSubGroup, dtSeasonality, oData, oDPSeasonality)

            goMouse.Done()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try

    End Sub

    ' ********************************************************************************
    '   indMonthlySeasonality
    '   Returns:  TRUE if successful, FALSE otherwise
    '   In:
    '       oDP:    data object
    '       nStat:  statistic to return
    '       nYearStart: starting year
    '       nYearEnd:   ending year
    '       bMarketRelative:    calculate relative to the reference symbol
    '       sRefSymbol: reference symbol
    '       afMonths:   (out) array of monthly seasonality return
    ' ********************************************************************************
    Public Shared Function indMonthlySeasonality(ByVal oDP As CNSDPBase, ByVal nStat As enuSeasonalityStats, _
        ByVal nYearStart As Integer, ByVal nYearEnd As Integer, _
        ByVal bMarketRelative As Boolean, ByVal sRefSymbol As String, _
        ByRef afMonths() As Single) As Boolean

        Dim sTag As String = String.Empty
        Dim colData As New SortedList(Of String, SortedList(Of Integer, Single))
        Dim sMonth As String
        Dim nMonth As Integer

        Try
            ' ReDim to upper bound 12 gives 13 slots: slot 0 stays unused and slot n holds month
            ' n. It runs first, so the caller gets a zeroed array even when the function returns
            ' False.
            ReDim afMonths(12)

            ' With fewer than two bars no monthly return can be formed, so the array stays zeroed.
            If oDP Is Nothing OrElse _
                    oDP.NumRec <= 1 Then
                indMonthlySeasonality = False
                Exit Function
            End If

            ' Returns False without computing anything when the security object denies
            ' seasonality.
            If Not goSecurity.AuthorizedSeasonality() Then
                indMonthlySeasonality = False
                Exit Function
            End If

            InitDataStructure(colData)

            '   calculate yield per year/month (raw or market-relative)
            CalculateYield(oDP, nYearStart, nYearEnd, bMarketRelative, sRefSymbol, True, colData)

            ' Month keys are built with the same "MMM" format InitDataStructure uses, so lookups
            ' match within one run; nStat serves as the integer key, e.g. enuMonthly (2) copies
            ' each month's average return over the chosen years and enuDirectional (6) its up/down
            ' bias. Months lacking that key keep 0.
            For nMonth = 1 To 12
                With Now
                    sMonth = Format(New Date(.Year, nMonth, 1), "MMM")
                End With

                If colData.ContainsKey(sMonth) Then
                    If colData(sMonth).ContainsKey(nStat) Then
                        afMonths(nMonth) = colData(sMonth).Item(nStat)
                    End If
                End If
            Next

            ' Reached only after the loop completes; if an exception is caught and logged instead,
            ' the function keeps its default result of False.
            indMonthlySeasonality = True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Function

    ' ********************************************************************************
    '   ShowUI
    '   In:
    '       sSymbol:    symbol to process
    '       sCountry:   country for the symbol
    '       sExchange:  exchange for the symbol
    '       nSymbolType:    see enuSymbolType
    '   Purpose:    This will show the UI
    ' ********************************************************************************
    Public Sub ShowUI(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) Implements ISeasonalityModuleBase.ShowUI
        Dim sTag As String = String.Empty
        Try
            ' Built once and reused; the FormClosed handler releases it, so the first ShowUI after
            ' a close builds and parents a new form.
            If moFrm Is Nothing Then
                moFrm = New frmSeasonality
                moFrm.Initialize(mnParentHandle)
                AddHandler moFrm.FormClosed, AddressOf Me.FormClosed
            End If

            moFrm.Show()

            ' Passes bReloadData False, so daily data already in memory is used as it stands and
            ' only loaded when absent.
            Analyze(sSymbol, sCountry, sExchange, nSymbolType, False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Sub

#Region " interface "
    ' ********************************************************************************
    '   Dispose
    '   Returns:  nothing
    '   Purpose:    This will close the UI
    ' ********************************************************************************
    Public Sub Dispose() Implements ISeasonalityModuleBase.Dispose
        Dim sTag As String = String.Empty

        Try

            ' Closing raises the form's FormClosed event, whose handler clears moFrm and saves the
            ' settings.
            If Not moFrm Is Nothing Then moFrm.Close()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try

    End Sub

    ' ********************************************************************************
    '   FormClosed
    '   Returns:  nothing
    '   Purpose:    releases the form and saves the settings
    ' ********************************************************************************
    Private Sub FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs)
        Dim sTag As String = String.Empty

        Try

            If Not moFrm Is Nothing Then
                ' Unhooking and dropping the form leaves no stale reference, so the next ShowUI
                ' starts fresh; settings are saved only when a form was actually open.
                RemoveHandler moFrm.FormClosed, AddressOf Me.FormClosed
                moFrm = Nothing

                SaveSettings()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, True)

        End Try
    End Sub

    ' ********************************************************************************
    '   LoadSettings
    '   Returns:  nothing
    ' ********************************************************************************
    Public Sub LoadSettings()
        Dim sTag As String = String.Empty

        Try
            ' Every key lives in the SeasonalityModule section, and SaveSettings writes the same
            ' key names, so renaming a key means changing both sides.
            mbMarketRelative = goGlobals.goIni.LoadData("SeasonalityModule", "MarketRelative", mbMarketRelative)
            msRefSymbol = goGlobals.goIni.LoadData("SeasonalityModule", "RefSymbol", msRefSymbol)
            moColorUpAbove = goGlobals.goIni.LoadData("SeasonalityModule", "ColorUpAbove", moColorUpAbove)
            moColorUp = goGlobals.goIni.LoadData("SeasonalityModule", "ColorUp", moColorUp)
            moColorDown = goGlobals.goIni.LoadData("SeasonalityModule", "ColorDown", moColorDown)
            moColorDownBelow = goGlobals.goIni.LoadData("SeasonalityModule", "ColorDownBelow", moColorDownBelow)

            mfThresholdAvg = goGlobals.goIni.LoadData("SeasonalityModule", "ThresholdAvg", mfThresholdAvg)
            mfThresholdDirectional = goGlobals.goIni.LoadData("SeasonalityModule", "ThresholdDirectional", mfThresholdDirectional)

            mnYearStart = goGlobals.goIni.LoadData("SeasonalityModule", "YearStart", mnYearStart)
            mnYearEnd = goGlobals.goIni.LoadData("SeasonalityModule", "YearEnd", mnYearEnd)
            mbShowStats = goGlobals.goIni.LoadData("SeasonalityModule", "ShowStats", mbShowStats)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try

    End Sub

    ' ********************************************************************************
    '   SaveSettings
    '   Returns:  nothing
    ' ********************************************************************************
    Public Sub SaveSettings()

        Dim sTag As String = String.Empty

        Try

            ' Mirror of LoadSettings; it runs from FormClosed, so values set through the
            ' properties are stored when the window closes.
            goGlobals.goIni.SaveData("SeasonalityModule", "MarketRelative", mbMarketRelative)
            goGlobals.goIni.SaveData("SeasonalityModule", "RefSymbol", msRefSymbol)
            goGlobals.goIni.SaveData("SeasonalityModule", "ColorUpAbove", moColorUpAbove)
            goGlobals.goIni.SaveData("SeasonalityModule", "ColorUp", moColorUp)
            goGlobals.goIni.SaveData("SeasonalityModule", "ColorDown", moColorDown)
            goGlobals.goIni.SaveData("SeasonalityModule", "ColorDownBelow", moColorDownBelow)

            goGlobals.goIni.SaveData("SeasonalityModule", "ThresholdAvg", mfThresholdAvg)
            goGlobals.goIni.SaveData("SeasonalityModule", "ThresholdDirectional", mfThresholdDirectional)

            goGlobals.goIni.SaveData("SeasonalityModule", "YearStart", mnYearStart)
            goGlobals.goIni.SaveData("SeasonalityModule", "YearEnd", mnYearEnd)
            goGlobals.goIni.SaveData("SeasonalityModule", "ShowStats", mbShowStats)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Sub
#End Region

#Region " properties "
    ''' <summary>
    ''' Like the other setters below, this only stores the value; nothing is recalculated until the
    ''' next Analyze.
    ''' </summary>
    Public Property MarketRelative() As Boolean Implements ISeasonalityModuleBase.MarketRelative
        Get
            Dim sTag As String = String.Empty

            Try

                MarketRelative = mbMarketRelative

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal bMarketRelative As Boolean)
            mbMarketRelative = bMarketRelative
        End Set
    End Property

    Public Property ReferenceSymbol() As String Implements ISeasonalityModuleBase.ReferenceSymbol
        Get
            Dim sTag As String = String.Empty

            Try

                ReferenceSymbol = msRefSymbol

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal sRefSymbol As String)
            msRefSymbol = sRefSymbol
        End Set
    End Property

    Public Property ThresholdAvg() As Single
        Get
            Dim sTag As String = String.Empty

            Try

                ThresholdAvg = mfThresholdAvg

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal fThreshold As Single)
            mfThresholdAvg = fThreshold
        End Set
    End Property

    Public Property ThresholdDirectional() As Single
        Get
            Dim sTag As String = String.Empty

            Try

                ThresholdDirectional = mfThresholdDirectional

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal fThreshold As Single)
            mfThresholdDirectional = fThreshold
        End Set
    End Property

    Public Property ShowStats() As Boolean
        Get
            Dim sTag As String = String.Empty

            Try

                ShowStats = mbShowStats

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal bShowStats As Boolean)
            mbShowStats = bShowStats
        End Set
    End Property

    Public Property ColorUpAbove() As Color
        Get
            Dim sTag As String = String.Empty

            Try

                ColorUpAbove = moColorUpAbove

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal oColor As Color)
            moColorUpAbove = oColor
        End Set
    End Property

    Public Property ColorUp() As Color
        Get
            Dim sTag As String = String.Empty

            Try

                ColorUp = moColorUp

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal oColor As Color)
            moColorUp = oColor
        End Set
    End Property

    Public Property ColorDown() As Color
        Get
            Dim sTag As String = String.Empty

            Try

                ColorDown = moColorDown

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal oColor As Color)
            moColorDown = oColor
        End Set
    End Property

    Public Property ColorDownBelow() As Color
        Get
            Dim sTag As String = String.Empty

            Try

                ColorDownBelow = moColorDownBelow

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal oColor As Color)
            moColorDownBelow = oColor
        End Set
    End Property

    ' ********************************************************************************
    '   SetYearRange
    '   Returns:  TRUE if updated and need to reload data, FALSE otherwise
    '   In:
    '       nYearStart: start year
    '       nYearEnd:   end year
    ' ********************************************************************************
    Public Function SetYearRange(ByVal nYearStart As Integer, ByVal nYearEnd As Integer) As Boolean
        Dim sTag As String = String.Empty

        Try
            Dim bNeedUpdate As Boolean

            ' Start unchanged with a changed end gives False; any other case, including both
            ' unchanged, gives True. E.g. going from 1990–2020 to 1990–2024 gives False, to
            ' 1995–2020 gives True.
            If mnYearStart = nYearStart AndAlso _
                    mnYearEnd <> nYearEnd Then
                bNeedUpdate = False
            Else
                bNeedUpdate = True
            End If

            ' The fields change before CheckDataRequirements runs, because it counts bars from
            ' mnYearStart.
            mnYearStart = nYearStart
            mnYearEnd = nYearEnd

            ' Or does not short-circuit, so the data check, and the prompt it may show, runs even
            ' when bNeedUpdate is already True.
            SetYearRange = bNeedUpdate Or CheckDataRequirements()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try

    End Function

    ' ********************************************************************************
    '   YearStart
    '   In:
    '       nYear:  start year
    ' ********************************************************************************
    Public Property YearStart() As Integer
        Get
            Dim sTag As String = String.Empty

            Try

                YearStart = mnYearStart

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal nYear As Integer)
            mnYearStart = nYear

            ' A new start year changes how many daily bars are needed, so the data check and its
            ' possible prompt run here; its return value is dropped.
            CheckDataRequirements()
        End Set
    End Property

    ' ********************************************************************************
    '   YearEnd
    '   In:
    '       nYear:  end year
    ' ********************************************************************************
    Public Property YearEnd() As Integer
        Get
            Dim sTag As String = String.Empty

            Try

                YearEnd = mnYearEnd

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

            End Try
        End Get
        Set(ByVal nYear As Integer)
            ' No data check here: the bar count CheckDataRequirements needs runs from the start
            ' year up to today, independent of the end year.
            mnYearEnd = nYear
        End Set
    End Property
#End Region

' ********************************************************************************
'   GetSeasonalityDP
'   Returns:  nothing
'   Purpose:  loads the symbol data and builds the seasonality performance data
' ********************************************************************************
    Private Shared Sub GetSeasonalityDP(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType, _
                            ByRef sName As String, ByRef sSubGroup As String, _
                            ByVal nStartYear As Integer, ByVal nEndYear As Integer, _
                            ByVal bReloadData As Boolean, _
                            ByVal oDPRef As CNSDPBase, _
                            ByRef oData As VTProcess80.CRTData, ByRef oDP As COTDPBase, _
                            ByRef oDPSeasonality As VTVotingEngine80.CDP)
        Dim oSym As VTProcess80.CSymbol
        Dim oIndiLib As New VTIndi80.CIndicatorLib
        Dim oTP As INSTradePeriodPC
        Dim afData() As Single
        Dim afRetData() As Single
        Dim afVolume() As Single
        Dim afCutNums() As Single
        Dim adDates() As Date
        Dim fSum As Single
        Dim lNumBars As Integer
        Dim nCtr As Integer

        ' Both DPs are replaced with fresh objects first, so callers never get a stale DP even on
        ' an early exit; oDP is reassigned later from the loaded data.
        oDP = New VTVotingEngine80.CDP
        oDPSeasonality = New VTVotingEngine80.CDP

        oData = Nothing
        sName = ""
        sSubGroup = ""

        ' An empty symbol yields an empty daily seasonality DP; oTP is still unassigned at this
        ' point and oData stays Nothing.
        If sSymbol.Length = 0 Then
            '   clear seasonality dp
            '   set default timeperiod to DAILY
            oDPSeasonality.Initialize("", "", "", -1, 0, New VTUtility80.CPeriod(enuPeriodicity.Day, 1), oTP, New VTProcess80.CDPMgr, Nothing, Nothing, True)

            Exit Sub

        End If

        oSym = New VTProcess80.CSymbol
        oSym.INSSymbol_Initialize(sSymbol, sCountry, sExchange, nSymbolType)

        sName = oSym.Name()
        ' The subgroup is read from the symbol database field IndSubGrp as text.
        sSubGroup = oSym.GetDBField("IndSubGrp", dao.DataTypeEnum.dbText)

        oData = goDataServer.GetReference(sSymbol, sCountry, sExchange, nSymbolType, Nothing)
        ' Daily data already in memory is reloaded only when the caller asks; otherwise it is
        ' loaded from the symbol's path and index.
        If oData.DataLoadDonePC(enuPeriodicity.Day, 1) Then
            If bReloadData Then
                oData.ReloadData(False, False)
            End If
        Else
            oData.LoadData(oSym.PathName(), oSym.PathIndex())
        End If
        ' The symbol object is needed only for the name, subgroup and paths, so it is disposed
        ' before the DP work.
        oSym.Dispose()

        ' If no daily DP exists, the seasonality DP keeps its fresh, uninitialized state and oDP
        ' comes back Nothing.
        oDP = CType(oData.DPObject(enuPeriodicity.Day, 1), VTVotingEngine80.CDP)
        If Not oDP Is Nothing Then
            oTP = oData.TP(enuPeriodicity.Day, 1)
            '   set default timeperiod to DAILY
            oDPSeasonality.Initialize(sSymbol, sCountry, sExchange, -1, 0, New VTUtility80.CPeriod(enuPeriodicity.Day, 1), oTP, oDP.GetDPMgr(), Nothing, Nothing, True)

            '---- Get Data Arrays -------------------------------------------------------
            If oDPRef Is Nothing Then
                If Not oIndiLib.SeasonalityPerDay(oDP, nStartYear, nEndYear, afData) Then
                    Exit Sub
                End If
            Else
                If Not oIndiLib.SeasonalityPerDay(oDP, oDPRef, nStartYear, nEndYear, afData) Then
                    Exit Sub
                End If

            End If
            If afData Is Nothing Then
                Exit Sub
            End If

            '   calculate for seasonality performance not profit/loss
            ReDim afRetData(afData.Length - 1)
            ' Per-day values are treated as percent and compounded into a running cumulative
            ' percent; e.g. 1, 2 and -1 give factors 1.01, 1.0302 and 1.019898 and store 1.0, 3.02
            ' and 1.9898.
            fSum = 1
            For nCtr = 0 To afData.Length - 1
                fSum = fSum * (1 + afData(nCtr) / 100)
                ' Clamping at plus or minus 100,000,000 keeps the running Single product bounded;
                ' the lower clamp matters only if a factor turns negative, that is a per-day value
                ' below -100.
                If fSum > 100000000 Then
                    fSum = 100000000.0#
                End If
                If fSum < -100000000 Then
                    fSum = -100000000.0#
                End If

                afRetData(nCtr) = (fSum - 1) * 100
            Next

            ' Dates start at the trade date returned for 1 January of the current year and advance
            ' one trade date per value, placing the seasonal curve on this year's calendar.
            lNumBars = afRetData.Length

            ReDim afVolume(lNumBars - 1)
            ReDim afCutNums(lNumBars - 1)
            ReDim adDates(lNumBars - 1)
            adDates(0) = oTP.NextTradeDate(New Date(Now.Year, 1, 1))
            For nCtr = 1 To lNumBars - 1
                adDates(nCtr) = oTP.NextTradeDate(adDates(nCtr - 1))
            Next

            ' The cumulative series serves as open, high, low and close alike; volume and the last
            ' array stay zero.
            oDPSeasonality.SetPriceArr(lNumBars, afRetData, afRetData, _
                                         afRetData, afRetData, afVolume, adDates, afCutNums)

            oDPSeasonality.ProcessDP(True, True, 0, False)
        End If
    End Sub

    ''' <summary>
    ''' Rows are added positionally, so the column order here fixes the array slots 0 to 13 used by
    ''' ConvertToDataTable and ConvertStatToDataTable; the Year column is String because it holds
    ''' both year numbers and stat labels.
    ''' </summary>
    Private Shared Function InitSeasonality() As DataTable
        Dim dtSeasonality As New DataTable
        Dim dIterate As Date
        Dim nIndex As Integer

        '   add a column for year
        dtSeasonality.Columns.Add("Year", GetType(String))

        '   add 12 columns for monthly
        '   use english culture (for now)
        For nIndex = 1 To 12
            dIterate = New Date(Now.Year, nIndex, 1)
            dtSeasonality.Columns.Add(Format(dIterate, "MMM"), GetType(Single))
        Next

        '   add a column for annual return
        dtSeasonality.Columns.Add("Annual", GetType(Single))

        Return dtSeasonality
    End Function

    ''' <summary>
    ''' Clears the list, then adds twelve month keys and "Annual". SortedList orders string keys
    ''' alphabetically, so every consumer looks months up by name and never relies on enumeration
    ''' order; reusing a list is fine because Clear runs first.
    ''' </summary>
    Private Shared Sub InitDataStructure(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)))
        Dim nIndex As Integer

        colData.Clear()

        For nIndex = 1 To 12
            colData.Add(Format(New Date(Now.Year, nIndex, 1), "MMM"), New SortedList(Of Integer, Single))
        Next
        colData.Add("Annual", New SortedList(Of Integer, Single))

    End Sub

    ''' <summary>
    ''' Overload used by indMonthlySeasonality: it resolves the reference symbol itself on every
    ''' call, and if resolution fails oDPRef stays Nothing, so the other overload leaves only empty
    ''' lists.
    ''' </summary>
    Private Shared Sub CalculateYield(ByVal oDP As CNSDPBase, ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, _
                    ByVal sRefSymbol As String, ByVal bShowStats As Boolean, _
                    ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)))
        Dim oDataRef As VTProcess80.CRTData
        Dim oDPRef As CNSDPBase

        If bMarketRelative Then
            GetDPRef(sRefSymbol, oDataRef, oDPRef)

            CalculateYield(oDP, oDPRef, nYearStart, nYearEnd, bMarketRelative, bShowStats, colData)
        Else
            CalculateYield(oDP, Nothing, nYearStart, nYearEnd, bMarketRelative, bShowStats, colData)
        End If
    End Sub

    ''' <summary>
    ''' Fixed order: returns first, then average (key 2), directional, normalized and math; the
    ''' normalized and math steps read key 2, so the average must come before them.
    ''' </summary>
    Private Shared Sub CalculateYield(ByVal oDP As CNSDPBase, ByVal oDPRef As CNSDPBase, ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bMarketRelative As Boolean, _
                    ByVal bShowStats As Boolean, _
                    ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)))


        ' Initialization comes before the guards so that every exit leaves the thirteen keys
        ' present, which the conversion and lookup code index without checking.
        InitDataStructure(colData)

        If oDP Is Nothing Then Exit Sub
        If oDP.NumRec <= 1 Then Exit Sub

        ' Returns are fractions in both branches, 0.05 meaning 5%, unlike the percent values
        ' GetSeasonalityDP works with.
        If bMarketRelative Then
            '   market-relative
            If oDPRef Is Nothing Then Exit Sub
            If oDPRef.NumRec <= 1 Then Exit Sub


            CalculateYieldMarket(colData, oDP, oDPRef, nYearStart, nYearEnd)

        Else
            '   raw data
            CalculateYieldRaw(colData, oDP, nYearStart, nYearEnd)

        End If

        '   calculate average yield per year/month
        CalculateStatsAverage(colData, nYearStart, nYearEnd)

        '   directional bias - positive bias only -- statistics: enuDirectional
        CalculateStatsDirectional(colData, nYearStart, nYearEnd)

        '   monthly normalized - statistics:  enuNormalized - ratio of monthly/annual
        CalculateStatsNormalized(colData, nYearStart, nYearEnd)

        '   std dev, z-score -- statistics: enuStdDev, enuzScore
        CalculateStatsMath(colData, nYearStart, nYearEnd)

    End Sub

    ''' <summary>
    ''' Walks backward one month per pass from the last bar, storing each month's return under its
    ''' year and, at each year boundary, the year's return under "Annual".
    ''' </summary>
    Private Shared Sub CalculateYieldRaw(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal oDP As CNSDPBase, ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim adDates() As Date
        Dim dSearch As Date
        Dim fReturn As Single
        Dim nCurBar As Integer
        Dim nPrevBar As Integer
        Dim nCurYear As Integer
        Dim nCurMonth As Integer
        Dim nStartAnnual As Integer
        Dim sMonth As String

        '   iterate thru the years, from the last bar backwards
        nCurMonth = -1
        nStartAnnual = -1
        ' nCurBar is the last bar of the month being handled, and nStartAnnual the last bar of the
        ' year being walked.
        nCurBar = oDP.NumRec - 1
        nStartAnnual = nCurBar
        ' The date array must be ascending for the binary search below to find month starts.
        adDates = oDP.ArrDate()
        Do
            nCurYear = adDates(nCurBar).Year
            nCurMonth = adDates(nCurBar).Month()
            sMonth = Format(adDates(nCurBar), "MMM")

            '   compute monthly return
            dSearch = New Date(adDates(nCurBar).Year, nCurMonth, 1)
            ' When the 1st is not a trading day, BinarySearch returns the complement of the
            ' insertion point; taking Not gives the first bar on or after the 1st, i.e. the
            ' month's first bar.
            nPrevBar = Array.BinarySearch(adDates, dSearch)

            If nPrevBar < 0 Then
                nPrevBar = Not nPrevBar
            End If

            ' The return needs the bar before the month, so the earliest month in the data
            ' (nPrevBar 0) records nothing. It is last close of this month over last close of the
            ' previous month, minus 1: 100 then 110 gives 0.10.
            If nPrevBar > 0 AndAlso nPrevBar < oDP.NumRec() Then
                fReturn = (oDP.Close(nCurBar) - oDP.Close(nPrevBar - 1)) / oDP.Close(nPrevBar - 1)

                ' Only years inside the range are stored; the walk itself still covers every bar
                ' so year boundaries stay aligned.
                If nCurYear >= nYearStart AndAlso nCurYear <= nYearEnd Then
                    colData(sMonth).Add(nCurYear, fReturn)
                End If
            End If

            '   compute annual return
            nCurBar = nPrevBar - 1
            ' Steps to the bar before the month's first bar; a higher month number there (December
            ' after January) or running off the start means a year boundary was just crossed.
            If nCurBar < 0 OrElse adDates(nCurBar).Month > nCurMonth Then
                ' The annual figure runs from the close of the year's first bar (nPrevBar) to the
                ' close of its last bar (nStartAnnual); nStartAnnual then moves to the last bar of
                ' the previous year.
                fReturn = (oDP.Close(nStartAnnual) - oDP.Close(nPrevBar)) / oDP.Close(nPrevBar)
                If nCurYear >= nYearStart AndAlso nCurYear <= nYearEnd Then
                    colData("Annual").Add(nCurYear, fReturn)
                End If

                nStartAnnual = nCurBar
            End If
        Loop While nCurBar >= 0

    End Sub

    '   compute monthly return for market-relative
    Private Shared Sub CalculateYieldMarket(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal oDP As CNSDPBase, ByVal oDPRef As CNSDPBase, ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        ' Both symbols go through CalculateYieldRaw into scratch lists; each month-year present in
        ' both then gets the difference of the two fractions, e.g. 0.05 for the symbol and 0.02
        ' for the reference store 0.03.
        Dim colDataRaw As New SortedList(Of String, SortedList(Of Integer, Single))
        Dim colDataRaw_Ref As New SortedList(Of String, SortedList(Of Integer, Single))
        Dim sMonth As String
        Dim nCurYear As Integer
        Dim nMonth As Integer

        InitDataStructure(colDataRaw)
        InitDataStructure(colDataRaw_Ref)

        CalculateYieldRaw(colDataRaw, oDP, nYearStart, nYearEnd)
        CalculateYieldRaw(colDataRaw_Ref, oDPRef, nYearStart, nYearEnd)

        ' Years come from the symbol's own first and last bar; the range filter was already
        ' applied inside CalculateYieldRaw.
        For nCurYear = oDP.Date(0).Year To oDP.Date(oDP.NumRec - 1).Year
            For nMonth = 1 To 12
                sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")


                If colDataRaw.ContainsKey(sMonth) AndAlso colDataRaw(sMonth).ContainsKey(nCurYear) AndAlso _
                        colDataRaw_Ref.ContainsKey(sMonth) AndAlso colDataRaw_Ref(sMonth).ContainsKey(nCurYear) Then
                    colData(sMonth).Add(nCurYear, colDataRaw(sMonth)(nCurYear) - colDataRaw_Ref(sMonth)(nCurYear))

                End If
            Next

            ' Annual differences follow the same rule: stored only when both symbols have that
            ' year.
            If colDataRaw.ContainsKey("Annual") AndAlso colDataRaw("Annual").ContainsKey(nCurYear) AndAlso _
                        colDataRaw_Ref.ContainsKey("Annual") AndAlso colDataRaw_Ref("Annual").ContainsKey(nCurYear) Then
                colData("Annual").Add(nCurYear, colDataRaw("Annual")(nCurYear) - colDataRaw_Ref("Annual")(nCurYear))
            End If
        Next

    End Sub


    ''' <summary>
    ''' Resolves the text through a new DP manager and loads the third tSymbol it fills; if
    ''' resolution fails, both ByRef outputs keep the values passed in.
    ''' </summary>
    Public Shared Sub GetDPRef(ByVal sRefSymbol As String, ByRef oDataRef As VTProcess80.CRTData, ByRef oDPRef As CNSDPBase)
        Dim sTag As String = String.Empty
        Dim sSym As String
        Dim sCtry As String
        Dim sExch As String
        Dim nSymType As enuSymbolType


        Try
            Dim oMgr As IOTDPMgr
            Dim tSym As tSymbol
            Dim tSymAlt As tSymbol
            Dim tSym2 As tSymbol

            oMgr = New VTProcess80.CDPMgr()

            tSym.sSymbol = sRefSymbol
            If Not oMgr.ResolveSymbol(tSym, tSymAlt, tSym2) Then
                Exit Sub
            End If

            sSym = tSym2.sSymbol
            sCtry = tSym2.sCountry
            sExch = tSym2.sExchange
            nSymType = tSym2.nSymbolType

            oDataRef = goDataServer.KeepGetReference(sSym, sCtry, sExch, nSymType)
            ' Daily data is loaded only when not already loaded; unlike GetSeasonalityDP there is
            ' no reload option here.
            If Not oDataRef.DataLoadDonePC(enuPeriodicity.Day, 1) Then
                Dim oSym As VTProcess80.CSymbol

                oSym = New VTProcess80.CSymbol
                oSym.INSSymbol_Initialize(sSym, sCtry, sExch, nSymType)

                oDataRef.LoadData(oSym.PathName, oSym.PathIndex)

                oSym.Dispose()
            End If

            ' Callers check this DP for Nothing and for more than one record before using it.
            oDPRef = oDataRef.DPObject(enuPeriodicity.Day, 1)

            goProcess.ProcessMajor = ""

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Sub

    '   move the seasonality results to the data table
    Private Shared Sub ConvertToDataTable(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal dtSeasonality As DataTable, ByVal nYearStart As Integer, ByVal nYearEnd As Integer, ByVal bShowStats As Boolean)
        Dim sMonth As String
        Dim avValue() As Object
        Dim nIndex As Integer
        Dim nYear As Integer

        If dtSeasonality Is Nothing Then Exit Sub

        ' Row layout: Quarterly, Monthly and Directional at the top, then one row per year from
        ' nYearEnd down to nYearStart, then, with bShowStats, % of Annual, StdDev and z-Score.
        ConvertStatToDataTable(colData, enuSeasonalityStats.enuQuarterly, dtSeasonality)
        ConvertStatToDataTable(colData, enuSeasonalityStats.enuMonthly, dtSeasonality)
        ConvertStatToDataTable(colData, enuSeasonalityStats.enuDirectional, dtSeasonality)

        '   add the actual rows
        For nYear = nYearEnd To nYearStart Step -1
            ' Slot 0 holds the year, 1 to 12 the months and 13 the annual return; months with no
            ' value for that year stay Nothing.
            ReDim avValue(13)

            avValue(0) = nYear

            For nIndex = 1 To 12
                sMonth = Format(New Date(Now.Year, nIndex, 1), "MMM")

                If colData(sMonth).ContainsKey(nYear) Then
                    avValue(nIndex) = colData(sMonth)(nYear)
                End If
            Next

            If colData("Annual").ContainsKey(nYear) Then
                avValue(13) = colData("Annual")(nYear)
            End If

            dtSeasonality.Rows.Add(avValue)
        Next

        If bShowStats Then
            ConvertStatToDataTable(colData, enuSeasonalityStats.enuNormalized, dtSeasonality)

            ConvertStatToDataTable(colData, enuSeasonalityStats.enuStdDev, dtSeasonality)

            ConvertStatToDataTable(colData, enuSeasonalityStats.enuZScore, dtSeasonality)

        End If

    End Sub

    '   produce the stat name based on the code
    Public Shared Function StatName(ByVal nStats As enuSeasonalityStats) As String
        Dim sTag As String = String.Empty

        Try

            ' Case Else returns fixed, untranslated text; every other label goes through TL.
            Select Case nStats
                Case enuSeasonalityStats.enuQuarterly
                    StatName = TL("Quarterly")

                Case enuSeasonalityStats.enuMonthly
                    StatName = TL("Monthly")

                Case enuSeasonalityStats.enuStdDev
                    StatName = TL("StdDev")

                Case enuSeasonalityStats.enuZScore
                    StatName = TL("z-Score")

                Case enuSeasonalityStats.enuDirectional
                    StatName = TL("Directional")

                Case enuSeasonalityStats.enuNormalized
                    StatName = TL("% of Annual")

                Case Else
                    StatName = "Unknown stat"

            End Select

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sTag)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & _
            "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sTag, False)

        End Try
    End Function

    '   add a statistics to the end of the dataTable, 
    '   either a value or 12 columns (monthly return) and 1 column (annual return)
    Private Shared Sub ConvertStatToDataTable(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal nStats As enuSeasonalityStats, ByVal dtStats As DataTable)
        Dim avValue(13) As Object
        Dim sMonth As String
        Dim nIndex As Integer

        ' The stat label sits in the Year column; a month lacking that stat key stays empty, so
        ' e.g. the Annual cell of the Quarterly row is always empty because quarterly values are
        ' stored on months only.
        avValue(0) = StatName(nStats)

        '   for month/quarter stats and avg per month
        For nIndex = 1 To 12
            sMonth = Format(New Date(Now.Year, nIndex, 1), "MMM")

            If colData(sMonth).ContainsKey(nStats) Then
                avValue(nIndex) = colData(sMonth)(nStats)
            End If
        Next

        If colData("Annual").ContainsKey(nStats) Then
            avValue(13) = colData("Annual")(nStats)
        End If

        '   add the rows
        dtStats.Rows.Add(avValue)

    End Sub

    '   determine the minimum number of bars required to run seasonality calculation
    '   and ask the user to increase if data is less than minimum
    Private Function CheckDataRequirements() As Boolean
        Dim tTP As INSTradePeriodPC
        Dim nMinBars As Integer
        Dim nBarsLimit As Integer

        tTP = goTradePeriodMgr.DefaultTP(enuPeriodicity.Day, 1)
        ' Needed bars are the trading days from 1 January of the start year to now, plus 250.
        ' Integer division then adds one step, so the limit always lands strictly above: 8,600
        ' gives 35 × 250 = 8,750, and exactly 8,750 gives 9,000.
        nMinBars = tTP.NumTradeBarsBetween(New Date(mnYearStart, 1, 1), Now) + 250 '   added 250 to give overlap

        '   round up to the next multiple of 250 bars
        nBarsLimit = (1 + nMinBars \ 250) * 250

        ' The user is asked only when the limit exceeds the current daily bar limit; Yes raises
        ' the profile's daily load limit and returns True so the caller reloads, while No, Cancel
        ' or enough data return False.
        If nBarsLimit > goGlobals.LimitBarsDaily Then
            If MsgBox(TL("The number of bars loaded is not enough for the specified seasonality analysis period. \nWould you like to increase the number of bars loaded to %1 in order to match the seasonality analysis period?.", Format(nBarsLimit, "")), vbQuestion + vbYesNoCancel, TL("Not enough data")) = vbYes Then
                goProfile.SetDataLoadLimit(nBarsLimit, enuPeriodicity.Day, 1)

                CheckDataRequirements = True
            End If
        End If

    End Function

    ''' <summary>
    ''' Stores the monthly average under key 2 for each month and Annual, then the compounded
    ''' quarterly average under key 1 on each month of the quarter.
    ''' </summary>
    Private Shared Sub CalculateStatsAverage(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim afBucket() As Single
        Dim anBarCount() As Integer
        Dim bTrue As Boolean
        Dim fAvg As Single
        Dim fCurYield As Single
        Dim fTemp As Single
        Dim sMonth As String
        Dim sPrevMonth1 As String
        Dim sPrevMonth2 As String

        '   monthly average/quarterly average
        '   average monthly returns for different years per month
        ReDim afBucket(13)
        ' Sized 14 so indexes 1 to 13 map to January through December and Annual.
        ReDim anBarCount(13)
        '   iterate thru the months JAN, FEB, ... DEC, ANNUAL
        For nMonth As Integer = 1 To 13
            If nMonth = 13 Then
                '   annual return
                sMonth = "Annual"
            Else
                sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")
            End If

            afBucket(nMonth) = 0
            For nYear As Integer = nYearStart To nYearEnd
                If colData.ContainsKey(sMonth) AndAlso colData(sMonth).ContainsKey(nYear) Then
                    fCurYield = colData(sMonth)(nYear)

                    anBarCount(nMonth) += 1

                    afBucket(nMonth) += fCurYield
                End If
            Next

            ' Mean of the year values found; with no year in range the floating division 0/0 gives
            ' NaN rather than an error.
            fAvg = afBucket(nMonth) / anBarCount(nMonth)

            colData(sMonth).Add(2, fAvg)
        Next

        '   monthly average/quarterly average for different years per quarter
        '   average quarterly returns for different years per month
        '   iterate thru the quarters starting JAN, APR, JUL, OCT
        For nMonth As Integer = 1 To 12 Step 3
            ' sPrevMonth1 and sPrevMonth2 hold the second and third months of the quarter starting
            ' at nMonth.
            sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")
            sPrevMonth1 = Format(New Date(Now.Year, nMonth + 1, 1), "MMM")
            sPrevMonth2 = Format(New Date(Now.Year, nMonth + 2, 1), "MMM")

            afBucket(nMonth) = 0
            ' Reset because the monthly pass already used slots 1, 4, 7 and 10.
            anBarCount(nMonth) = 0
            For nYear As Integer = nYearStart To nYearEnd
                bTrue = False
                ' Each year compounds whichever of the quarter's three months it has: 0.02, -0.01
                ' and 0.03 give 1.02 × 0.99 × 1.03 - 1 = 0.040094; a year with none of them is
                ' skipped.
                fAvg = 1.0#

                If colData.ContainsKey(sMonth) AndAlso colData(sMonth).ContainsKey(nYear) Then
                    fTemp = colData(sMonth)(nYear)
                    fAvg = fAvg * (1 + fTemp)

                    bTrue = True
                End If
                If colData.ContainsKey(sPrevMonth1) AndAlso colData(sPrevMonth1).ContainsKey(nYear) Then
                    fTemp = colData(sPrevMonth1)(nYear)
                    fAvg = fAvg * (1 + fTemp)

                    bTrue = True
                End If
                If colData.ContainsKey(sPrevMonth2) AndAlso colData(sPrevMonth2).ContainsKey(nYear) Then
                    fTemp = colData(sPrevMonth2)(nYear)
                    fAvg = fAvg * (1 + fTemp)

                    bTrue = True
                End If

                If bTrue Then
                    afBucket(nMonth) += (fAvg - 1)

                    anBarCount(nMonth) += 1
                End If
            Next

            fAvg = afBucket(nMonth) / anBarCount(nMonth)

            ' The same value goes under key 1 in all three months so each column shows its
            ' quarter's figure; Annual gets no key 1.
            colData(sMonth).Add(1, fAvg)
            colData(sPrevMonth1).Add(1, fAvg)
            colData(sPrevMonth2).Add(1, fAvg)
        Next

    End Sub

    ''' <summary>
    ''' For each month and Annual, stores under key 6 the share of years that were up, signed
    ''' negative when most years were down.
    ''' </summary>
    Private Shared Sub CalculateStatsDirectional(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim fPercent As Single
        Dim fTemp As Single
        Dim nTotal As Single
        Dim nEndCount As Integer
        Dim sMonth As String

        '   iterate thru all months, for EACH month,
        '   calculate the percent

        '   iterate thru the months JAN, FEB, ... DEC, ANNUAL
        For nMonth As Integer = 1 To 13
            If nMonth = 13 Then
                '   annual return
                sMonth = "Annual"
            Else
                sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")
            End If

            '   add index 6 directional bias
            nTotal = 0
            nEndCount = 0
            For nYear As Integer = nYearStart To nYearEnd
                If colData.ContainsKey(sMonth) AndAlso colData(sMonth).ContainsKey(nYear) Then
                    fTemp = colData(sMonth)(nYear)
                    nEndCount += 1

                    ' A return of exactly zero counts as an up year.
                    nTotal += TIIf(fTemp >= 0, 1, 0)
                End If
            Next

            '   don't subtract, it is not directional bias, should be positive only
            fPercent = nTotal / nEndCount

            ' 7 up years of 10 store 0.7; 3 of 10 store -0.7, i.e. down in 70% of years.
            fPercent = TIIf(fPercent >= 0.5, fPercent, -1 + fPercent)

            colData(sMonth).Add(6, fPercent)
        Next

    End Sub

    ''' <summary>
    ''' Stores each month's average as a share of the annual average under key 5, e.g. 0.01 over
    ''' 0.08 gives 0.125; the indexer adds or replaces, and a zero annual average skips the month.
    ''' It needs the Annual key 2 written by CalculateStatsAverage.
    ''' </summary>
    Private Shared Sub CalculateStatsNormalized(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim colPrevMonth As New SortedList(Of String, SortedList(Of Integer, Single))
        Dim nMonth As Integer
        Dim sMonth As String
        Dim fValue As Single

        '   iterate thru the months JAN, FEB, ... DEC
        For nMonth = 1 To 12
            sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")

            '   add index 5 percent of annual
            If colData.ContainsKey(sMonth) AndAlso colData(sMonth).ContainsKey(2) Then
                If colData("Annual")(2) <> 0 Then
                    fValue = colData(sMonth)(2) / colData("Annual")(2)
                    colData(sMonth)(5) = fValue
                End If
            End If

        Next nMonth

    End Sub

    ''' <summary>
    ''' For each month and Annual, takes the sample standard deviation of the yearly values (key 3)
    ''' and the z-score of the average, average × √n ÷ std dev (key 4): mean 0.01, 25 years, std dev
    ''' 0.05 give 1.0. When indStdDevSample returns False neither key is added.
    ''' </summary>
    Private Shared Sub CalculateStatsMath(ByVal colData As SortedList(Of String, SortedList(Of Integer, Single)), ByVal nYearStart As Integer, ByVal nYearEnd As Integer)
        Dim afBucket() As Single
        Dim afStdDev() As Single
        Dim fStdDev As Single
        Dim fZScore As Single
        Dim nEndCount As Integer
        Dim nTotal As Integer
        Dim oIndiLib As New VTIndi80.CIndicatorLib
        Dim sMonth As String

        '   iterate thru the months JAN, FEB, ... DEC, ANNUAL
        For nMonth As Integer = 1 To 13
            If nMonth = 13 Then
                '   annual return
                sMonth = "Annual"
            Else
                sMonth = Format(New Date(Now.Year, nMonth, 1), "MMM")
            End If

            '   Std Dev, z-score
            ReDim afBucket(nYearEnd - nYearStart)
            nTotal = 0
            nEndCount = 0
            For nYear As Integer = nYearStart To nYearEnd
                ' NaN and infinite values are left out so they cannot distort the deviation;
                ' nTotal counts only the values kept.
                If colData.ContainsKey(sMonth) AndAlso colData(sMonth).ContainsKey(nYear) AndAlso _
                    Not Single.IsNaN(colData(sMonth).Item(nYear)) AndAlso _
                    Not Single.IsInfinity(colData(sMonth).Item(nYear)) Then
                    afBucket(nTotal) = colData(sMonth).Item(nYear)
                    If afBucket(nTotal) > 0 Then
                        nEndCount += 1
                    End If

                    nTotal += 1
                End If
            Next

            If oIndiLib.indStdDevSample(0, nTotal, afBucket, nTotal, afStdDev) Then

                ' The element at nTotal - 1 of the output array is the value taken as the
                ' deviation of all nTotal samples.
                fStdDev = afStdDev(nTotal - 1)

                colData(sMonth).Add(3, fStdDev)

                fZScore = colData(sMonth).Item(2) * Math.Sqrt(nTotal) / fStdDev

                colData(sMonth).Add(4, fZScore)
            End If

        Next

    End Sub

End Class
