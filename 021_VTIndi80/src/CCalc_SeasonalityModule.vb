' Computes a seasonality indicator from a data provider's closing prices and dates. Each record's
' one-period percent change is grouped by its position within its calendar year, then averaged
' geometrically across years. The averages are compounded into two percent curves: one value per
' input record, and one value per position within a year. The host reads both curves by index 0 or
' 1 through the CCalculationsBase array members ArrayName, ArrayNumRec, ArraySingleData and
' SingleData. Until Calculate runs, and again after Dispose, both fields are Nothing. Term is the
' only setting kept, and most other base members raise error &H80004001, the standard COM
' not-implemented HRESULT.
Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTBase80.CCalculationsBase
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' The fixed class and interface GUIDs in ComClass are what COM clients use to find this class, so
''' they must not change while clients depend on them.
''' </summary>
<ComClass("FF92D849-7DC5-43DA-97F6-A4801EBCA052", "9EE97C4B-213C-4C81-A483-A948E18344BE")> _
Public NotInheritable Class CCalc_SeasonalityModule
    Inherits CCalculationsBase
    Implements IDisposable

    'local variable(s) to hold property value(s)
    Private mnNumPeriods As Short
    Private mlNumRec As Integer
    ''' <summary>
    ''' Per-record result of the last Calculate, in percent, with length oDP.NumRec. Records in the
    ''' first calendar year of the input are never visited, so they keep 0.
    ''' </summary>
    Private mafSeasonality() As Single
    ''' <summary>
    ''' One-year profile in percent, indexed by position within a year. Its length equals the
    ''' largest record count found in any year Calculate processed, and it is empty when the input
    ''' spans a single calendar year.
    ''' </summary>
    Private mafSeasonalityYear() As Single

    'temp storage
    Private mnTerm As enuTerm

    ''' <summary>
    ''' UniqueID returns this same text, so renaming the indicator also changes its identifier.
    ''' </summary>
    Public Overrides ReadOnly Property Name() As String
        Get
            Const METHOD_NAME As String = "Name"
            Dim ERR_STR As String = String.Empty

            ' Every member uses this pattern. An exception is logged only when
            ' FilterNativeException accepts it, and ERR_STR is appended after the stack trace. The
            ' Catch does not rethrow, so the member then returns its default value.
            Try

                '18 characters
                Name = "Seasonality Module"

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                ' In DEBUGON builds the error is logged and Debug.Assert(False) breaks into the
                ' debugger.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                ' Release builds pass an extra False to LogError and have no assertion. The
                ' exception is swallowed here as well.
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Const METHOD_NAME As String = "UniqueID"
            Dim ERR_STR As String = String.Empty

            Try

                ' Delegates to Name, so the two always match.
                UniqueID = Name

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Calculate never reads mnTerm. Clone is the only member that copies it.
    ''' </summary>
    Public Overrides Property Term() As enuTerm
        Get
            Const METHOD_NAME As String = "Term"
            Dim ERR_STR As String = String.Empty

            Try

                Term = mnTerm

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As enuTerm)
            ' The setter has no Try, but it only stores the value.
            mnTerm = Value
        End Set
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Const METHOD_NAME As String = "NumParameters"
            Dim ERR_STR As String = String.Empty

            Try

                ' The indicator takes no numeric parameters, so no index is valid for
                ' ParameterName, ParameterValue or ParameterValueDefault.
                NumParameters = 0

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Const METHOD_NAME As String = "ParameterName"
            Dim ERR_STR As String = String.Empty

            Try

                ' Raises for every index because NumParameters is 0. The assignment after it is
                ' never reached.
                Call Err.Raise(&H80004001)
                ParameterName = vbNullString

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Const METHOD_NAME As String = "ParameterValue"
            Dim ERR_STR As String = String.Empty

            Try

                ' No parameter exists to read, so the getter raises and, after logging, returns 0.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal fValue As Single)
            ' This setter has no Try block, so the error reaches the caller directly without being
            ' logged.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Const METHOD_NAME As String = "ParameterValueDefault"
            Dim ERR_STR As String = String.Empty

            Try

                ' Raises for every index, consistent with NumParameters being 0.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Const METHOD_NAME As String = "NumArrays"
            Dim ERR_STR As String = String.Empty

            Try

                ' Two result arrays, indexes 0 and 1. ArrayName, ArrayNumRec, ArrayType and
                ' ArraySingleData all accept exactly these two indexes.
                NumArrays = 2

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Const METHOD_NAME As String = "ArrayName"
            Dim ERR_STR As String = String.Empty

            Try

                ' Index 0 is the per-record curve and index 1 is the one-year profile.
                Select Case nArrayIndex
                    Case 0
                        ArrayName = "Seasonality"
                    Case 1
                        ArrayName = "Pure Data"
                    Case Else
                        Call Err.Raise(&H80004001)
                        ArrayName = vbNullString
                End Select

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Const METHOD_NAME As String = "ArrayNumRec"
            Dim ERR_STR As String = String.Empty

            Try

                Select Case nArrayIndex
                    Case 0
                        ' Reads Length directly. Before Calculate or after Dispose the field is
                        ' Nothing, and the access throws into the Catch instead of returning 0.
                        ArrayNumRec = mafSeasonality.Length
                    Case 1
                        ' Reports 0 when Calculate exited early or the input covered only one
                        ' calendar year, because the array is then empty.
                        ArrayNumRec = mafSeasonalityYear.Length
                    Case Else
                        Call Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Const METHOD_NAME As String = "ArrayType"
        Dim ERR_STR As String = String.Empty

        Try

            ' Both result arrays are Single.
            Select Case nArrayIndex
                Case 0 : ArrayType = enumCalculationArrayType.CalculationArraySingle
                Case 1 : ArrayType = enumCalculationArrayType.CalculationArraySingle

                Case Else
                    ' Unlike its sibling members, this one throws ArgumentOutOfRangeException
                    ' rather than Err.Raise, but the exception still passes through the same
                    ' Catch.
                    Throw New ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Const METHOD_NAME As String = "ArraySingleData"
        Dim ERR_STR As String = String.Empty

        Try

            Select Case nArrayIndex
                Case 0
                    If mafSeasonality Is Nothing Then
                        ArraySingleData = Nothing
                    Else
                        ' Returns a clone, so changes the caller makes to the returned array do
                        ' not alter the cached result.
                        ArraySingleData = DirectCast(mafSeasonality.Clone(), Single())
                    End If
                Case 1
                    ' A Nothing field (before Calculate or after Dispose) is returned as Nothing
                    ' instead of raising.
                    If mafSeasonalityYear Is Nothing Then
                        ArraySingleData = Nothing
                    Else
                        ArraySingleData = DirectCast(mafSeasonalityYear.Clone(), Single())
                    End If

                Case Else
                    Call Err.Raise(&H80004001)
                    ArraySingleData = Nothing
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Const METHOD_NAME As String = "SetArraySingleData"
        Dim ERR_STR As String = String.Empty

        Try

            Select Case nArrayIndex
                Case 0
                    ' Only array 0 can be replaced from outside. It stores the array returned by
                    ' VB6.CopyArray, and the next Calculate overwrites it. Array 1 can only be
                    ' produced by Calculate.
                    mafSeasonality = DirectCast(VB6.CopyArray(afData), Single())
                Case Else
                    Call Err.Raise(&H80004001)
            End Select

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Const METHOD_NAME As String = "SingleData"
            Dim ERR_STR As String = String.Empty

            Try

                Select Case nArrayIndex
                    Case 0
                        ' Only the per-record curve is readable here. An lRec outside 0 to Length
                        ' - 1, or a Nothing field, throws into the Catch and yields 0.
                        SingleData = mafSeasonality(lRec)
                    Case Else
                        Call Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As Single)
            ' The setter has no Try, so an out-of-range lRec or an unset array raises straight to
            ' the caller.
            Select Case nArrayIndex
                Case 0
                    mafSeasonality(lRec) = Value
                Case Else
                    Call Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Const METHOD_NAME As String = "ArrayIntegerData"
        Dim ERR_STR As String = String.Empty

        Try

            ' The indicator produces no Integer arrays, so every integer accessor raises.
            Call Err.Raise(&H80004001)
            ArrayIntegerData = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Const METHOD_NAME As String = "SetArrayIntegerData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Setting integer data is rejected for every index.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Const METHOD_NAME As String = "IntegerData"
            Dim ERR_STR As String = String.Empty

            Try

                ' Reading an integer value raises for every index and record.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As Integer)
            ' Like the other setters, this raises outside any Try.
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Const METHOD_NAME As String = "TrendLineData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Trend lines are not produced by this indicator.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Const METHOD_NAME As String = "SetTrendLineData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Rejects trend line input for both the upper and lower side.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Const METHOD_NAME As String = "TrendLineDataByRecord"
            Dim ERR_STR As String = String.Empty

            Try

                ' No trend line exists to look up by record.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    ''' <summary>
    ''' Copies only Term. The new instance holds no result arrays until its own Calculate runs.
    ''' </summary>
    Public Overrides Function Clone() As CCalculationsBase
        Const METHOD_NAME As String = "Clone"
        Dim ERR_STR As String = String.Empty

        Try

            Dim oClone As CCalculationsBase = New CCalc_SeasonalityModule()

            'set oClone properties to equal current object's properties
            oClone.Term = mnTerm

            Clone = oClone

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Rebuilds both result arrays from oDP. The dates from ArrDate must be sorted ascending
    ''' because they are searched with Array.BinarySearch, and afChg must line up with the record
    ''' indexes.
    ''' </summary>
    Public Overrides Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)

        Const METHOD_NAME As String = "Calculate"
        Dim ERR_STR As String = String.Empty

        Try

            ' The library instance is used only for the one-period rate of change below.
            Dim oIndi As New CIndicatorLib
            Dim adtTemp As Date()
            Dim afChg() As Single
            Dim afScale() As Single
            Dim afNumScaled() As Single

            ' Sizing to NumRec zero-fills the curve and discards any earlier result before the
            ' early exits below. When NumRec is 0 the upper bound is -1 and the array is empty.
            ReDim mafSeasonality(oDP.NumRec - 1)
            ' An upper bound of -1 gives an empty array, so ArrayNumRec(1) reports 0 if the method
            ' exits before the end.
            ReDim mafSeasonalityYear(CShort(-1))

            ' With fewer than two records there is no change to measure, so the curve stays
            ' zero-filled and the profile stays empty.
            If (oDP.NumRec <= 1) Then
                Exit Sub
            End If

            ' Asks for each close's change over 1 record, covering records 0 to NumRec. The loops
            ' below treat afChg(c) as a percent by dividing it by 100. On a False result the
            ' zero-filled curve is left as is.
            If (Not oIndi.indPriceRateOfChange(0, oDP.NumRec, oDP.ArrClose(), 1, afChg)) Then
                Exit Sub
            End If

            Dim i As Integer
            Dim nMax As Integer

            Dim c As Integer
            Dim nBeg As Integer
            Dim nEnd As Integer
            Dim nYear As Integer
            Dim nYearMax As Integer

            ' The year loop runs from the year after the first record through the year of the last
            ' record. The first year never contributes, even when it is complete.
            adtTemp = oDP.ArrDate()

            'we have to assume that the year changes only once

            For nYear = (adtTemp(0).Year + 1) To adtTemp(oDP.NumRec - 1).Year

                ' A miss in BinarySearch returns the complement of the insertion point, so Not
                ' gives the first record on or after Jan 1. Example: if that record sits at index
                ' 250, the search returns -251 and Not yields 250.
                nBeg = Array.BinarySearch(Of DateTime)(adtTemp, New DateTime(nYear, 1, 1))
                If (nBeg < 0) Then
                    nBeg = Not nBeg
                End If
                ' Searches for the last instant of the year of the record actually found. On a
                ' miss, Not gives the insertion point and the minus 1 steps back to the last
                ' record of that year. Example: -501 becomes 500, then 499.
                nEnd = Array.BinarySearch(Of DateTime)(adtTemp, New DateTime(adtTemp(nBeg).Year, 12, 31, 23, 59, 59))
                If (nEnd < 0) Then
                    nEnd = (Not nEnd) - 1
                End If
                ' Keeps nEnd inside the date array.
                If (nEnd >= oDP.NumRec) Then
                    nEnd = oDP.NumRec - 1
                End If

                ' afScale and afNumScaled grow to fit the longest year seen so far. ReDim Preserve
                ' keeps the earlier products and counts, and new slots start at 0.
                If ((nEnd - nBeg + 1) > nYearMax) Then

                    nYearMax = (nEnd - nBeg + 1)
                    ReDim Preserve afScale(nYearMax - 1)
                    ReDim Preserve afNumScaled(nYearMax - 1)

                End If

                ' Slot c - nBeg is the record's position within its year, such as its 10th record,
                ' not its calendar day. Years are therefore aligned by record count.
                For c = nBeg To nEnd
                    ' A slot holding 0 has not been touched yet, so it is seeded with 1 before the
                    ' first multiplication.
                    If (afScale(c - nBeg) = 0) Then
                        afScale(c - nBeg) = 1
                    End If
                    ' Multiplies in the growth factor for that position. Example: +2% in one year
                    ' and -1% in the next give 1.02 * 0.99 = 1.0098, with afNumScaled equal to 2.
                    afScale(c - nBeg) = afScale(c - nBeg) * (1 + (afChg(c) / 100))
                    ' Counts how many years contributed to this position, for the root taken
                    ' below.
                    afNumScaled(c - nBeg) = afNumScaled(c - nBeg) + 1
                Next

            Next nYear

            'affScaleNow take the nth root of each value, where n is the number of periods
            'we scaled it by

            For i = 0 To nYearMax - 1
                ' The n-th root turns the product into a geometric mean factor per position.
                ' Continuing the example, the square root of 1.0098 is about 1.0049. Every slot
                ' below nYearMax has a count of at least 1, because the year that set nYearMax
                ' filled all of its slots.
                If (afNumScaled(i) > 0) Then
                    afScale(i) = CSng(afScale(i) ^ (1 / afNumScaled(i)))
                End If
            Next i

            ' Running product of the averaged factors, turned into a percent at each step.
            Dim fVal As Single

            'now fill in the value of mafSeasonality(c) with cumulative products
            fVal = 1

            ' Walks the same year boundaries again. fVal is set to 1 only once, before this loop,
            ' so the product carries across year boundaries and the curve keeps compounding
            ' instead of restarting each January.
            For nYear = (adtTemp(0).Year + 1) To adtTemp(oDP.NumRec - 1).Year

                nBeg = Array.BinarySearch(Of DateTime)(adtTemp, New DateTime(nYear, 1, 1))
                If (nBeg < 0) Then
                    nBeg = Not nBeg
                End If
                nEnd = Array.BinarySearch(Of DateTime)(adtTemp, New DateTime(adtTemp(nBeg).Year, 12, 31, 23, 59, 59))
                If (nEnd < 0) Then
                    nEnd = (Not nEnd) - 1
                End If
                If (nEnd >= oDP.NumRec) Then
                    nEnd = oDP.NumRec - 1
                End If

                For c = nBeg To nEnd
                    ' afScale is at least as long as any year's record count, so c - nBeg stays in
                    ' range.
                    fVal = fVal * afScale(c - nBeg)
                    ' Stored as a percent. Factors 1.0049 and then 0.995 give fVal = 0.99988,
                    ' which is stored as about -0.012.
                    mafSeasonality(c) = 100 * (fVal - 1)
                Next c

            Next nYear

            'and for the current year
            ReDim mafSeasonalityYear(nYearMax - 1)
            ' The profile restarts from 1, independent of the running product used for
            ' mafSeasonality.
            fVal = 1
            ' Compounds the averaged factors from position 0. Example: afScale = [1.01, 0.98]
            ' gives 1.0 and then -1.02. When nYearMax is 0 the array is empty and the loop does
            ' not run.
            For c = 0 To mafSeasonalityYear.Length - 1
                fVal = fVal * afScale(c)
                mafSeasonalityYear(c) = 100 * (fVal - 1)
            Next c

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Const METHOD_NAME As String = "PointAndFigureData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Point-and-figure output is not produced by this indicator.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Const METHOD_NAME As String = "WildersPivotData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Pivot data is not produced. After the error is logged, the Boolean result is False.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Const METHOD_NAME As String = "UpdateOrder"
            Dim ERR_STR As String = String.Empty

            Try

                ' A fixed value, returned the same way by every instance.
                UpdateOrder = 9

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
    End Property

    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Const METHOD_NAME As String = "DateData"
            Dim ERR_STR As String = String.Empty

            Try

                ' No date arrays exist, so date reads raise.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal dDate As Date)
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Const METHOD_NAME As String = "SetArrayDateData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Date input is rejected for every index.
            Call Err.Raise(&H80004001)

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Const METHOD_NAME As String = "ArrayDateData"
        Dim ERR_STR As String = String.Empty

        Try

            ' Returns Nothing only when the raised error has been logged and swallowed.
            Call Err.Raise(&H80004001)
            ArrayDateData = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Function
    End Function

    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Const METHOD_NAME As String = "StringValue"
            Dim ERR_STR As String = String.Empty

            Try

                ' There are no string parameters, so this raises for every nParam.
                Call Err.Raise(&H80004001)
                StringValue = vbNullString

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As String)
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Const METHOD_NAME As String = "BooleanValue"
            Dim ERR_STR As String = String.Empty

            Try

                ' There are no Boolean parameters. The setter below raises outside any Try.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As Boolean)
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Const METHOD_NAME As String = "DateValue"
            Dim ERR_STR As String = String.Empty

            Try

                ' There are no date parameters to read.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As Date)
            Call Err.Raise(&H80004001)
        End Set
    End Property

    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Const METHOD_NAME As String = "DoubleValue"
            Dim ERR_STR As String = String.Empty

            Try

                ' There are no Double parameters to read.
                Call Err.Raise(&H80004001)

            Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
                Debug.Assert(False)
#Else
                Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
            End Try
            Exit Property
        End Get
        Set(ByVal Value As Double)
            Call Err.Raise(&H80004001)
        End Set
    End Property

    'local destructor - the class terminate event is used to release used resources
    Public Sub Dispose() Implements IDisposable.Dispose

        Const METHOD_NAME As String = "Dispose"
        Dim ERR_STR As String = String.Empty

        Try

#If DEBUGON Then
            ' Logs the type name with CSTR_INTERFACE_VERSION to the debug output.
            Debug.WriteLine(Me.GetType.Name & " (" & CSTR_INTERFACE_VERSION & ") Terminated")
#End If

            ' Drops both result arrays. Afterwards ArraySingleData returns Nothing and ArrayNumRec
            ' throws into its Catch, until Calculate reallocates the arrays.
            mafSeasonality = Nothing
            mafSeasonalityYear = Nothing

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, ERR_STR)
#If DEBUGON Then
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR)
            Debug.Assert(False)
#Else
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & ERR_STR, False)
#End If
        End Try
        Exit Sub
    End Sub

End Class
