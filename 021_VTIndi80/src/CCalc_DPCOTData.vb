' Derives net-long positions for three Commitments of Traders trader groups and aligns them with a
' price series, bar by bar. Calculate walks the bars and the weekly COT records together: every
' bar takes the record whose date range holds it, and the bars that fall exactly on a record's
' date are listed separately. After Calculate has run, the base-class accessors (ArraySingleData,
' SingleData, ArrayIntegerData, IntegerData, ArrayNumRec) serve the stored arrays by index, and
' the Set members can replace them. Most of the other overrides only raise an error, because this
' calculation has no parameters, dates or trend lines. Every member shares one pattern: errors go
' to modOTError.LogError when the FilterNativeException filter accepts them.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

''' <summary>
''' Calculation with six output arrays: indexes 0 to 4 are per-bar Single series, and index 5 lists
''' bar indexes that fall on report dates. ComClass takes the class ID and then the interface ID.
''' COM clients bind to these values, so they must not change.
''' </summary>
<Microsoft.VisualBasic.ComClass("C1B8F85C-693E-4A72-B227-849179C864C8", _
       "C8F0D895-3194-42CD-85DC-0CB6584FE310")> _
Public NotInheritable Class CCalc_DPCOTData
    Inherits VTBase80.CCalculationsBase : Implements IDisposable

    ''' <summary>
    ''' Count of aligned bars that the five Single series hold. ArrayNumRec reports it for indexes 0
    ''' to 4, and Calculate sets it to the last matched bar index plus one.
    ''' </summary>
    Private mnRecs As Integer
    ''' <summary>
    ''' Count of valid entries in manWeekDPRecs. ArrayNumRec reports it for index 5.
    ''' </summary>
    Private mnWeekRecs As Integer
    ''' <summary>
    ''' Per-bar commercial long minus commercial short (output index 0).
    ''' </summary>
    Private mafNetLongCommercial() As Single
    ''' <summary>
    ''' Per-bar non-commercial long minus non-commercial short (output index 1).
    ''' </summary>
    Private mafNetLongNonCommercial() As Single
    ''' <summary>
    ''' Per-bar unreportable long minus unreportable short (output index 2).
    ''' </summary>
    Private mafNetLongUnreportable() As Single
    ''' <summary>
    ''' Per-bar smallest of the three net values (output index 3).
    ''' </summary>
    Private mafMin() As Single
    ''' <summary>
    ''' Per-bar largest of the three net values (output index 4).
    ''' </summary>
    Private mafMax() As Single
    ''' <summary>
    ''' Bar indexes whose date equals a COT report date, in ascending order (output index 5). Only
    ''' the first mnWeekRecs entries are filled.
    ''' </summary>
    Private manWeekDPRecs() As Integer
    ''' <summary>
    ''' Stored only so that Term can return it and Clone can copy it. Calculate does not read it.
    ''' </summary>
    Private mnTerm As VTBase80.enuTerm

    ''' <summary>
    ''' Returns the integer output array, and only index 5 has one. Calculate sets manWeekDPRecs to
    ''' Nothing when no bar fell on a report date, so callers can get Nothing here.
    ''' </summary>
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 5 : Return CType(VB6.CopyArray(manWeekDPRecs), Integer())
                ' Any other index raises error -2147467263. If the catch filter accepts it, the
                ' error is logged and the function returns Nothing.
                Case Else : Err.Raise(-2147467263) : Return Nothing
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Display labels for the six outputs. The order must match ArraySingleData, ArrayIntegerData
    ''' and ArrayType.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0 : Return "Net Long Commercial"
                    Case 1 : Return "Net Long Non-Commercial"
                    Case 2 : Return "Net Long Unreportable"
                    Case 3 : Return "Net Min"
                    Case 4 : Return "Net Max"
                    Case 5 : Return "Week DP Records"
                    Case Else : Err.Raise(-2147467263) : Return Nothing
                End Select

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Indexes 0 to 4 are Single series and index 5 is an Integer series. Callers can use this to
    ''' choose between ArraySingleData and ArrayIntegerData.
    ''' </summary>
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As VTBase80.CCalculationsBase.enumCalculationArrayType
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteSingle
                Case 1 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteSingle
                Case 2 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteSingle
                Case 3 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteSingle
                Case 4 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteSingle
                Case 5 : Return VTBase80.CCalculationsBase.enumCalculationArrayType.enumCalculationArrayTypeDiscreteInteger
                ' Unlike its sibling members, this one throws ArgumentOutOfRangeException and does
                ' not raise the error code. It still passes through the same catch filter.
                Case Else : Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Function

    ''' <summary>
    ''' Indexes below 5 share mnRecs and index 5 uses mnWeekRecs. Both are only meaningful after
    ''' Calculate, because they start at zero.
    ''' </summary>
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                If (nArrayIndex < 5) Then
                    Return mnRecs
                ElseIf (nArrayIndex < 6) Then
                    Return mnWeekRecs
                Else : Err.Raise(-2147467263)
                End If

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored Single series for indexes 0 to 4 through VB6.CopyArray. Index 5 is an
    ''' Integer array and raises an error here.
    ''' </summary>
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0 : Return CType(VB6.CopyArray(mafNetLongCommercial), Single())
                Case 1 : Return CType(VB6.CopyArray(mafNetLongNonCommercial), Single())
                Case 2 : Return CType(VB6.CopyArray(mafNetLongUnreportable), Single())
                Case 3 : Return CType(VB6.CopyArray(mafMin), Single())
                Case 4 : Return CType(VB6.CopyArray(mafMax), Single())
                Case Else : Err.Raise(-2147467263) : Return Nothing
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Function

    ''' <summary>
    ''' Builds all six outputs from oDP's bar dates and the COT records in oDP.COTCmdtyData.
    ''' lStartRec is not read, so every call recomputes from bar 0.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As VTBase80.COTDPBase, ByVal lStartRec As Integer)
        ' A procedure-level local, so it starts at 0 on each call. It is the cursor into the COT
        ' records and only moves forward, which relies on both date series being in ascending
        ' order.
        Dim lOverlayCmdtyRec As Integer
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Dim oCOTCmdtyData As VTBase80.CCOTCommodityDataBase
            Dim ardtDates() As Date
            Dim bDone As Boolean
            Dim sNetLong As Single
            Dim sNetMax As Single
            Dim sNetMin As Single
            Dim lOverlayDPRec As Integer
            Dim lDPWeekEnd As Integer
            Dim i As Integer

            ' Without COT data the method returns before touching any field. Results from an
            ' earlier Calculate call then remain in place.
            oCOTCmdtyData = oDP.COTCmdtyData
            If (oCOTCmdtyData Is Nothing) Then
                Exit Sub
            End If

            ' An empty COT set also returns early, with the same effect of leaving earlier results
            ' in place.
            If (oCOTCmdtyData.NumRecs = 0) Then
                Exit Sub
            End If

            ' mnRecs first holds the full bar count so that the arrays can be sized. It is
            ' replaced by the matched count at the end.
            mnRecs = oDP.NumRec
            ardtDates = oDP.ArrDate

            lOverlayDPRec = 0
            lDPWeekEnd = 0
            ' Every output is first sized to one slot per bar. A bar that finds no COT record
            ' keeps the default 0 in the Single arrays.
            ReDim mafNetLongCommercial(mnRecs - 1)
            ReDim mafNetLongNonCommercial(mnRecs - 1)
            ReDim mafNetLongUnreportable(mnRecs - 1)
            ReDim mafMin(mnRecs - 1)
            ReDim mafMax(mnRecs - 1)
            ' manWeekDPRecs can need at most one entry per bar, so mnRecs slots always suffice
            ' before it is trimmed.
            ReDim manWeekDPRecs(mnRecs - 1)

            ' Each pass through this loop handles one bar. The inner While either matches that bar
            ' to a COT record or runs the cursor to the last record.
            For i = 0 To (oDP.NumRec - 1)
                bDone = False

                ' The cursor stops at NumRecs - 1 because each test reads Date(cursor + 1). As a
                ' result, the final COT record never starts a range, and bars dated on or after it
                ' get no values.
                While ((lOverlayCmdtyRec < (oCOTCmdtyData.NumRecs - 1)) And (Not (bDone)))
                    ' The bar belongs to record k when Date(k) <= bar date < Date(k + 1),
                    ' comparing dates only. For example, with reports on days 0, 7 and 14, a bar
                    ' on day 3 matches k = 0. A bar on day 7 fails for k = 0, the cursor moves to
                    ' 1, and it then matches.
                    If ((ardtDates(i).Date >= oCOTCmdtyData.Date(lOverlayCmdtyRec).Date) And _
                       (ardtDates(i).Date < CType(oCOTCmdtyData.Date(lOverlayCmdtyRec + 1), Date).Date)) Then

                        ' We have the right overlay record
                        sNetLong = oCOTCmdtyData.CommercialLong(lOverlayCmdtyRec) - oCOTCmdtyData.CommercialShort(lOverlayCmdtyRec)
                        ' Min and max start at the commercial net, so the later Math.Min and
                        ' Math.Max calls compare all three groups. Example: commercial 500 - 800 =
                        ' -300, non-commercial 1200 - 400 = 800 and unreportable 100 - 200 = -100
                        ' give min -300 and max 800.
                        sNetMax = sNetLong
                        sNetMin = sNetLong
                        mafNetLongCommercial(i) = sNetLong

                        ' Non-commercial net for the same record, which also updates the running
                        ' min and max.
                        sNetLong = oCOTCmdtyData.NonCommercialLong(lOverlayCmdtyRec) - oCOTCmdtyData.NonCommercialShort(lOverlayCmdtyRec)
                        sNetMax = Math.Max(sNetMax, sNetLong)
                        sNetMin = Math.Min(sNetMin, sNetLong)
                        mafNetLongNonCommercial(i) = sNetLong

                        ' Unreportable net, the third and last value folded into min and max.
                        sNetLong = oCOTCmdtyData.UnreportableLong(lOverlayCmdtyRec) - oCOTCmdtyData.UnreportableShort(lOverlayCmdtyRec)
                        sNetMax = Math.Max(sNetMax, sNetLong)
                        sNetMin = Math.Min(sNetMin, sNetLong)
                        mafNetLongUnreportable(i) = sNetLong

                        ' The per-bar envelope of the three nets, exposed as output indexes 3 and
                        ' 4.
                        mafMin(i) = sNetMin
                        mafMax(i) = sNetMax
                        bDone = True
                        ' Records one past the latest matched bar. At the end this value becomes
                        ' mnRecs, so trailing bars that never matched are cut off.
                        lOverlayDPRec = i + 1
                        ' Only a bar on exactly the report date is listed. In the day example,
                        ' bars on days 0 and 7 are added and a bar on day 3 is not.
                        If (ardtDates(i).Date = CType(oCOTCmdtyData.Date(lOverlayCmdtyRec), Date).Date) Then
                            manWeekDPRecs(lDPWeekEnd) = i
                            lDPWeekEnd = lDPWeekEnd + 1
                        End If
                    Else
                        ' The bar is outside the current range, so the cursor moves to the next
                        ' record and the test repeats for the same bar. The cursor never moves
                        ' back.
                        lOverlayCmdtyRec = lOverlayCmdtyRec + 1
                    End If
                End While
            Next i

            ' The final counts replace the sizing count. Everything that reads mnRecs and
            ' mnWeekRecs sees only these values from here on.
            mnRecs = lOverlayDPRec
            mnWeekRecs = lDPWeekEnd
            ' When no bar matched, the three net series are released. ArrayNumRec then reports 0
            ' for them.
            If (mnRecs = 0) Then
                mafNetLongCommercial = Nothing
                mafNetLongNonCommercial = Nothing
                mafNetLongUnreportable = Nothing

            Else
                ' ReDim Preserve trims each Single series to the matched count and keeps the
                ' values computed so far.
                ReDim Preserve mafNetLongCommercial(mnRecs - 1)
                ReDim Preserve mafNetLongNonCommercial(mnRecs - 1)
                ReDim Preserve mafNetLongUnreportable(mnRecs - 1)
                ReDim Preserve mafMin(mnRecs - 1)
                ReDim Preserve mafMax(mnRecs - 1)
            End If

            ' When no bar fell on a report date, the index list becomes Nothing. Otherwise it is
            ' trimmed to the filled entries.
            If (mnWeekRecs = 0) Then
                manWeekDPRecs = Nothing
            Else
                ReDim Preserve manWeekDPRecs(mnWeekRecs - 1)
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a new instance with only Term copied. It carries none of the computed arrays, so the
    ''' copy needs its own Calculate call before its data is read.
    ''' </summary>
    Public Overrides Function Clone() As VTBase80.CCalculationsBase
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Dim nNew As VTBase80.CCalculationsBase = New CCalc_DPCOTData()
            nNew.Term = mnTerm
            Return nNew

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' This calculation has no date outputs. The getter raises and logs the error, and the setter
    ''' raises it with no handler, so the error reaches the caller.
    ''' </summary>
    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(-2147467263)
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes one entry of the index-5 list. Any other index raises an error, and lRec
    ''' must be within the array as it was last sized.
    ''' </summary>
    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 5 : Return CType(manWeekDPRecs(lRec), Integer)
                    Case Else : Err.Raise(-2147467263)
                End Select

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                ' The setter has no Try block, so errors from a bad index or a Nothing array reach
                ' the caller.
                Case 5 : manWeekDPRecs(lRec) = CType(Value, Integer)
                Case Else : Err.Raise(-2147467263)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' This string is also what UniqueID returns, so every instance of this class reports the same
    ''' ID.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return "COT Net Longs"

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' This count must stay in step with the Select cases in ArrayName and ArrayType.
    ''' </summary>
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return 6

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The calculation takes no parameters, and the parameter members below depend on that.
    ''' </summary>
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return 0

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Any parameter index raises the error code, because NumParameters is 0.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)
                Return vbNullString

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The getter raises for every index. The setter accepts index 0 and ignores the value, and it
    ''' raises for all other indexes.
    ''' </summary>
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            If (nIndex = 0) Then
            Else
                Err.Raise(-2147467263)
            End If
        End Set
    End Property

    ''' <summary>
    ''' With no parameters there is no default value to report, so every index raises the error
    ''' code.
    ''' </summary>
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Replaces the index-5 list with the array that VB6.CopyArray returns. mnWeekRecs is left as
    ''' it was, so a list of a different length leaves ArrayNumRec(5) out of step.
    ''' </summary>
    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 5 : manWeekDPRecs = CType(VB6.CopyArray(anData), Integer())
                Case Else : Err.Raise(-2147467263)
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces one Single series by index. mnRecs is not changed, so callers must supply arrays
    ''' that match the current length.
    ''' </summary>
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Select Case nArrayIndex
                Case 0 : mafNetLongCommercial = CType(VB6.CopyArray(afData), Single())
                Case 1 : mafNetLongNonCommercial = CType(VB6.CopyArray(afData), Single())
                Case 2 : mafNetLongUnreportable = CType(VB6.CopyArray(afData), Single())
                Case 3 : mafMin = CType(VB6.CopyArray(afData), Single())
                Case 4 : mafMax = CType(VB6.CopyArray(afData), Single())
                Case Else : Err.Raise(-2147467263)
            End Select

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub

    ''' <summary>
    ''' Trend lines do not apply to this calculation, so the error code is raised and then logged if
    ''' the filter accepts it.
    ''' </summary>
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As VTBase80.tTrendLine)
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub


    ''' <summary>
    ''' Per-element access to the five Single series. lRec indexes the trimmed arrays, whose valid
    ''' range is 0 to mnRecs - 1.
    ''' </summary>
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Select Case nArrayIndex
                    Case 0 : Return CType(mafNetLongCommercial(lRec), Single)
                    Case 1 : Return CType(mafNetLongNonCommercial(lRec), Single)
                    Case 2 : Return CType(mafNetLongUnreportable(lRec), Single)
                    Case 3 : Return CType(mafMin(lRec), Single)
                    Case 4 : Return CType(mafMax(lRec), Single)
                    Case Else : Err.Raise(-2147467263)
                End Select

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            ' Like the IntegerData setter, this has no handler, so errors from an out-of-range
            ' index or a Nothing array reach the caller.
            Select Case nArrayIndex
                Case 0 : mafNetLongCommercial(lRec) = CType(Value, Single)
                Case 1 : mafNetLongNonCommercial(lRec) = CType(Value, Single)
                Case 2 : mafNetLongUnreportable(lRec) = CType(Value, Single)
                Case 3 : mafMin(lRec) = CType(Value, Single)
                Case 4 : mafMax(lRec) = CType(Value, Single)
                Case Else : Err.Raise(-2147467263)
            End Select
        End Set
    End Property

    ''' <summary>
    ''' Term is only stored and returned. Clone copies it, but Calculate does not read it.
    ''' </summary>
    Public Overrides Property Term() As VTBase80.enuTerm
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return mnTerm

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuTerm)
            mnTerm = Value
        End Set
    End Property

    ''' <summary>
    ''' Trend line data is not produced here, so the error code is always raised.
    ''' </summary>
    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As VTBase80.tTrendLine
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Function

    ''' <summary>
    ''' The per-record trend line lookup also always raises the error code.
    ''' </summary>
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As VTBase80.tTrendLine
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)
            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns Name, the fixed display string.
    ''' </summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return Name

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Point-and-figure output does not apply to this calculation, and the ByRef arguments are left
    ''' as they were.
    ''' </summary>
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As VTBase80.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As VTBase80.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub

    ''' <summary>
    ''' Wilders pivot data is not produced, so the error code is raised and none of the ByRef
    ''' outputs are set.
    ''' </summary>
    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Function

    ''' <summary>
    ''' A constant 1 that the base class receives through this override.
    ''' </summary>
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Return 1

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
    End Property

    ''' <summary>
    ''' There are no date arrays to replace, so any call raises the error code.
    ''' </summary>
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263)
        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub

    ''' <summary>
    ''' Raises for every index, because ArrayType declares no date outputs.
    ''' </summary>
    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            Err.Raise(-2147467263) : Return Nothing

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' There are no string parameters, so both accessors raise the error code.
    ''' </summary>
    Public Overrides Property StringValue(ByVal nParam As Integer) As String

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263) : Return Nothing

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
                Exit Property
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(-2147467263)
        End Set
    End Property

    ''' <summary>
    ''' There are no Boolean parameters, so both accessors raise the error code.
    ''' </summary>
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try
                Err.Raise(-2147467263)

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(-2147467263)
        End Set
    End Property

    ''' <summary>
    ''' The getter has an empty Try block and returns the default Date, and the setter discards the
    ''' value. No error is raised either way.
    ''' </summary>
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Date)
        End Set
    End Property

    ''' <summary>
    ''' As with DateValue, the getter returns 0 and the setter discards the value.
    ''' </summary>
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double

        Get
            Dim strFilterNativeExceptionPointers As String = String.Empty
            Try

            Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
                VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
            End Try
        End Get
        Set(ByVal Value As Double)
        End Set
    End Property

    ''' <summary>
    ''' Releases the five Single series. manWeekDPRecs and the counts are left as they are, so
    ''' ArrayNumRec can still report nonzero counts after Dispose.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dim strFilterNativeExceptionPointers As String = String.Empty
        Try
            mafNetLongCommercial = Nothing
            mafNetLongNonCommercial = Nothing
            mafNetLongUnreportable = Nothing
            mafMin = Nothing
            mafMax = Nothing

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strFilterNativeExceptionPointers)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strFilterNativeExceptionPointers, False)
        End Try
    End Sub
End Class
