''' <summary>
''' Base of the calculations a data pack holds (VTIndi80's CCalc_* classes). The data pack runs
''' Calculate on each of them in UpdateOrder order and reads the result arrays by index. A member a
''' calculation does not serve raises E_NOTIMPL (&amp;H80004001), as the calculations themselves do.
''' </summary>
Public MustInherit Class CCalculationsBase

    ''' <summary>
    ''' The kind of values an array holds. The calculations name the same three kinds in several
    ''' spellings; each spelling is kept as an alias of its kind.
    ''' </summary>
    Public Enum enumCalculationArrayType
        ''' <summary>
        ''' Single kind, value 0. Its five names are the same number, so a comparison or Select Case
        ''' written with any one spelling also matches a value produced under another; a new alias
        ''' must be given 0 to join this kind.
        ''' </summary>
        CalcSingleArray = 0
        CalculationArraySingle = 0
        SingleType = 0
        basPrimary = 0
        enumCalculationArrayTypeDiscreteSingle = 0
        ''' <summary>
        ''' Integer kind, value 1, under two spellings; it pairs with the Integer() arrays that
        ''' ArrayIntegerData returns and SetArrayIntegerData takes.
        ''' </summary>
        CALCULATIONARRAYTYPE_INTEGER = 1
        enumCalculationArrayTypeDiscreteInteger = 1
        ''' <summary>
        ''' Date kind, value 2, with a single spelling; it pairs with the Date() arrays of
        ''' ArrayDateData and SetArrayDateData.
        ''' </summary>
        DateType = 2
    End Enum

    ''' <summary>
    ''' Each overridable member below that a subclass leaves alone calls Err.Raise with this number,
    ''' which throws, so a caller probing an optional member has to trap the error rather than test
    ''' a return value.
    ''' </summary>
    Private Const E_NOTIMPL As Integer = &H80004001
    ''' <summary>
    ''' Backing field of Term; it holds the enum's zero value until Term is set, and the base
    ''' accessors store and return it with no checks.
    ''' </summary>
    Private mnTerm As enuTerm

    Public MustOverride ReadOnly Property Name() As String
    Public MustOverride ReadOnly Property UniqueID() As String
    Public MustOverride Sub Calculate(ByVal oDP As COTDPBase, ByVal nStartRec As Integer)
    Public MustOverride Function Clone() As CCalculationsBase

    Public Overridable Property Term() As enuTerm
        Get
            Return mnTerm
        End Get
        Set(ByVal Value As enuTerm)
            mnTerm = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero by default, so a loop from 0 to NumParameters - 1 runs no times and never reaches the
    ''' raising ParameterName, ParameterValue and ParameterValueDefault; a subclass that returns
    ''' more must override those three.
    ''' </summary>
    Public Overridable ReadOnly Property NumParameters() As Short
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
    End Property

    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
        Set(ByVal fValue As Single)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable ReadOnly Property ParameterValueDefault(ByVal nIndex As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Zero by default, which keeps callers that loop from 0 to NumArrays - 1 away from the raising
    ''' array members below; a calculation reporting arrays must override ArrayName, ArrayNumRec and
    ''' the typed accessors it uses.
    ''' </summary>
    Public Overridable ReadOnly Property NumArrays() As Short
        Get
            Return 0
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayName(ByVal nArrayIndex As Short) As String
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ArrayNumRec(ByVal nArrayIndex As Short) As Integer
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Returns one of the three kinds of enumCalculationArrayType, which tells a reader which of
    ''' the typed array readers below fits the array at that index.
    ''' </summary>
    Public Overridable Function ArrayType(ByVal nArrayIndex As Integer) As enumCalculationArrayType
        Err.Raise(E_NOTIMPL)
        Return enumCalculationArrayType.CalcSingleArray
    End Function

    Public Overridable Function ArraySingleData(ByVal nArrayIndex As Integer) As Single()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overridable Function ArrayIntegerData(ByVal nArrayIndex As Integer) As Integer()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overridable Function ArrayDateData(ByVal nArrayIndex As Integer) As Date()
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    ''' <summary>
    ''' The array is passed ByRef, so an override may replace the caller's variable as well as read
    ''' it; the Integer and Date setters below take theirs the same way.
    ''' </summary>
    Public Overridable Sub SetArraySingleData(ByVal nArrayIndex As Short, ByRef afData() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overridable Sub SetArrayIntegerData(ByVal nArrayIndex As Short, ByRef anData() As Integer)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overridable Sub SetArrayDateData(ByVal nArrayIndex As Short, ByRef adData() As Date)
        Err.Raise(E_NOTIMPL)
    End Sub

    ''' <summary>
    ''' Per-record access to one array, nArrayIndex picking the array and lRec the record, as a
    ''' finer-grained path than fetching the whole array with ArraySingleData.
    ''' </summary>
    Public Overridable Property SingleData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Single
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
        Set(ByVal Value As Single)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable Property IntegerData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Integer
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
        Set(ByVal Value As Integer)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable Property DateData(ByVal nArrayIndex As Short, ByVal lRec As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
        Set(ByVal Value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    ''' <summary>
    ''' Zero unless overridden, so every calculation that leaves it alone shares one position in the
    ''' data pack's UpdateOrder sequence and gets no ordering among those from this value.
    ''' </summary>
    Public Overridable ReadOnly Property UpdateOrder() As Integer
        Get
            Return 0
        End Get
    End Property

    Public Overridable Function TrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer) As tTrendLine
        Err.Raise(E_NOTIMPL)
        Return Nothing
    End Function

    Public Overridable Sub SetTrendLineData(ByVal bUpper As Boolean, ByVal lTrendLineRec As Integer, ByRef nData As tTrendLine)
        Err.Raise(E_NOTIMPL)
    End Sub

    Public Overridable ReadOnly Property TrendLineDataByRecord(ByVal bUpper As Boolean, ByVal lRec As Integer) As tTrendLine
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns nothing itself: every result comes back through the ByRef arguments, the column and
    ''' box arrays with their counts and the jagged afData, so callers must pass variables.
    ''' </summary>
    Public Overridable Sub PointAndFigureData(ByRef atColumns() As CPNFColumn, ByRef nNumColumns As Integer, ByRef atBoxes() As CPNFBox, ByRef nNumBoxes As Integer, ByRef afData()() As Single)
        Err.Raise(E_NOTIMPL)
    End Sub

    ''' <summary>
    ''' Beside its Boolean result it has eight ByRef outputs for record nRec; only an overriding
    ''' calculation gives the Boolean and those outputs a meaning.
    ''' </summary>
    Public Overridable Function WildersPivotData(ByVal nRec As Integer, ByRef nPivotType As Integer, ByRef fNewPivot As Single, ByRef nNewPivotBar As Integer, ByRef anLowBar() As Integer, ByRef afLowPivot() As Single, ByRef anHighBar() As Integer, ByRef afHighPivot() As Single, ByRef bSignalOK As Boolean) As Boolean
        Err.Raise(E_NOTIMPL)
        Return False
    End Function

    ''' <summary>
    ''' StringValue, BooleanValue, DateValue and DoubleValue are typed values keyed by nParam, next
    ''' to the Single-only ParameterValue; each raises E_NOTIMPL in both accessors until overridden.
    ''' </summary>
    Public Overridable Property StringValue(ByVal nParam As Integer) As String
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
        Set(ByVal Value As String)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable Property BooleanValue(ByVal nParam As Integer) As Boolean
        Get
            Err.Raise(E_NOTIMPL)
            Return False
        End Get
        Set(ByVal Value As Boolean)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable Property DateValue(ByVal nParam As Integer) As Date
        Get
            Err.Raise(E_NOTIMPL)
            Return Nothing
        End Get
        Set(ByVal Value As Date)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

    Public Overridable Property DoubleValue(ByVal nParam As Integer) As Double
        Get
            Err.Raise(E_NOTIMPL)
            Return 0
        End Get
        Set(ByVal Value As Double)
            Err.Raise(E_NOTIMPL)
        End Set
    End Property

End Class
