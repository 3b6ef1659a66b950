''' <summary>
''' Base of everything the program plots and loads from plug-in libraries (indicators, systems,
''' stops, measurements): its name, the library it came from, and its parameters. An inheritor
''' declares its parameters with AddParameter in its constructor; callers then read and set them by
''' index (0 to NumParameters - 1).
''' </summary>
Public MustInherit Class CPlottableBase

    Private Class CParameter
        Public sName As String
        Public nType As enuParamType
        Public fValue As Single
        Public sValue As String
        Public asEnumNames() As String
    End Class

    Private ReadOnly mcolParameters As New List(Of CParameter)
    Private moLibrary As CLibraryBase

    ''' <summary>
    ''' The name the loader registers an indicator or measurement under, and that scripts look up.
    ''' </summary>
    Public MustOverride ReadOnly Property Name() As String

    ''' <summary>
    ''' Systems are registered under their short name; it is the name unless an inheritor says
    ''' otherwise.
    ''' </summary>
    Public Overridable ReadOnly Property ShortName() As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' The licence library this plottable belongs to; 0 for one that belongs to none.
    ''' </summary>
    Public Overridable ReadOnly Property LibraryID() As Integer
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' A proprietary plottable is not counted in the loader's log line.
    ''' </summary>
    Public Overridable ReadOnly Property Proprietary() As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The library object of the file the loader found this plottable in (Nothing if the file
    ''' holds none).
    ''' </summary>
    Public Property Library() As CLibraryBase
        Get
            Return moLibrary
        End Get
        Set(ByVal Value As CLibraryBase)
            moLibrary = Value
        End Set
    End Property

    Public Overridable ReadOnly Property NumParameters() As Integer
        Get
            Return mcolParameters.Count
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String
        Get
            Return mcolParameters(nIndex).sName
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType
        Get
            Return mcolParameters(nIndex).nType
        End Get
    End Property

    ''' <summary>
    ''' Numeric value of a parameter; for an enumerated one, the index of its member.
    ''' </summary>
    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mcolParameters(nIndex).fValue
        End Get
        Set(ByVal Value As Single)
            mcolParameters(nIndex).fValue = Value
        End Set
    End Property

    Public Overridable Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Return mcolParameters(nIndex).sValue
        End Get
        Set(ByVal Value As String)
            mcolParameters(nIndex).sValue = Value
        End Set
    End Property

    ''' <summary>
    ''' An enumerated parameter read and set by its member's name (case ignored); a name that is
    ''' not a member leaves the value as it is.
    ''' </summary>
    Public Overridable Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            With mcolParameters(nIndex)
                Return .asEnumNames(CInt(.fValue))
            End With
        End Get
        Set(ByVal Value As String)
            With mcolParameters(nIndex)
                Dim nMember As Integer = Array.FindIndex(.asEnumNames, Function(s) String.Equals(s, Value, StringComparison.OrdinalIgnoreCase))
                If nMember >= 0 Then .fValue = nMember
            End With
        End Set
    End Property

    Public Overridable Sub Dispose()
        moLibrary = Nothing
    End Sub

    ''' <summary>
    ''' Declares the next parameter with its default value. An enumerated parameter takes the names
    ''' of its members, in the order of their values.
    ''' </summary>
    Protected Sub AddParameter(ByVal sName As String, ByVal nType As enuParamType, ByVal fDefault As Single, Optional ByVal asEnumNames() As String = Nothing)
        mcolParameters.Add(New CParameter With {.sName = sName, .nType = nType, .fValue = fDefault, .asEnumNames = asEnumNames})
    End Sub

End Class
