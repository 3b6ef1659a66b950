' Computes one volatility series from a price source's high, low and close arrays and exposes it
' through the accessors that CCalculationsBase defines. A caller sets the period count through
' ParameterValue(0) and then calls Calculate, which hands the work to
' CIndicatorLib.indWildersVolatility and records the record count. Results are read back through
' ArraySingleData, SingleData and ArrayNumRec. Calls share the period count, the term, the result
' array and its record count. Only array index 0 and parameter index 0 are supported, and the
' integer, date, trend-line, point-and-figure, pivot and typed-value accessors all raise the same
' error code. An exception inside a Try is logged with LogError only when the When filter's call
' to FilterNativeException accepts it; otherwise it propagates.
Option Strict Off
Option Explicit On

Imports VTBase80

''' <summary>
''' The two GUIDs are the COM class and interface identifiers, so changing either breaks COM clients
''' built against them.
''' </summary>
<ComClass("FF3C05FA-4033-411C-AB10-1627EF0BDFE8", "ECDC9BD1-D8AA-43B2-A5ED-ACB4A4267B9F")> _
Public NotInheritable Class CCalc_DPVolatility
    Inherits VTBase80.CCalculationsBase
    Implements System.IDisposable

    ''' <summary>
    ''' Lookback length, exposed as parameter 0. The field starts at 0, so Calculate does nothing
    ''' until a caller sets it; ParameterValueDefault only reports 14 and never assigns it.
    ''' </summary>
    Private mnNumPeriods As Short
    ''' <summary>
    ''' Record count of the price source at the last Calculate that got past its guards, reported by
    ''' ArrayNumRec. SetArraySingleData and Dispose leave it as it is.
    ''' </summary>
    Private mlNumRec As Integer
    ''' <summary>
    ''' Output series for array index 0. It is Nothing until the first Calculate or
    ''' SetArraySingleData, and Calculate treats Nothing as a request to recompute from record 0.
    ''' </summary>
    Private mafVolatility() As Single

    ''' <summary>
    ''' Only stored, returned by Term and copied by Clone; Calculate never reads it.
    ''' </summary>
    Private mnTerm As VTBase80.enuTerm

    Public Overrides ReadOnly Property Name() As String
        Get
            Dim sProcName As String = String.Empty

            Try

                ' The same text is the prefix of UniqueID.
                Name = "Volatility"

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                ' Runs only when FilterNativeException accepts the exception; Err.Number and
                ' Err.Description then describe it, and the getter returns its type's default
                ' value instead of throwing. Every other Catch in this class follows the same
                ' pattern.
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Dim sProcName As String = String.Empty

            Try

                ' With 14 periods this yields "Volatility (14)", so two instances with equal
                ' period counts produce equal IDs whatever their Term.
                UniqueID = Name & " (" & mnNumPeriods & ")"

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides Property Term() As VTBase80.enuTerm
        Get
            Dim sProcName As String = String.Empty

            Try

                Term = mnTerm

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuTerm)
            mnTerm = Value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Dim sProcName As String = String.Empty

            Try

                ' Must match the indices accepted by ParameterName, ParameterValue and
                ' ParameterValueDefault, which is index 0 alone.
                NumParameters = 1

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Dim sProcName As String = String.Empty

            Try

                ' Index 0 is the period count; any other index raises the shared error code and
                ' goes to the Catch below.
                Select Case nIndex
                    Case 0 : ParameterName = "Number of Periods"
                    Case Else
                        Err.Raise(&H80004001)
                        ParameterName = ""
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Dim sProcName As String = String.Empty

            Try

                Select Case nIndex
                    ' The Short widens to Single, so a period count of 14 reads back as 14.0.
                    Case 0 : ParameterValue = mnNumPeriods

                    Case Else : Err.Raise(&H80004001)
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            ' The setter has no Try, so errors from Err.Raise or CShort reach the caller directly
            ' instead of being logged.
            Select Case nIndex
                ' CShort rounds to the nearest whole number with ties to even (14.4 and 14.5 give
                ' 14, 15.5 gives 16), and a value outside the Short range throws
                ' OverflowException. A zero or negative result turns Calculate into a no-op.
                Case 0 : mnNumPeriods = CShort(fValue)

                Case Else : Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Dim sProcName As String = String.Empty

            Try

                Select Case nIndex
                    ' Reported to callers only; the field keeps whatever ParameterValue last set.
                    Case 0 : ParameterValueDefault = 14
                    Case Else : Err.Raise(&H80004001)
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Dim sProcName As String = String.Empty

            Try

                ' One output series, matched by ArrayName, ArrayNumRec, ArrayType and the
                ' single-data accessors at index 0.
                NumArrays = 1

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Dim sProcName As String = String.Empty

            Try

                Select Case nArrayIndex
                    Case 0 : ArrayName = "Volatility"
                    Case Else
                        Err.Raise(&H80004001)
                        ArrayName = ""
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Dim sProcName As String = String.Empty

            Try

                Select Case nArrayIndex
                    ' Comes from the last successful Calculate, not from the length of
                    ' mafVolatility, so the two can differ after SetArraySingleData.
                    Case 0 : ArrayNumRec = mlNumRec
                    Case Else : Err.Raise(&H80004001)
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As VTBase80.CCalculationsBase.enumCalculationArrayType

        Dim sProcName As String = String.Empty

        Try

            Select Case nArrayIndex
                Case 0 : ArrayType = VTBase80.CCalculationsBase.enumCalculationArrayType.basPrimary
                ' This index check throws a .NET exception instead of calling Err.Raise, but it
                ' passes through the same filter and logging.
                Case Else : Throw New ArgumentOutOfRangeException(NameOf(nArrayIndex), nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

            Exit Function

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()

        Dim sProcName As String = String.Empty

        Try

            Select Case nArrayIndex
                ' Returns a copy, so callers that edit the result cannot change the stored series.
                ' The method returns Nothing when nothing has been calculated or set.
                Case 0 : If mafVolatility Is Nothing Then ArraySingleData = Nothing Else ArraySingleData = CType(mafVolatility.Clone(), Single())
                Case Else
                    Err.Raise(&H80004001)
                    ArraySingleData = Nothing
            End Select

            Exit Function

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)

        Dim sProcName As String = String.Empty

        Try

            Select Case nArrayIndex
                ' Stores a copy, so the caller may reuse its array afterwards. A Nothing argument
                ' makes Clone throw, which the Catch below handles, and mlNumRec is not updated
                ' here.
                Case 0 : mafVolatility = CType(afData.Clone(), Single())
                Case Else : Err.Raise(&H80004001)
            End Select

            Exit Sub

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Dim sProcName As String = String.Empty

            Try

                Select Case nArrayIndex
                    ' Reads the stored array directly, without copying; lRec is zero-based. An
                    ' index outside the array, or a Nothing array, throws and is handled by the
                    ' Catch below.
                    Case 0 : SingleData = mafVolatility(lRec)
                    Case Else : Err.Raise(&H80004001)
                End Select

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Select Case nArrayIndex
                ' Writes in place without a Try, so an out-of-range lRec or a Nothing array throws
                ' to the caller. A later Calculate may overwrite this record if it lies at or
                ' after the restart point.
                Case 0 : mafVolatility(lRec) = Value
                Case Else : Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()

        Dim sProcName As String = String.Empty

        Try

            ' This class produces no integer arrays, so every call raises the code used for
            ' unsupported indices.
            Err.Raise(&H80004001)
            ArrayIntegerData = Nothing

            Exit Function

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)

        Dim sProcName As String = String.Empty

        Try

            Err.Raise(&H80004001)

            Exit Sub

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Dim sProcName As String = String.Empty

            Try

                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function TrendLineData(bUpper As Boolean, ByVal lTrendLineRec As Integer) As VTBase80.tTrendLine

        Dim sProcName As String = String.Empty

        Try

            ' Trend-line data is not produced here; this method, SetTrendLineData and
            ' TrendLineDataByRecord all raise.
            Err.Raise(&H80004001)

            Exit Function

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Public Overrides Sub SetTrendLineData(bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As VTBase80.tTrendLine)

        Dim sProcName As String = String.Empty

        Try

            Err.Raise(&H80004001)

            Exit Sub

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(bUpper As Boolean, ByVal lRec As Integer) As VTBase80.tTrendLine
        Get
            Dim sProcName As String = String.Empty

            Try

                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides Function Clone() As VTBase80.CCalculationsBase

        Dim sProcName As String = String.Empty

        Try

            Dim oNewCalc As VTBase80.CCalculationsBase
            ' The new instance gets only Term and the period count, not the result array or
            ' mlNumRec, so it must be calculated before its data is read.
            oNewCalc = New CCalc_DPVolatility

            oNewCalc.Term = mnTerm
            ' Going through the setter reapplies CShort, which leaves an already whole period
            ' count unchanged.
            oNewCalc.ParameterValue(0) = ParameterValue(0)

            Clone = oNewCalc

            Exit Function

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)

        Dim sProcName As String = String.Empty

        Try

            Dim ol As New CIndicatorLib
            ' With no records or a non-positive period count, the previous results and mlNumRec
            ' stay as they were.
            If oDP.NumRec <= 0 Then Exit Sub
            If mnNumPeriods <= 0 Then Exit Sub

            ' Backs the start up by one window so that every bar whose lookback covers a changed
            ' record is recomputed. For example, a start of 100 with 14 periods gives 100 - 14 + 1
            ' = 87.
            nStartRec = CInt(nStartRec - mnNumPeriods + 1)

            ' A start of 5 with 14 periods gives -8, which is clamped to 0.
            If nStartRec < 0 Then nStartRec = 0
            ' With no earlier results there is nothing to keep, so the whole series is computed
            ' whatever start the caller passed.
            If mafVolatility Is Nothing Then nStartRec = 0

            ' Captured before the call so that the count passed below and the value ArrayNumRec
            ' reports agree.
            mlNumRec = oDP.NumRec

            ' Passes a start and a count: 500 records with a start of 87 give a count of 413,
            ' covering records 87 through 499. mafVolatility is given as the destination argument,
            ' after the three price arrays and the period count.
            ol.indWildersVolatility(nStartRec, mlNumRec - nStartRec, oDP.ArrHigh, oDP.ArrLow, _
                                    oDP.ArrClose, CInt(mnNumPeriods), mafVolatility)

            Exit Sub

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As VTBase80.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As VTBase80.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)

        Dim sProcName As String = String.Empty

        Try

            ' Point-and-figure output is not produced; the ByRef arguments are left as the caller
            ' passed them.
            Err.Raise(&H80004001)

            Exit Sub
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean

        Dim sProcName As String = String.Empty

        Try

            ' Pivot data is not produced; none of the ByRef outputs are assigned.
            Err.Raise(&H80004001)

            Exit Function
            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer

        Get
            Dim sProcName As String = String.Empty

            Try

                ' A constant that does not vary with the period count or the term.
                UpdateOrder = 4

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Dim sProcName As String = String.Empty

            Try

                ' Date data is not produced; the getter and setter here, SetArrayDateData and
                ' ArrayDateData all raise.
                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)

        Dim sProcName As String = String.Empty

        Try

            Err.Raise(&H80004001)

            Exit Sub
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub
    Public Overrides Function ArrayDateData(nArrayIndex As Integer) As Date()

        Dim sProcName As String = String.Empty

        Try

            Err.Raise(&H80004001)
            ArrayDateData = Nothing

            Exit Function
            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Function
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Dim sProcName As String = String.Empty

            Try

                ' The string, boolean, date and double parameter accessors all raise; the period
                ' count is reachable only through ParameterValue.
                Err.Raise(&H80004001)
                StringValue = Nothing

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Dim sProcName As String = String.Empty

            Try

                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Dim sProcName As String = String.Empty

            Try

                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Dim sProcName As String = String.Empty

            Try

                Err.Raise(&H80004001)

                Exit Property

                ' - Standard VT-Error handling -
            Catch ex As System.Exception When FilterNativeException(
                IntPtr.Zero, sProcName)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose

        Dim sProcName As String = String.Empty

        Try

            ' Drops only the result array. The period count, term and mlNumRec remain, so a later
            ' Calculate still runs and, finding the array Nothing, recomputes from record 0.
            mafVolatility = Nothing

            Exit Sub

            ' - Standard VT-Error handling -
        Catch ex As System.Exception When FilterNativeException(
            IntPtr.Zero, sProcName)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sProcName, False)
        End Try
    End Sub


End Class
