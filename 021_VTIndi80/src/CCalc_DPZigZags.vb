Option Strict On
Option Explicit On

Imports VTBase80
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

'*****************************************************************************************************************
'*  CCalc_DPZigZags
'*
'*============================================================================
'* Date:     January 30, 1999
'*
'*============================================================================
'*  03/05/14    Adapted from UpdateHiLows3Zigzags80
'*
'*****************************************************************************************************************
<
    Microsoft.VisualBasic.ComClass("3546A117-CD68-4E9E-8A58-A10773A3A83A", "8EA68382-13EE-43CA-8B2C-98889BBC630D")
> _
Public NotInheritable Class CCalc_DPZigZags
    Inherits VTBase80.CCalculationsBase
    Implements System.IDisposable

    Private mnTerm As VTBase80.enuTerm
    Private mnPeriods As Integer
    Private mbTempZigZags As Boolean
    Private mnNumRec As Integer
    Private manZZP() As Integer     'ZigZag PPointer data
    Private manZZV() As Integer 'ZigZag Valley info

    Public Overrides ReadOnly Property Name() As String
        Get
            Const PROCNAME As String = "Name"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return "PivotPoints"

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property UniqueID() As String
        Get
            Const PROCNAME As String = "UniqueID"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return Me.Name & "(" & mnPeriods & ")"

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Properties
    '  Term                eTerm       Actually has numPeriods letter in it
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Property Term() As VTBase80.enuTerm
        Get
            Const PROCNAME As String = "Term"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return mnTerm

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As VTBase80.enuTerm)
            mnTerm = Value
            mnPeriods = GetTermDefaultPeriods(mnTerm)
        End Set
    End Property
    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Const PROCNAME As String = "NumParameters"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return 1

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Const PROCNAME As String = "ParameterName"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return "Number of periods"

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property

    ' sets/gets the nIndex-th parameter value
    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Const PROCNAME As String = "ParameterValue"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return mnPeriods

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal fValue As Single)
            If (fValue <= 1F) Then
                mnPeriods = GetTermDefaultPeriods(mnTerm)
            Else
                mnPeriods = CInt(fValue)
            End If
        End Set
    End Property

    ' gets the default value for the nIndex-th parameter
    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Const PROCNAME As String = "ParameterValueDefault"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Select Case nIndex
                    Case 0      'number of periods
                        Return GetTermDefaultPeriods(VTBase80.enuTerm.enuTermMedium)

                    Case Else
                        Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property
    ' property that returns the number of arrays it can return data for
    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Const PROCNAME As String = "NumArrays"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return 2

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property


    ' property that returns the name of the array specified by the nARRAY_... constants
    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Const PROCNAME As String = "ArrayName"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Select Case nArrayIndex
                    Case 0 : Return "Peaks"
                    Case 1 : Return "Valleys"
                    Case Else
                        Err.Raise(&H80004001)
                        Return ""
                End Select

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get

    End Property

    ' property that returns the type of the array specified by the nARRAY_... constants
    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As VTBase80.CCalculationsBase.enumCalculationArrayType
        Const PROCNAME As String = "ArrayType"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Select Case nArrayIndex
                Case 0 : Return enumCalculationArrayType.CALCULATIONARRAYTYPE_INTEGER
                Case 1 : Return enumCalculationArrayType.CALCULATIONARRAYTYPE_INTEGER
                Case Else
                    Throw New System.ArgumentOutOfRangeException("nArrayIndex", nArrayIndex, "Invalid argument value to ArrayType()")
            End Select

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    ' property that returns how many records are in the array specified by the nARRAY_... constants
    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Const PROCNAME As String = "ArrayNumRec"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return mnNumRec

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property

    ''''''''''''''''''''''''''''''
    'Integer Data Functions
    ''''''''''''''''''''''''''''''
    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Const PROCNAME As String = "ArrayIntegerData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Select Case nArrayIndex
                Case 0 : Return CType(VB6.CopyArray(manZZP), Integer())
                Case 1 : Return CType(VB6.CopyArray(manZZV), Integer())
                Case Else
                    Err.Raise(&H80004001)
                    Return Nothing
            End Select

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    Public Overrides Sub SetArrayIntegerData( _
            ByVal nArrayIndex As Short, ByRef anData() As Integer _
    )
        Const PROCNAME As String = "SetArrayIntegerData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Select Case nArrayIndex
                Case 0 : manZZP = CType(VB6.CopyArray(anData), Integer())
                Case 1 : manZZV = CType(VB6.CopyArray(anData), Integer())
                Case Else
                    Err.Raise(&H80004001)
            End Select

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Const PROCNAME As String = "IntegerData"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Select Case nArrayIndex
                    Case 0 : Return manZZP(lRec)
                    Case 1 : Return manZZV(lRec)
                    Case Else
                        Err.Raise(&H80004001)
                End Select

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As Integer)
            Select Case nArrayIndex
                Case 0 : manZZP(lRec) = CInt(Value)
                Case 1 : manZZV(lRec) = CInt(Value)
                Case Else
                    Err.Raise(&H80004001)
            End Select
        End Set
    End Property

    Public Overrides Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As VTBase80.tTrendLine
        Const PROCNAME As String = "TrendLineData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    Public Overrides Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As VTBase80.tTrendLine)
        Const PROCNAME As String = "SetTrendLineData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub
    Public Overrides ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As VTBase80.tTrendLine
        Get
            Const PROCNAME As String = "TrendLineDataByRecord"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property
    Public Overrides Sub PointAndFigureData(ByRef atColumns() As VTBase80.CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As VTBase80.CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Const PROCNAME As String = "PointAndFigureData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub

    Public Overrides Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Const PROCNAME As String = "WildersPivotData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    '''''''''''''''''''''''''''
    'Single Data Functions
    '''''''''''''''''''''''''''
    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Const PROCNAME As String = "ArraySingleData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)
            Return Nothing

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Const PROCNAME As String = "SetArraySingleData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub
    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Const PROCNAME As String = "SingleData"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As Single)
            Err.Raise(&H80004001)
        End Set
    End Property

    'INPUT
    '   oDP         The loaded data object
    Public Overrides Sub Calculate(ByVal oDP As VTBase80.COTDPBase, ByVal lStartRec As Integer)
        Const PROCNAME As String = "Calculate"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Dim indLib As New CIndicatorLib
            Dim lLoop As Integer
            Dim afHigh() As Single
            Dim afLow() As Single
            Dim afATR() As Single

            afHigh = oDP.ArrHigh
            afLow = oDP.ArrLow
            mnNumRec = oDP.NumRec

            If (mbTempZigZags) Then
                ReDim afATR(mnNumRec - 1)
                With oDP
                    For lLoop = 0 To mnNumRec - 1
                        afATR(lLoop) = .ATREx(lLoop, 14)
                    Next lLoop
                End With
            End If

            If (mnPeriods < 1) Then mnPeriods = GetTermDefaultPeriods(mnTerm)

            indLib.indZigZag( _
                    0, mnNumRec, _
                    afHigh, afLow, mnPeriods, _
                    manZZP, manZZV)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub

    ' return a copy of this calculation
    Public Overrides Function Clone() As VTBase80.CCalculationsBase
        Const PROCNAME As String = "Clone"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Dim obj As CCalculationsBase

            obj = New CCalc_DPZigZags

            obj.Term = mnTerm
            obj.ParameterValue(0) = Me.ParameterValue(0)

            Clone = obj

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function

    ' property that returns a number indicating when the calculation should be calculated in relation to
    ' other calculations that this calculation may rely on.
    ' Calculations with lower order number will be computed before calculations with higher order numbers.
    '
    ' RETURN:   highest order number of the calculations this calculation relies on, +1
    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Const PROCNAME As String = "UpdateOrder"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Return 5

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
    End Property
    Private Shared Function GetTermDefaultPeriods(ByVal nTerm As VTBase80.enuTerm) As Integer
        Select Case nTerm
            Case VTBase80.enuTerm.enuTermShort : Return 3
            Case VTBase80.enuTerm.enuTermMedium : Return 7
            Case VTBase80.enuTerm.enuTermLong : Return 16

            Case Else : Err.Raise(&H80004001, "CCalc_DPZigZags.GetTermDefaultPeriods", "Invalid Term: " & CInt(nTerm))
        End Select
    End Function
    '''''''''''''''''''''''''''
    'Date Data Functions
    '''''''''''''''''''''''''''
    Public Overrides Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Const PROCNAME As String = "DateData"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal dDate As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    Public Overrides Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Const PROCNAME As String = "SetArrayDateData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub

    Public Overrides Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Const PROCNAME As String = "ArrayDateData"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            Err.Raise(&H80004001)
            Return Nothing

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Function
    '''''''''''''''''''''''''''''''
    'Functions for Testing
    '''''''''''''''''''''''''''''''
    ' sets/gets the nIndex-th string value
    ' (used for testing)
    Public Overrides Property StringValue(ByVal nParam As Integer) As String
        Get
            Const PROCNAME As String = "StringValue"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)
                Return ""

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As String)
            Err.Raise(&H80004001)
        End Set
    End Property
    ' sets/gets the nIndex-th boolean value
    ' (used for testing)
    Public Overrides Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Const PROCNAME As String = "BooleanValue"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(&H80004001)
        End Set
    End Property
    ' sets/gets the nIndex-th date value
    ' (used for testing)
    Public Overrides Property DateValue(ByVal nParam As Integer) As Date
        Get
            Const PROCNAME As String = "DateValue"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As Date)
            Err.Raise(&H80004001)
        End Set
    End Property
    ' sets/gets the nIndex-th double value
    ' (used for testing)
    Public Overrides Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Const PROCNAME As String = "DoubleValue"
            Dim sERROR_PATTERN As String = String.Empty
            Try

                Err.Raise(&H80004001)

            Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
                modOTError.LogError(ex, Err.Number, Err.Description, _
                                    ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                    False)
            End Try
        End Get
        Set(ByVal Value As Double)
            Err.Raise(&H80004001)
        End Set
    End Property

#Region " IDisposable Support "
    ' IDisposable
    Public Sub Dispose() Implements System.IDisposable.Dispose
        Const PROCNAME As String = "Dispose"
        Dim sERROR_PATTERN As String = String.Empty
        Try

            manZZP = Nothing
            manZZV = Nothing

        Catch ex As Exception When (modOTError.FilterNativeException(IntPtr.Zero, sERROR_PATTERN))
            modOTError.LogError(ex, Err.Number, Err.Description, _
                                ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sERROR_PATTERN, _
                                False)
        End Try
    End Sub
#End Region
End Class
