' Keeps a calculation's named parameters and its result arrays, and serves them through the
' CCalculationsBase members. A derived class passes its name, parameter names and defaults, array
' names, Integer flags and update order to the protected constructor. Its Calculate then sets
' mnNumRec and fills the mafSingle or manInteger slots. Whole arrays go in and out as copies,
' while SingleData and IntegerData read and write the held arrays in place. Clone makes a fresh
' instance and carries over only the term and the parameters.
Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' Shared part of the calculations written on the indicator library (trend lines, moving average,
''' swing levels, pivots, targets, point and figure, option curves): named parameters with their
''' defaults, and result arrays of Single or Integer values indexed by bar. A calculation fills
''' mafSingle / manInteger in Calculate.
''' </summary>
Public MustInherit Class CCalcBase
    Inherits CCalculationsBase

    Private ReadOnly msName As String
    Private ReadOnly masParamName() As String
    ''' <summary>
    ''' Starts as a copy of the defaults, so setting ParameterValue never changes what
    ''' ParameterValueDefault returns.
    ''' </summary>
    Protected mafParam() As Single
    Private ReadOnly mafParamDefault() As Single
    Private ReadOnly masArrayName() As String
    Private ReadOnly mabInteger() As Boolean
    Private ReadOnly mnUpdateOrder As Integer
    ''' <summary>
    ''' One record count for every result array: ArrayNumRec returns it whatever index is asked.
    ''' </summary>
    Protected mnNumRec As Integer
    ''' <summary>Result arrays by index; an Integer array's slot in the other list stays Nothing.</summary>
    Protected mafSingle()() As Single
    Protected manInteger()() As Integer

    Protected Sub New(ByVal sName As String, ByVal asParamName() As String, ByVal afParamDefault() As Single, ByVal asArrayName() As String, ByVal abInteger() As Boolean, ByVal nUpdateOrder As Integer)
        msName = sName
        masParamName = asParamName
        mafParamDefault = afParamDefault
        mafParam = CType(afParamDefault.Clone(), Single())
        masArrayName = asArrayName
        mabInteger = abInteger
        mnUpdateOrder = nUpdateOrder
        ' Both lists get one slot per array name, and each slot stays Nothing until a calculation
        ' fills it; a calculation with no array names gets empty lists.
        ReDim mafSingle(asArrayName.Length - 1)
        ReDim manInteger(asArrayName.Length - 1)
    End Sub

    ''' <summary>Parameter nIndex as a whole number.</summary>
    Protected Function P(ByVal nIndex As Integer) As Integer
        ' CInt rounds to the nearest whole number, halves to even: 2.5 gives 2, 3.5 gives 4.
        Return CInt(mafParam(nIndex))
    End Function

    Public Overrides ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    ''' <summary>The name with the term and the parameters, for example "Swing Levels (0, 3)".</summary>
    Public Overrides ReadOnly Property UniqueID() As String
        Get
            ' With no parameters the loop adds nothing, so the ID is just "Name (term)".
            Dim sID As String = msName & " (" & CInt(Term)
            For Each fValue As Single In mafParam
                sID &= ", " & fValue
            Next
            Return sID & ")"
        End Get
    End Property

    Public Overrides ReadOnly Property NumParameters() As Short
        Get
            Return CShort(masParamName.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return masParamName(nIndex)
        End Get
    End Property

    Public Overrides Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParam(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParam(nIndex) = fValue
        End Set
    End Property

    Public Overrides ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Return mafParamDefault(nIndex)
        End Get
    End Property

    Public Overrides ReadOnly Property NumArrays() As Short
        Get
            Return CShort(masArrayName.Length)
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Return masArrayName(nArrayIndex)
        End Get
    End Property

    Public Overrides ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Return mnNumRec
        End Get
    End Property

    Public Overrides Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        ' Any index not flagged True in the constructor reports a Single array.
        Return If(mabInteger(nArrayIndex), enumCalculationArrayType.CALCULATIONARRAYTYPE_INTEGER, enumCalculationArrayType.CalcSingleArray)
    End Function

    Public Overrides Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        ' Nothing when the slot was never filled; otherwise a copy, so a caller's edits never
        ' reach the held results.
        If mafSingle(nArrayIndex) Is Nothing Then Return Nothing
        Return CType(mafSingle(nArrayIndex).Clone(), Single())
    End Function

    Public Overrides Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        If manInteger(nArrayIndex) Is Nothing Then Return Nothing
        Return CType(manInteger(nArrayIndex).Clone(), Integer())
    End Function

    Public Overrides Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        ' Keeps a copy of the given array, so later changes the caller makes to it do not alter
        ' the held results; Nothing empties the slot.
        mafSingle(nArrayIndex) = If(afData Is Nothing, Nothing, CType(afData.Clone(), Single()))
    End Sub

    Public Overrides Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        manInteger(nArrayIndex) = If(anData Is Nothing, Nothing, CType(anData.Clone(), Integer()))
    End Sub

    Public Overrides Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            ' Works on the held array itself, so it fails when the slot is still Nothing or lRec
            ' lies outside it.
            Return mafSingle(nArrayIndex)(lRec)
        End Get
        Set(ByVal Value As Single)
            mafSingle(nArrayIndex)(lRec) = Value
        End Set
    End Property

    Public Overrides Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Return manInteger(nArrayIndex)(lRec)
        End Get
        Set(ByVal Value As Integer)
            manInteger(nArrayIndex)(lRec) = Value
        End Set
    End Property

    Public Overrides ReadOnly Property UpdateOrder() As Integer
        Get
            Return mnUpdateOrder
        End Get
    End Property

    ''' <summary>A new calculation of the same kind with this term and these parameters, and no results.</summary>
    Public Overrides Function Clone() As CCalculationsBase
        ' Needs the derived type to have a public parameterless constructor. The new instance's
        ' results and mnNumRec are whatever that constructor leaves, so it must be calculated
        ' before its arrays are read.
        Dim oClone As CCalcBase = CType(Activator.CreateInstance(Me.GetType()), CCalcBase)
        oClone.Term = Term
        oClone.mafParam = CType(mafParam.Clone(), Single())
        Return oClone
    End Function

    ''' <summary>Bars from each side a pivot needs for a term: 3 short, 7 medium, 16 long.</summary>
    Protected Shared Function TermPeriods(ByVal nTerm As enuTerm) As Integer
        ' Any term other than short or long falls to the medium count of 7.
        Select Case nTerm
            Case enuTerm.enuTermShort : Return 3
            Case enuTerm.enuTermLong : Return 16
            Case Else : Return 7
        End Select
    End Function

End Class
