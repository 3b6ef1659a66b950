Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VTBase80

''' <summary>
''' ComClass exposes the class to COM under these class and interface GUIDs. COM clients bind by
''' them, so changing either breaks existing registrations.
''' </summary>
<ComClass("BC1222FF-D107-4A69-A4AB-11D15E65ABC8", "2AA322EC-5786-4681-AC4E-1B0128AA374D")> _
Public NotInheritable Class CCalc_DPMedian
    Inherits CCalculationsBase
    Implements IDisposable

    ''' <summary>
    ''' Sets the moving-average length and how far Calculate backs up its start. It is a Short, so
    ''' values coming from the Single-typed ParameterValue setter are rounded on the way in.
    ''' </summary>
    Private mnNumPeriods As Short
    Private mlNumRec As Integer

    'CALCULATION ARRAYS:
    Private mafMedian() As Single   'essentially wasting this array, but ok for now
    ''' <summary>
    ''' Filled by indSimpleMovAvg in Calculate. While it is Nothing, the next Calculate is treated
    ''' as a first, full calculation.
    ''' </summary>
    Private mafMAMedian() As Single 'This is the final, smoothed median

    ''' <summary>
    ''' Stored and returned by Term and copied by Clone. Nothing in the calculation reads it.
    ''' </summary>
    Private mnTerm As enuTerm

    Public Overrides ReadOnly Property Name() As String
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the name of the Calc indicator.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' UniqueID is built from this text, so renaming the Calc also changes its
                ' UniqueID.
                Name = "Median MovAvg"
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                ' The When filter runs before the stack unwinds, which is why
                ' Marshal.GetExceptionPointers is read there. sNativeInfo is then appended to the
                ' log text. If the filter returns False, the exception goes to the caller
                ' unlogged. When it is caught, the getter returns the default of its type, here
                ' Nothing. Every member below that has a Try uses this same pattern.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the unique name of the Calc indicator with its parameters.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' With the default 14 periods this gives "Median MovAvg (14)". Because the ID is
                ' built from Name and the period count, changing either one changes the ID.
                UniqueID = Name & " (" & CStr(CInt(mnNumPeriods)) & ")"
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ' Please refer to the Appendix E in the "OneTick Indicator SDK
    ' manual" for an example on how we implemented the CCalc_DPMedian 
    ' class using a pre-existing VB Indicator.
    Public Overrides Property Term() As enuTerm
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the specific term of the Calc indicator.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter stores any value without a check, and Clone passes it on to the new
                ' instance.
                Term = mnTerm
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

        Set(ByVal Value As enuTerm)
            '*************************************************************************
            'DESCRIPTION:   Place holder for the specific term of the Calc indicator.
            '               We just don't allow different terms in VTIndicatos80 dll
            '*************************************************************************
            mnTerm = Value
        End Set
    End Property
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the number of parameters used in the calculation of the Calc
            '               Compute this once at startup, save here, and return the saved value.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' Must stay in step with ParameterName, ParameterValue and ParameterValueDefault,
                ' which accept only index 0.
                NumParameters = 1
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get

    End Property
    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the name of the i-th parameter.
            'PARAMETERS:    nIndex - zero based parameter index: 0, 1, ..
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                Case 0
                    ParameterName = "Number of Periods"
                Case Else
                    ' Any index other than 0 raises E_NOTIMPL (&H80004001). When the filter
                    ' catches it, the getter returns Nothing.
                    Err.Raise(&H80004001)
                    ParameterName = Nothing
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the current value of the i-th parameter as single.
            'PARAMETERS:    nIndex - zero based parameter index: 0, 1, ...
            'Note: either ParameterSingleValue,ParameterIntegerValue, ParameterBooleanValue or 
            'ParameterStringValue property will be used depending on ParameterType
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex
                Case 0
                    ParameterValue = mnNumPeriods
                Case Else
                    ' Any index other than 0 raises E_NOTIMPL. When it is caught, the getter
                    ' returns 0.
                    Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal fValue As Single)

            ' This setter has no Try, so an unsupported index or an overflow reaches the caller
            ' directly and is not logged.
            Select Case nIndex
            Case 0
                ' The implicit Single to Short conversion rounds to nearest, ties to even: 14.4
                ' gives 14, 14.5 gives 14, 15.5 gives 16. A value outside the Short range throws
                ' OverflowException. No range check is made, so 0 or a negative count is stored as
                ' given. In Calculate, a count of 0 puts the start one bar past the changed bar.
                mnNumPeriods = fValue
            Case Else
                Err.Raise(&H80004001)
            End Select

        End Set

    End Property


    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the default value for the i-th parameter as single.
            'PARAMETERS:    nIndex - zero based parameter index: 0, 1, ...
            'NOTES:         Default values can be set from within the property page.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nIndex

                Case 0
                    ParameterValueDefault = 14
                Case Else
                    Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the number of single arrays that will be calculated
            '               by this Calc.
            'NOTES:         This is the first method that VBM will call after loading
            '               a Calc. It uses it to automatically create CalcData
            '               object for the user-defined study. The CalcData object
            '               holds the resulting data and provides access to it.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' Must stay in step with ArrayName, ArrayType, ArrayNumRec, ArraySingleData and
                ' SingleData, which serve only index 0.
                NumArrays = 1
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            '*************************************************************************
            'DESCRIPTION:    Return the names of the data arrays built by this Calc.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                Case 0
                    ArrayName = "Median"
                Case Else
                    Err.Raise(&H80004001)
                    ArrayName = Nothing
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            '*************************************************************************
            'DESCRIPTION:   Return the number of the calculated recods.
            'NOTES:         Called by CData Object to get the resulting array bounrds.
            '               OPTIONAL.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                Case 0
                    ' Holds the bar count from the last Calculate that had bars, and 0 before
                    ' then.
                    ArrayNumRec = mlNumRec
                Case Else
                    Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Overloads Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        '*************************************************************************
        'DESCRIPTION:   Return the type of the resulting data array.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        'RETURNS:       Array type value from enumCalculationArrayType
        'NOTES:         All array must be of a same type (CalcSingleArray or CalcIntegerArray
        '               or CalcDateArray)
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
            Case 0
                ' Single is the only array type served. The integer and date accessors all raise
                ' E_NOTIMPL.
                ArrayType = enumCalculationArrayType.CalcSingleArray
            Case Else
                ' Unlike the other members, this one throws ArgumentOutOfRangeException instead of
                ' raising E_NOTIMPL, so the filter and the log see a different exception type for
                ' a bad index.
                Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overloads Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        '*************************************************************************
        'DESCRIPTION:   Return the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        'RETURNS:       Array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
            Case 0
                If mafMAMedian Is Nothing Then
                    ArraySingleData = Nothing
                Else
                    ' A copy is returned, so the host can change what it receives without touching
                    ' mafMAMedian. Because the elements are Single, the shallow Clone is a full
                    ' copy. Before the first Calculate, or after Dispose, the array is Nothing and
                    ' Nothing is returned.
                    ArraySingleData = mafMAMedian.Clone
                End If
            Case Else
                Err.Raise(&H80004001)
                ArraySingleData = Nothing
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        '*************************************************************************
        'DESCRIPTION:   Set the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        '               afData()[in] - array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Select Case nArrayIndex
            Case 0
                ' Replaces the index-0 array with the result of CopyArray. Later SingleData reads
                ' and ArraySingleData calls return these values until Calculate or Dispose changes
                ' the array.
                mafMAMedian = CopyArray(afData)
            Case Else
                Err.Raise(&H80004001)
            End Select
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                Select Case nArrayIndex
                Case 0
                    ' lRec indexes the array directly. Before the first Calculate the array is
                    ' Nothing and the read throws. An lRec outside 0 to the last element also
                    ' throws. Either exception goes through the filter below.
                    SingleData = mafMAMedian(lRec)
                Case Else
                    Err.Raise(&H80004001)
                End Select
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As Single)
            '*************************************************************************
            'DESCRIPTION:   Put the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Select Case nArrayIndex
            Case 0
                ' This setter has no Try, so writing to a missing array or an out-of-range bar
                ' throws straight to the caller.
                mafMAMedian(lRec) = Value
            Case Else
                Err.Raise(&H80004001)
            End Select

        End Set

    End Property

    Public Overloads Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        '*************************************************************************
        'DESCRIPTION:   Return the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        'RETURNS:       Array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            ' Integer arrays are not served by this Calc. When the raise is caught, the function
            ' returns Nothing.
            Err.Raise(&H80004001)
            ArrayIntegerData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        '*************************************************************************
        'DESCRIPTION:   Set the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        '               anData()[in] - array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub


    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below has no Try, so its E_NOTIMPL always reaches the caller
                ' unlogged. When the getter's raise is caught, it returns 0.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As Integer)
            '*************************************************************************
            'DESCRIPTION:   Put the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property


    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        '*************************************************************************
        'DESCRIPTION:   Returns the specific trend line data as tTrendLine record.
        'PARAMETERS:    bUpper[in] - whether the upper or lower trend line
        '               lTrendLineRec[in] - trend line record to access
        'RETURNS:       The trend line data record
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            ' When the raise is caught, the caller gets a default tTrendLine.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        '*************************************************************************
        'DESCRIPTION:   Sets the specific trend line data as tTrendLine record.
        'PARAMETERS:    bUpper[in] - whether the upper or lower trend line
        '               lTrendLineRec[in] - trend line recod to access
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            '*************************************************************************
            'DESCRIPTION:   Gets the specific trend line data for the given bar index.
            'PARAMETERS:    bUpper[in] - whether the upper or lower trend line
            '               lRec[in] - target bar number
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' When the raise is caught, the caller gets a default tTrendLine.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Overrides Function Clone() As CCalculationsBase
        '*************************************************************************
        'DESCRIPTION:   Return a clone of this class.
        'NOTES:         This new object has the exact copy of all the parameters.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            ' The clone gets only the term and the period count. Its arrays start as Nothing, so
            ' its first Calculate covers the whole series. ParameterValue round-trips the Short
            ' through Single, which is exact for every Short value.
            Dim cm As CCalculationsBase = New CCalc_DPMedian
            cm.Term = mnTerm
            ' This goes through the ParameterValue setter, which has no Try of its own; a failure
            ' there is handled by this method's filter.
            cm.ParameterValue(0) = ParameterValue(0)
            Clone = cm
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
        '*************************************************************************
        'DESCRIPTION:   Calculate the bar data values.
        'PARAMETERS:    oDP[in] - OneTick tick data object
        '               nStartRec[in] - the record to begin calculating at.
        '               NOTE: This is the new updated record or the oldest record
        '               added to the chart in the case of a multiple add.
        '               Otherwise this is the only new record added.
        'NOTES:         In this method you should check if this is the first time
        '               calculating. If so, you should calculate array for the entire
        '               bar object. Otherwise, calculate the result only for the
        '               last bar.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Dim oIndiLib As New CIndicatorLib

            ' With no bars, both arrays and mlNumRec keep whatever the previous call left in them.
            If oDP.NumRec <= 0 Then Exit Sub        'No bars to calculate

            'Calendar indicator & Other multi-term data issue
            'Segments of data may not be in time order
            nStartRec = nStartRec - mnNumPeriods + 1
            ' The line above moves the start back by mnNumPeriods - 1 bars so that every
            ' moving-average window containing the changed bar is recomputed. With nStartRec 100
            ' and 14 periods, the start becomes 87, which is the first bar of the window ending at
            ' 100. Near the start of the series the result goes negative (5 - 14 + 1 = -8), and
            ' this clamps it to bar 0.
            If nStartRec < 0 Then nStartRec = 0
            ' mafMAMedian stays Nothing until indSimpleMovAvg fills it, so it also serves as the
            ' first-calculation flag. While it is Nothing, the whole series is computed from bar 0
            ' whatever nStartRec was. Dispose and a fresh Clone both return to this state.
            If mafMAMedian Is Nothing Then nStartRec = 0   'First calculation

            ' mlNumRec is set before either calculation step, so ArrayNumRec reports the new bar
            ' count even if the median step returns False or throws.
            mlNumRec = oDP.NumRec

            ' The count passed is the number of bars from the start to the end of the series: with
            ' 120 bars and a start of 87 that is 33. Smoothing runs only when the median step
            ' returns True. On False, mafMAMedian keeps its values from the previous call.
            If oIndiLib.indMedianPrice(nStartRec, oDP.NumRec - nStartRec, oDP.ArrHigh, oDP.ArrLow, mafMedian) Then
                'Smooth the median
                Call oIndiLib.indSimpleMovAvg(nStartRec, oDP.NumRec - nStartRec, mafMedian, mnNumPeriods, mafMAMedian)
            Else
                'Some problem in the data (nStartRec beyond bar data?) 
            End If
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As VTBase80.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        '*************************************************************************
        'DESCRIPTION:   Return Point and Figure data
        'PARAMETERS:    atColumns()[out] -  PnF columns
        '               nNumColumns[out] - total number of columns
        '               atBoxes()[out] - PnF box data
        '               nNumBoxes[out] - total number of box records
        '               afData()[out] - data array for each PnF box
        'NOTES:         This method is required for NumArrays > 0
        '               You have to redefined this method to open "Delete Column"
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            ' When the raise is caught, every ByRef output is left as the caller passed it.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try


    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        '*************************************************************************
        'DESCRIPTION:    Returns Wilder's pivot data at the current bar
        'PARAMETERS:     nRec[in]                - record number
        '                nPivotType[out]         - type 1 or -1. Start with up trend
        '                                          or down trend
        '                fNewPivot[out]          - pivot value, nPivotType=1 for high
        '                                          pivot, -1 for low pivot
        '                nNewPivotBar[out]       - bar number for the pivot
        '                anLowBar()[out]         - array of low bar numbers.
        '                                          anLowBar(0)=more recent bar
        '                afLowPivot()[out]       - array of low pivots.
        '                                          afLowPivot(0)=more recent low
        '                anHighBar()[out]        - array of high bar numbers.
        '                                          anHighBar(0)=more recent bar
        '                afHighPivot()[out]      - array of high pivots.
        '                                          -- VTNFA=more recent high
        '                bSignalOK()[out]        - at L/H trendline
        'NOTES:          Only needed if Calc turned on as a Wilder's pivot point
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            ' When the raise is caught, the function returns False and leaves every ByRef output
            ' as passed.
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function


    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            '*************************************************************************
            'DESCRIPTION:   Return whether the calculation uses the results of
            '               other Calcs or uses its own results and therefore needs
            '               to be called after its dependencies are computed.
            'RESULT: if N, Calc put before PriceSeries in drop down menu, if Y, Calc put after PriceSeries in drop down menu
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                UpdateOrder = 2
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below has no Try, so its E_NOTIMPL always reaches the caller. When
                ' the getter's raise is caught, it returns the default Date.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal dDate As Date)
            '*************************************************************************
            'DESCRIPTION:   Put the target array value for the specific nArrayIndex
            '               and the bar index lRec.
            'PARAMETERS:    nArrayIndex[in] - zero based target array index
            '               lRec[in] - target bar number
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        '*************************************************************************
        'DESCRIPTION:   Set the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        '               adData()[in] - array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        '*************************************************************************
        'DESCRIPTION:   Return the target array values.
        'PARAMETERS:    nArrayIndex[in] - zero based target array index
        'RETURNS:       Array values
        'NOTES:         VB does not support passing of arrays in user types,
        '               so this method is used instead.
        '*************************************************************************
        Dim sNativeInfo As String = String.Empty
        Try
            Err.Raise(&H80004001)
            ArrayDateData = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the nParam'th string variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of string variable. It is zero based.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below raises without a Try. When the getter's raise is caught, it
                ' returns Nothing.
                Err.Raise(&H80004001)
                StringValue = Nothing
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As String)
            '*************************************************************************
            'DESCRIPTION:   Put the nParam'th string variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of string variable. It is zero based.
            '               Value[in] - string value to be set for the string variable
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the nParam'th boolean variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of boolean variable. It is zero based.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below raises without a Try. When the getter's raise is caught, it
                ' returns False.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As Boolean)
            '*************************************************************************
            'DESCRIPTION:   Get the nParam'th boolean variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of boolean variable. It is zero based.
            '               Value[in] - boolean value to be set for the boolean variable
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the nParam'th date variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of date variable. It is zero based.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below raises without a Try. When the getter's raise is caught, it
                ' returns the default Date.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As Date)
            '*************************************************************************
            'DESCRIPTION:   Put the nParam'th date variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of date variable. It is zero based.
            '               Value[in] - date value to be set for the date variable
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            '*************************************************************************
            'DESCRIPTION:   Get the nParam'th double variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of double variable. It is zero based.
            '*************************************************************************
            Dim sNativeInfo As String = String.Empty
            Try
                ' The setter below raises without a Try. When the getter's raise is caught, it
                ' returns 0.
                Err.Raise(&H80004001)
            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try

        End Get

        Set(ByVal Value As Double)
            '*************************************************************************
            'DESCRIPTION:   Put the nParam'th double variable value. It is not used yet.
            'PARAMETERS:    nParam[in] - number of double variable. It is zero based.
            '               Value[in] - double value to be set for the double variable
            '*************************************************************************
            Err.Raise(&H80004001)

        End Set

    End Property

    ''' <summary>
    ''' Clearing both arrays returns the object to its pre-calculation state: ArraySingleData gives
    ''' Nothing and the next Calculate starts at bar 0. The object stays usable afterwards.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        'COM  To make CCW transparent to Common Language Runtime, please do NOT override 
        'DisposeOTFac(oObj) or Dispose(). Please refer to OTFactory.dll=Dispose()
        'VTFac.dll should not need DisposeOTFac(oObj) or Dispose() either
        'If you need to Dispose anything in VT_Indicators.dll, please use CalcDispose()
        Dim sNativeInfo As String = String.Empty
        Try
            mafMedian = Nothing
            mafMAMedian = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

End Class
