' Supplies chart-language functions that each return one Single per bar of SymbolData, indexed 0
' to NumRec - 1. The plugin functions and SDKData look up an indicator name in
' CLanguageLib.mcolIndicators to get a ProgID, build the indicator with gdelCreatePlottable and
' set its parameters. They then return either the long or the short series from
' GetEntryFilterData, after CleanData. The time functions read SymbolData.ArrDate and return
' either flags (-1 for true, 0 for false) or calendar fields of each bar. When a name is unknown
' or GetEntryFilterData returns False, _SetVBAFailure(True) is called and an all-zero array of
' NumRec values is returned instead. Exceptions accepted by modOTError.FilterNativeException are
' logged and leave the function's result as Nothing; all other exceptions propagate to the caller.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTUtil80
Imports VTIndi80
Imports Editor

Partial Public Module _modIndicators

    ''' <summary>
    ''' Typed parameter passed to SDKData, which matches entries to the indicator's parameters by
    ''' array position only; sValue is read for string and enum parameters and nValue for all other
    ''' types.
    ''' </summary>
    Public Structure ParameterInfo
        Dim nType As enuParamType
        Dim sName As String
        ''' <summary>
        ''' Text value, read by SDKData when the indicator reports the parameter as
        ''' enuParamTypeString or enuParamTypeEnum.
        ''' </summary>
        Dim sValue As String
        ''' <summary>
        ''' Numeric value, read by SDKData for every parameter type other than string and enum.
        ''' </summary>
        Dim nValue As Single

        ' ParameterInfo structure constructor.
        Public Sub New(ByVal sName As String, ByVal nType As enuParamType)
            Me.sName = sName
            Me.nType = nType
        End Sub
    End Structure

    '///////////////////////////////////////////////////////////////////////////////////////////////

    <CProperty("CALLV", "VTOptionSupportTwo80.CCallVolume", _
               "Plugins", "", "Call Volume", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function CallVolume() As Single()
        ' Handed to FilterNativeException, then appended after the managed stack trace in the
        ' logged message.
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' The explicit empty array reaches IndicatorData as a zero-length afParam rather than
            ' Nothing, so no parameter values are supplied; True selects the long series.
            CallVolume = PluginData("Call Volume", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    <CProperty("PUTV", "VTOptionSupportTwo80.CPutVolume", _
               "Plugins", "", "Put Volume", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function PutVolume() As Single()
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' Same path as CallVolume, differing only in the indicator name looked up in
            ' mcolIndicators.
            PutVolume = PluginData("Put Volume", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    <CProperty("CALLOI", "VTOptionSupportTwo80.CCallOI", _
               "Plugins", "", "Call Open Interest", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function CallOpenInterest() As Single()
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' As with the other plugin functions, an unknown name yields a zero-filled array
            ' rather than an exception.
            CallOpenInterest = PluginData("Call Open Interest", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    <CProperty("PUTOI", "VTOptionSupportTwo80.CPutOI", _
               "Plugins", "", "Put Open Interest", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function PutOpenInterest() As Single()
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' Returns the long series of the indicator registered under this name, with no
            ' parameter values passed.
            PutOpenInterest = PluginData("Put Open Interest", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    <CProperty("PCRATIO", "VTOptionSupportTwo80.CPutCallRatio", _
               "Plugins", "", "Put Call Ratio", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function PutCallRatio() As Single()
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' If GetEntryFilterData reports failure, this receives a NumRec-length zero array from
            ' IndicatorData.
            PutCallRatio = PluginData("Put Call Ratio", True, New Single() {})
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Maps a display name to a ProgID and delegates to IndicatorData; the ParamArray lets callers
    ''' pass values inline or as one array.
    ''' </summary>
    Private Function PluginData(ByVal sIndicatorName As String, ByVal bLong As Boolean, ByVal ParamArray afParam() As Single) As Single()
        Dim sProgID As String

        ' mcolIndicators is keyed by indicator name and holds the ProgID as its item.
        If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
            sProgID = CLanguageLib.mcolIndicators.Item(sIndicatorName)
            Return IndicatorData(sProgID, bLong, afParam)
        End If

        ' For an unknown name, the failure flag is raised and the result is still sized to one
        ' value per bar. Example: NumRec 500 gives indices 0 to 499, all 0; NumRec 0 gives an
        ' empty array.
        _SetVBAFailure(True)
        ReDim PluginData(0 To SymbolData.NumRec - 1)
    End Function

    ''' <summary>
    ''' Creates a fresh indicator instance on every call, copies afParam into its parameters by
    ''' position, and returns the long or short series it computes over SymbolData.
    ''' </summary>
    Private Function IndicatorData(ByVal sProgID As String, ByVal bLong As Boolean, ByVal afParam() As Single) As Single()
        Dim nData() As Single
        Dim nDataSh() As Single
        Dim bOverboughtOversold As Boolean
        Dim IndicatorBase As CIndicatorBase
        Dim i As Integer

        IndicatorBase = gdelCreatePlottable(sProgID)

        ' Passing Nothing skips parameter setting entirely, leaving the indicator's own values in
        ' place.
        If Not afParam Is Nothing Then
            ' When enough values are supplied, only the first NumParameters are used. Example:
            ' NumParameters 3 with afParam of length 5 sets slots 0 to 2 from afParam(0) to
            ' afParam(2), and afParam(3) and afParam(4) are ignored.
            If IndicatorBase.NumParameters <= afParam.Length Then
                For i = 0 To IndicatorBase.NumParameters - 1
                    IndicatorBase.ParameterValue(i) = CType(afParam(i), Single)
                Next i
            Else
                ' When too few values are supplied, only ProgIDs containing VTMoneyZoneTwo are
                ' filled; any other ProgID keeps all its own values. All values but the last go to
                ' the leading slots, and the last value goes to the final slot. Example:
                ' NumParameters 5 with three values sets slots 0 and 1 from afParam(0) and
                ' afParam(1), sets slot 4 from afParam(2), and leaves slots 2 and 3 unchanged.
                If sProgID.IndexOf("VTMoneyZoneTwo") >= 0 Then
                    For i = 0 To afParam.Length - 2
                        IndicatorBase.ParameterValue(i) = CType(afParam(i), Single)
                    Next i
                    IndicatorBase.ParameterValue(IndicatorBase.NumParameters - 1) = CType(afParam(afParam.Length - 1), Single)
                End If
            End If
        End If

        ' One call yields both the long series nData and the short series nDataSh; its Boolean
        ' result decides between returning data and taking the failure path.
        If IndicatorBase.GetEntryFilterData(SymbolData, New CIndicatorLib(), nData, nDataSh, bOverboughtOversold) Then
            ' Only the chosen series is passed through CleanData; the other one is discarded.
            If bLong Then
                CIndicatorLib.CleanData(nData)
                IndicatorData = nData
            Else
                CIndicatorLib.CleanData(nDataSh)
                IndicatorData = nDataSh
            End If
        Else
            ' Same failure contract as PluginData: the flag is raised and a zero array of NumRec
            ' values is returned.
            _SetVBAFailure(True)
            ReDim IndicatorData(0 To SymbolData.NumRec - 1)
        End If
    End Function

    ''' <summary>
    ''' Public counterpart of PluginData for callers holding typed parameters. Every indicator
    ''' parameter is set from atParam at the same index, so atParam must have at least NumParameters
    ''' entries; unlike IndicatorData, this can also set string and enum parameters.
    ''' </summary>
    Public Function SDKData(ByVal sIndicatorName As String, ByVal bLong As Boolean, ByVal atParam() As ParameterInfo) As Single()
        Dim sProgID As String
        Dim IndicatorBase As CIndicatorBase
        Dim nData() As Single
        Dim nDataSh() As Single
        Dim bOverboughtOversold As Boolean
        Dim i As Integer
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            If CLanguageLib.mcolIndicators.Contains(sIndicatorName) Then
                sProgID = CLanguageLib.mcolIndicators.Item(sIndicatorName)

                IndicatorBase = gdelCreatePlottable(sProgID)

                '// note that this only provides Single or String values.

                For i = 0 To IndicatorBase.NumParameters - 1
                    ' The indicator's declared type, not ParameterInfo.nType, decides which setter
                    ' and which field are used.
                    If IndicatorBase.ParameterType(i) = enuParamType.enuParamTypeString Then
                        IndicatorBase.ParameterValueString(i) = atParam(i).sValue
                    ElseIf IndicatorBase.ParameterType(i) = enuParamType.enuParamTypeEnum Then
                        IndicatorBase.ParameterValueEnum(i) = atParam(i).sValue
                    Else
                        ' Any type other than string or enum takes the Single value.
                        IndicatorBase.ParameterValue(i) = atParam(i).nValue
                    End If
                Next i

                ' Success leaves through Exit Function; an unknown name and a False result both
                ' fall through to the failure lines below.
                If IndicatorBase.GetEntryFilterData(SymbolData, New CIndicatorLib(), nData, nDataSh, bOverboughtOversold) Then
                    If bLong Then
                        CIndicatorLib.CleanData(nData)
                        SDKData = nData
                    Else
                        CIndicatorLib.CleanData(nDataSh)
                        SDKData = nDataSh
                    End If
                    Exit Function
                End If
            End If

            ' Reached for an unknown name or a failed computation; the array length still matches
            ' the bar count, so callers can index it per bar.
            _SetVBAFailure(True)
            ReDim SDKData(0 To SymbolData.NumRec - 1)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Flags each bar whose time of day is at or after nHour:nMinutes with -1 and leaves all other
    ''' bars at 0; the bar's date is ignored. Example with the default 9, 30: a bar at 09:30 gives
    ''' -1 and a bar at 09:29 gives 0.
    ''' </summary>
    <CProperty("AfterTime", "", _
               "Time", "9, 30", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function AfterTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        Dim tsCompare As TimeSpan
        Dim tsDate As TimeSpan
        Dim anTime() As Single
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' TimeSpan accepts hours above 23, so an nHour of 24 or more yields a threshold that
            ' no time of day reaches, and every bar stays 0.
            tsCompare = New TimeSpan(nHour, nMinutes, 0)

            ' ReDim zero-fills the array, which is what makes unflagged bars read 0.
            ReDim anTime(0 To SymbolData.NumRec - 1)
            adtDate = SymbolData.ArrDate

            For i = 0 To SymbolData.NumRec - 1
                tsDate = adtDate(i).TimeOfDay
                ' The comparison is inclusive, so AfterTime and BeforeTime called with the same
                ' arguments flag complementary sets of bars.
                If (tsDate >= tsCompare) Then
                    anTime(i) = -1
                End If
            Next i

            AfterTime = anTime
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try

    End Function

    ''' <summary>
    ''' Flags bars whose time of day is strictly earlier than nHour:nMinutes. Example with 9, 30: a
    ''' bar at 09:29 gives -1 and a bar at 09:30 gives 0.
    ''' </summary>
    <CProperty("BeforeTime", "", _
        "Time", "9, 30", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BeforeTime(ByVal nHour As Integer, ByVal nMinutes As Integer) As Single()
        Dim tsCompare As TimeSpan
        Dim tsDate As TimeSpan
        Dim anTime() As Single
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            tsCompare = New TimeSpan(nHour, nMinutes, 0)

            ReDim anTime(0 To SymbolData.NumRec - 1)
            adtDate = SymbolData.ArrDate

            For i = 0 To SymbolData.NumRec - 1
                tsDate = adtDate(i).TimeOfDay
                If (tsDate < tsCompare) Then
                    anTime(i) = -1
                End If
            Next i

            BeforeTime = anTime
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Flags bars that are at least nHourAfter:nMinutesAfter past a reference time, which is taken
    ''' per bar from the daily trade period via MakeTradeDate. The check subtracts the offset from
    ''' the bar's time of day and compares the result with the reference hour and minute. Example:
    ''' with reference 09:30 and offset 0:30, a bar at 10:00 gives 09:30, which is equal, so -1; a
    ''' bar at 09:59 gives 09:29, so 0.
    ''' </summary>
    <CProperty("AfterSessionOpen", "", _
               "Time", "0, 30", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function AfterSessionOpen(ByVal nHourAfter As Integer, ByVal nMinutesAfter As Integer) As Single()
        Dim tpSymbol As INSTradePeriodPC
        Dim tsCompare As TimeSpan
        Dim tsCurrentDate As TimeSpan
        Dim tsOpenTime As TimeSpan
        Dim anTime() As Single
        Dim i As Integer
        Dim dtOpenDate As DateTime
        Dim adtDate() As DateTime
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            ' The daily period with compression 1 is fetched once and reused for every bar's
            ' conversion.
            tpSymbol = SymbolData.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)

            tsCompare = New TimeSpan(nHourAfter, nMinutesAfter, 0)

            ReDim anTime(0 To SymbolData.NumRec - 1)
            adtDate = SymbolData.ArrDate

            For i = 0 To SymbolData.NumRec - 1
                dtOpenDate = tpSymbol.MakeTradeDate(adtDate(i))

                ' Seconds and the date are dropped, so the reference is compared as a plain time
                ' of day.
                tsOpenTime = New TimeSpan(dtOpenDate.Hour, dtOpenDate.Minute, 0)

                tsCurrentDate = adtDate(i).TimeOfDay()

                ' The subtraction can go negative for bars shortly after midnight. For example,
                ' 00:10 minus 0:30 is -00:20, which is below any reference, so the bar stays 0.
                If TimeSpan.Compare(tsCurrentDate.Subtract(tsCompare), tsOpenTime) >= 0 Then
                    anTime(i) = -1
                End If
            Next i

            AfterSessionOpen = anTime
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Flags bars whose time of day plus nHourPrior:nMinutePrior is strictly earlier than the hour
    ''' and minute taken from MakeCloseDate. Example: with reference 16:00 and offset 0:30, a bar at
    ''' 15:29 gives 15:59, so -1; a bar at 15:30 gives 16:00, which is not earlier, so 0.
    ''' </summary>
    <CProperty("BeforeSessionClose", "", _
        "Time", "0, 30", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BeforeSessionClose(ByVal nHourPrior As Integer, ByVal nMinutePrior As Integer) As Single()
        Dim tpSymbol As INSTradePeriodPC
        Dim tsCompare As TimeSpan
        Dim tsCurrentDate As TimeSpan
        Dim tsCloseTime As TimeSpan
        Dim anTime() As Single
        Dim i As Integer
        Dim dtCloseDate As DateTime
        Dim adtDate() As DateTime
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            tpSymbol = SymbolData.TradePeriod(enuPeriodicity.enuPeriodDaily, 1)

            tsCompare = New TimeSpan(nHourPrior, nMinutePrior, 0)

            ReDim anTime(0 To SymbolData.NumRec - 1)
            adtDate = SymbolData.ArrDate

            For i = 0 To SymbolData.NumRec - 1
                dtCloseDate = tpSymbol.MakeCloseDate(adtDate(i))

                tsCloseTime = New TimeSpan(dtCloseDate.Hour, dtCloseDate.Minute, 0)

                tsCurrentDate = adtDate(i).TimeOfDay()

                ' The sum is not wrapped at midnight: 23:50 plus 0:30 is 1.00:20, which exceeds
                ' any reference time of day.
                If TimeSpan.Compare(tsCurrentDate.Add(tsCompare), tsCloseTime) < 0 Then
                    anTime(i) = -1
                End If
            Next i

            BeforeSessionClose = anTime
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns each bar's calendar year as a Single. The Bar* functions below share this structure
    ''' and differ only in the DateTime field they read.
    ''' </summary>
    <CProperty("BarYear", "", _
              "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarYear() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                ' The Integer year converts to Single without loss, since DateTime years stay far
                ' below the range where Single drops integer precision.
                anData(i) = adtDate(i).Year
            Next i

            BarYear = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the month of each bar, from 1 to 12.
    ''' </summary>
    <CProperty("BarMonth", "", _
              "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarMonth() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                anData(i) = adtDate(i).Month
            Next i

            BarMonth = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the day of the month of each bar, from 1 to 31.
    ''' </summary>
    <CProperty("BarDayOfMonth", "", _
             "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarDayOfMonth() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                anData(i) = adtDate(i).Day
            Next i

            BarDayOfMonth = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the weekday number of each bar, from Sunday as 0 through Saturday as 6.
    ''' </summary>
    <CProperty("BarDayOfWeek", "", _
         "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarDayOfWeek() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                ' Option Strict Off allows the DayOfWeek enum to be assigned to Single implicitly,
                ' which yields its underlying integer.
                anData(i) = adtDate(i).DayOfWeek
            Next i

            BarDayOfWeek = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the day of the year of each bar, from 1 to 366; 366 occurs only in leap years.
    ''' </summary>
    <CProperty("BarDayOfYear", "", _
     "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarDayOfYear() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                anData(i) = adtDate(i).DayOfYear
            Next i

            BarDayOfYear = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Returns the hour of each bar on the 24-hour clock, from 0 to 23.
    ''' </summary>
    <CProperty("BarHour", "", _
        "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarHour() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                anData(i) = adtDate(i).Hour
            Next i

            BarHour = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' Returns the minute of each bar, from 0 to 59; seconds are ignored.
    ''' </summary>
    <CProperty("BarMinute", "", _
         "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function BarMinute() As Single()
        Dim i As Integer
        Dim adtDate() As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty


        Try
            adtDate = SymbolData.ArrDate

            ReDim anData(0 To SymbolData.NumRec - 1)

            For i = 0 To SymbolData.NumRec - 1
                anData(i) = adtDate(i).Minute
            Next i

            BarMinute = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function


    ''' <summary>
    ''' For each bar, counts the bars since the start of its trading day, so the day's first bar
    ''' gives 0.
    ''' </summary>
    <CProperty("NumBarsSinceOpen", "", _
        "Time", "", "", "", CProperty.enuLongsShorts.Short), COTLanguageFunctions()> Public Function NumBarsSinceOpen() As Single()
        Dim i As Integer
        Dim nDay As Integer
        Dim tpDay As INSTradePeriodPC
        Dim tpCurrent As INSTradePeriodPC
        Dim adtDate() As DateTime
        Dim dtDay As DateTime
        Dim anData() As Single
        Dim sNativeExceptionInfo As String = String.Empty

        Try
            With SymbolData
                ' tpCurrent uses the chart's own periodicity and compression and is needed only by
                ' the fallback below; tpDay maps each bar to its day start.
                tpCurrent = .TradePeriod(.Periodicity, .Compression)
                tpDay = .TradePeriod(enuPeriodicity.enuPeriodDaily, 1)

                adtDate = .ArrDate

                ReDim anData(0 To .NumRec - 1)

                For i = 0 To .NumRec - 1
                    ' Find day start and set nBarOpen
                    dtDay = tpDay.MakeTradeDate(adtDate(i))
                    ' A non-negative result is used as the index of the record at the day start; a
                    ' negative result sends the bar to the fallback.
                    nDay = .FindRecordByDate(dtDay)

                    If nDay >= 0 Then
                        ' This is an index difference within the loaded data. Example: a day start
                        ' found at index 120 and a bar at index 123 give 3.
                        anData(i) = i - nDay
                    Else
                        ' Fallback when no record index is found: the count is the bar's TBO value
                        ' minus the TBO that the current trade period assigns to the day start.
                        anData(i) = .TBO(i) - tpCurrent.ConvertDateToTBO(dtDay)
                    End If
                Next i
            End With
            NumBarsSinceOpen = anData
            Exit Function

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Function

End Module
