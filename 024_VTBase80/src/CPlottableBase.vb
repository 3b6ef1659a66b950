''' <summary>
''' Base of what a library plots on a chart (patterns, indicators, stops, systems): its name, its
''' parameters (name and value) and the line settings it draws with. Index 0 of the line arrays is
''' the bearish/default line, index 1 the bullish one.
''' </summary>
Public MustInherit Class CPlottableBase
    Implements INSPlottable

    Protected msName As String = ""
    Protected msShortName As String = ""
    Protected mnLibraryID As Integer
    Protected masParamName() As String = New String() {}
    Protected mafParamValue() As Single = New Single() {}
    Protected manLineColor() As Integer = New Integer() {Drawing.ColorTranslator.ToWin32(Drawing.Color.Red), Drawing.ColorTranslator.ToWin32(Drawing.Color.Green)}
    Protected manLineStyle() As enuLineStyle = New enuLineStyle() {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid}
    Protected manLineWidth() As Short = New Short() {1, 1}

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property ShortName() As String
        Get
            Return msShortName
        End Get
    End Property

    ''' <summary>The licensed library the plottable belongs to; 0 for none.</summary>
    Public ReadOnly Property LibraryID() As Integer
        Get
            Return mnLibraryID
        End Get
    End Property

    Public ReadOnly Property NumParameters() As Integer
        Get
            Return mafParamValue.Length
        End Get
    End Property

    Public ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return masParamName(nIndex)
        End Get
    End Property

    Public Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ''' <summary>
    ''' False with a message in sErrorDescription when a parameter value can't be used.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    Public Overridable ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            Return nIndex >= 0 And nIndex < mafParamValue.Length
        End Get
    End Property
End Class
