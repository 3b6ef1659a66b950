' Exposes chart indicators to the scripting language as functions that return one Single value per
' bar. Nearly every function packs its arguments, in a fixed order, into a Single array and
' forwards it with a display name to PluginData, or with a class name to IndicatorData. Booleans
' and enum values are converted to numbers on the way in. The seasonality functions take a string
' reference symbol, which cannot travel in a Single array, so they go through a private helper
' that builds the indicator object itself and sets that string directly. Every public function
' uses the same error handling: a When filter decides whether an exception is caught, and a caught
' exception is logged, after which the function returns Nothing.
Imports VTBase80
Imports VTIndi80
Imports Editor

Imports System.Runtime.InteropServices

Partial Public Module _modIndicators

    ''' <summary>
    ''' The integer period is widened to Single inside the parameter array, so a period of 20
    ''' arrives as 20.0. "GMMA Oscillator" is the key PluginData uses to find the plugin, so it must
    ''' match exactly.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("GMMAOsc", "VTGMMA80.CGMMAOscilattor", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function GMMAOscillator(ByVal nPeriod As Integer) As Single()
        ' sPosition is declared outside the Try because locals declared inside a Try block are not
        ' in scope in its Catch filter. Whatever it holds when logging runs is appended after the
        ' native-exception header.
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("GMMA Oscillator", True, New Single() {nPeriod})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            ' This runs only when FilterNativeException returns True; otherwise the exception
            ' passes to the caller unchanged. Inside a VB.NET Catch, Err.Number and
            ' Err.Description describe the caught exception. After logging, execution reaches End
            ' Function without a Return, so the caller gets Nothing instead of an array.
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' An empty parameter array is passed, so the plugin is requested with no parameter values at
    ''' all.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("GMMA", "VTGMMA80.CGMMAInd", "", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function GMMA() As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("GMMA", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' The warning-line percent is forwarded as given, with no scaling, so whatever unit the caller
    ''' uses reaches the plugin unchanged.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DarvasDalriza", "VTDBox80.CDANInd", "", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function DarvasDalriza(ByVal fWarningLinePercent As Single) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Darvas Box Dalriza", True, New Single() {fWarningLinePercent})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    <COTLanguageFunctions(), CProperty("DarvasClassic", "VTDBox80.CDARInd", "", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function DarvasClassic(ByVal fWarningLinePercent As Single) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Darvas Box Classic", True, New Single() {fWarningLinePercent})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' The second argument to PluginData is True here, as for the other Darvas and GMMA wrappers
    ''' above, while the separate Resistance and Support wrappers below pass False.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DBCSR", "VTDBox80.CDSRInd", "", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function DarvasClassicSR(ByVal fWarningLinePercent As Single) As Single()
        Dim sPosition As String = String.Empty
        Try
            ' In VB string literals a backslash is not an escape, so the name contains a literal
            ' backslash between Support and Resistance.
            Return PluginData("Darvas Box Classic Support\Resistance", True, New Single() {fWarningLinePercent})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Apart from the name, this differs from DarvasBoxClassicSupport only in the plugin name
    ''' string. Both send the same single-element parameter array.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("DBCR", "VTDBox80.CDSRIndResistance", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function DarvasBoxClassicResistance(ByVal fWarningLinePercent As Single) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Darvas Box Classic Resistance", False, New Single() {fWarningLinePercent})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    <COTLanguageFunctions(), CProperty("DBCS", "VTDBox80.CDSRIndSupport", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function DarvasBoxClassicSupport(ByVal fWarningLinePercent As Single) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Darvas Box Classic Support", False, New Single() {fWarningLinePercent})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' The period count is the only parameter and lands in slot 0 of the array.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("FVEO", "VTFVE80.CFVEOscillator", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function FVEOscillator(ByVal nPeriods As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("FVE Oscillator", False, New Single() {nPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Parameters are positional, so the plugin receives them in this exact order: CCI, trend,
    ''' LSMA, then TCCI periods. Reordering the array silently changes their meaning.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("WoodiesCCI", "VTWoodiesCCI80.CWoodiesCCI", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function WoodiesCCI(ByVal nCCIPeriods As Integer, ByVal nTrendPeriods As Integer, _
                               ByVal nLSMAPeriods As Integer, ByVal nTCCIPeriods As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Woodies CCI", False, New Single() {nCCIPeriods, nTrendPeriods, nLSMAPeriods, nTCCIPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' Unlike the plugin wrappers, this calls IndicatorData with a class name rather than a display
    ''' name.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("FLOOR_PIV", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.Show)> _
    Public Function FloorPivot(ByVal nLevel As Integer) As Single()

        Dim sPosition As String = String.Empty
        Try
            ' Level 6 is folded into level 0, so FloorPivot(6) and FloorPivot(0) send identical
            ' requests. Every other level passes through untouched.
            If nLevel = 6 Then
                nLevel = 0
            End If
            ' True converts to -1 when stored in a Single array, so FloorPivot(6) sends {0, -1}
            ' and FloorPivot(2) sends {2, -1}.
            Return IndicatorData("VTIndi80.CFloorPivot", False, _
                                New Single() {nLevel, True})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' This mirrors FloorPivot step for step, including the 6-to-0 mapping. Only the indicator
    ''' class name differs.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("FLOOR_PIVD", "", "Indicator", "0", "", "", Editor.CProperty.enuLongsShorts.Show)> _
    Public Function FloorPivotDaily(ByVal nLevel As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            If nLevel = 6 Then
                nLevel = 0
            End If
            Return IndicatorData("VTIndi80.CFloorPivotDaily", False, _
                                    New Single() {nLevel, True})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' This overload delegates with both display flags False, so CamPivot(3) equals CamPivot(3,
    ''' False, False). The called overload has the same handler and returns Nothing after logging,
    ''' so such an exception does not reach this Catch.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("CamPivot", "VTCamPivot80.CindCamPivot", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function CamPivot(ByVal nLevel As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return CamPivot(nLevel, False, False)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    <COTLanguageFunctions(), CProperty("CamPivot", "VTCamPivot80.CindCamPivot", "Plugins", "", "", "", CProperty.enuLongsShorts.Show)> _
    Public Function CamPivot(ByVal nLevel As Integer, _
                            ByVal bShowCurrent As Boolean, _
                            ByVal bShowFirstSecond As Boolean) As Single()
        Dim sPosition As String = String.Empty
        Try
            ' Each Boolean becomes -1 for True or 0 for False, so CamPivot(3, True, False) sends
            ' {3, -1, 0}.
            Return PluginData("CamPivot", False, _
                             New Single() {nLevel, bShowCurrent, bShowFirstSecond})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Entry periods, exit periods, stop level and ATR periods are sent in that order. Only the
    ''' stop level may carry a fractional value.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("TTLong", "VTTurtle80.CLongTurtleInd", "Plugins", "", "Turtle Trade Long Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function LongTurtleProfit(ByVal nEntryPeriods As Integer, _
                                     ByVal nExitPeriods As Integer, _
                                     ByVal fStopLevel As Single, _
                                     ByVal nATRPeriods As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Turtle Trade Long Indicator", False, _
                            New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' This is the short-side counterpart of LongTurtleProfit. The parameter order and packing are
    ''' identical; only the plugin name differs.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("TTShort", "VTTurtle80.CShortTurtleInd", "Plugins", "", "Turtle Trade Short Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function ShortTurtleProfit(ByVal nEntryPeriods As Integer, _
                                      ByVal nExitPeriods As Integer, _
                                      ByVal fStopLevel As Single, _
                                      ByVal nATRPeriods As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Turtle Trade Short Indicator", False, _
                            New Single() {nEntryPeriods, nExitPeriods, fStopLevel, nATRPeriods})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' It uses the seasonality helper instead of PluginData because sRefSymbol is a string and
    ''' cannot be carried in the Single parameter array.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEAD", "VTSeasonalityModule80.CDirectionalSeasonality", "Plugins", "", "Directional Seasonality Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function SeasonalityDirection(ByVal nYearStart As Integer, _
                                         ByVal nYearEnd As Integer, _
                                         ByVal bMarketRelative As Boolean, _
                                         ByVal sRefSymbol As String) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginDataSeasonality("Seasonality Direction", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' Same argument list and path as SeasonalityDirection; only the indicator name looked up by
    ''' the helper differs.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEAM", "VTSeasonalityModule80.CMonthlyYield", "Plugins", "", "Monthly Seasonality Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function SeasonalityMonthly(ByVal nYearStart As Integer, _
                                       ByVal nYearEnd As Integer, _
                                       ByVal bMarketRelative As Boolean, _
                                       ByVal sRefSymbol As String) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginDataSeasonality("Seasonality Monthly", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' Quarterly variant of the same call, differing only in the indicator name passed to the
    ''' helper.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEAQ", "VTSeasonalityModule80.CQuarterlyYield", "Plugins", "", "Quarterly Seasonality Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function SeasonalityQuarterly(ByVal nYearStart As Integer, _
                                         ByVal nYearEnd As Integer, _
                                         ByVal bMarketRelative As Boolean, _
                                         ByVal sRefSymbol As String) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginDataSeasonality("Seasonality Quarterly", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' This is the plain seasonality variant; it passes through the same helper, including its
    ''' zero-series fallback on failure.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEA", "VTSeasonalityModule80.CMarketSeasonality", "Plugins", "", "Seasonality", "", CProperty.enuLongsShorts.Show)> _
    Public Function Seasonality(ByVal nYearStart As Integer, _
                                ByVal nYearEnd As Integer, _
                                ByVal bMarketRelative As Boolean, _
                                ByVal sRefSymbol As String) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginDataSeasonality("Seasonality", nYearStart, nYearEnd, bMarketRelative, sRefSymbol)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' Every argument here is numeric, so this goes through PluginData directly rather than the
    ''' seasonality helper, with nPeriods placed before the year range.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("SEACOR", "VTSeasonalityModule80.CSeasonalCorrelation", "Plugins", "", "Seasonal Correlation", "", CProperty.enuLongsShorts.Show)> _
    Public Function SeasonalityCorrelation(ByVal nPeriods As Integer, _
                                           ByVal nYearStart As Integer, _
                                           ByVal nYearEnd As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Seasonal Correlation", True, New Single() {nPeriods, nYearStart, nYearEnd})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' The helper resolves the indicator file by name, creates the indicator, and sets its numeric
    ''' and string parameters. It then asks the indicator to compute against SymbolData. It has no
    ''' Try of its own, so exceptions propagate to the calling wrapper's filter.
    ''' </summary>
    Private Function PluginDataSeasonality(ByVal sIndicatorName As String, _
                                             ByVal nYearStart As Integer, _
                                             ByVal nYearEnd As Integer, _
                                             ByVal bMarketRelative As Boolean, _
                                             ByVal sRefSymbol As String) As Single()

        Dim afRes() As Single
        ' Slot 2 holds the Boolean as -1 or 0, and slot 3 holds a numeric placeholder for the
        ' reference symbol. For example, (2000, 2010, True, "X") gives {2000, 2010, -1, 0}.
        Dim afParams() As Single = New Single() {nYearStart, nYearEnd, bMarketRelative, 0}
        Dim bCohesive As Boolean = True
        ' An unknown name skips straight to the failure path below instead of raising an error.
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            Dim sIndicatorFile As String = CType(CLanguageLib.mcolIndicators(sIndicatorName), String)
            Dim oInd As CIndicatorBase
            ' The collection entry is the indicator's file, and the object created from it is
            ' typed as CIndicatorBase, so only base-class members are used below.
            oInd = gdelCreatePlottable(sIndicatorFile)
            Dim i As Integer
            ' Values are copied by index for as many parameters as the indicator reports, so
            ' afParams(i) feeds parameter i.
            For i = 0 To oInd.NumParameters - 1
                oInd.ParameterValue(i) = afParams(i)
            Next
            ' The reference symbol is set after the numeric loop, so the placeholder 0 in slot 3
            ' is written first and the string is assigned last.
            oInd.ParameterValueString(3) = sRefSymbol

            Dim pfSupply() As Single
            Dim bFilterFlag As Boolean
            ' GetEntryFilterData fills afRes on success, using a fresh CIndicatorLib for each
            ' call. The pfSupply and bFilterFlag outputs are received but not used here.
            If oInd.GetEntryFilterData(SymbolData, New CIndicatorLib(), afRes, pfSupply, bFilterFlag) Then

                ' The result is passed through CleanData before it is returned.
                CIndicatorLib.CleanData(afRes)

                Return afRes
            End If
        End If
        ' This is reached when the name is missing or the computation returns False. It raises the
        ' failure flag so the language layer can detect the problem.
        _modMain._SetVBAFailure(True)
        ' ReDim creates one zero-initialized element per record, so with NumRec = 250 the caller
        ' gets indices 0 to 249, all 0, rather than Nothing.
        ReDim afRes(0 To SymbolData.NumRec - 1)
        Return afRes
    End Function


    ''' <summary>
    ''' The enum unit is stored as its underlying number in slot 1. Size, unit and the EOD and
    ''' real-time lookbacks follow in that order.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("DVL", "VTMoneyZone80.CDevelopingValueLine", "Plugins", "", "Developing Value Line Indicator", "", CProperty.enuLongsShorts.Show)> _
    Public Function DevelopingValueLine(ByVal fSize As Single, _
                                        ByVal nUnit As enuMoneyZoneUnit, _
                                        ByVal nLookbackEOD As Integer, _
                                        ByVal nLookbackRT As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Developing Value Line", True, _
                            New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function


    ''' <summary>
    ''' It sends the same four values as DevelopingValueLine plus a constant 1 in slot 4. That fifth
    ''' slot is the only difference in the request besides the name.
    ''' </summary>
    <COTLanguageFunctions(), CProperty("VL", "VTMoneyZone80.CValueLine", "Plugins", "", "Value Line", "", CProperty.enuLongsShorts.Show)> _
    Public Function ValueLine(ByVal fSize As Single, _
                            ByVal nUnit As enuMoneyZoneUnit, _
                            ByVal nLookbackEOD As Integer, _
                            ByVal nLookbackRT As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Value Line", True, _
                            New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT, 1})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

    ''' <summary>
    ''' Its parameters match DevelopingValueLine. Its attribute uses enuLongsShorts.None where every
    ''' other function in this module uses Show.
    ''' </summary>
    <COTLanguageFunctions(), _
    CProperty("DMZ_Upper", "VTMoneyZone80.CDevelopingMoneyZone", "Plugins", "", "Developing Money Zone", "", CProperty.enuLongsShorts.None)> _
    Public Function DevelopingMoneyZone_Upper(ByVal fSize As Single, _
                                        ByVal nUnit As enuMoneyZoneUnit, _
                                        ByVal nLookbackEOD As Integer, _
                                        ByVal nLookbackRT As Integer) As Single()
        Dim sPosition As String = String.Empty
        Try
            Return PluginData("Developing Money Zone", True, _
                            New Single() {fSize, nUnit, nLookbackEOD, nLookbackRT})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sPosition)
            modOTError.LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbNewLine & vbNewLine) _
                    & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sPosition, False)
        End Try
    End Function

End Module
