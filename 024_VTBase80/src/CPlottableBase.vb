''' <summary>
''' Base of every plug-in that plots (indicators, systems, stops, patterns). A plug-in fills the
''' protected arrays in its constructor: one entry per parameter (name, type, value and the range the
''' optimizer steps through) and one per line it draws (Win32 colour, style, width, with the
''' defaults it starts from). The chart and the settings forms read and change them through the
''' properties below.
''' </summary>
Public MustInherit Class CPlottableBase
    Implements INSPlottable

    ''' <summary>
    ''' Colour, width and style of one line of a strategy's fulcrum plot, kept in the display
    ''' settings under "Fulcrum_" and sName.
    ''' </summary>
    Public Structure TypeFulcrumPlotInfo
        Dim sName As String
        Dim nColor As Integer
        Dim nWidth As Short
        Dim nStyle As enuLineStyle
    End Structure

    Protected msName As String = ""
    Protected msShortName As String = ""
    Protected mnLibraryID As Integer

    Protected masParamName() As String = {}
    Protected manParamType() As enuParamType = {}
    Protected mafParamValue() As Single = {}
    Protected masParamValueString() As String = {}
    Protected mafParamMinValue() As Single = {}
    Protected mafParamMaxValue() As Single = {}
    Protected mafParamIncrementValue() As Single = {}
    Protected mafParamFixedValue() As Single = {}
    Protected mabParamOptimized() As Boolean = {}

    Protected manLineColor() As Integer = {}
    Protected manLineStyle() As enuLineStyle = {}
    Protected manLineWidth() As Short = {}
    Protected manLineColorDefault() As Integer = {}
    Protected manLineStyleDefault() As enuLineStyle = {}

#Region "Identity"

    Public Overridable ReadOnly Property Name() As String Implements INSPlottable.Name
        Get
            Return msName
        End Get
    End Property

    ' The name a trade plan step shows; the full name unless the plug-in has a shorter one.
    Public Overridable ReadOnly Property ShortName() As String
        Get
            If msShortName.Length > 0 Then Return msShortName
            Return Name
        End Get
    End Property

    ' False hides the name from the list of plot captions on the chart.
    Public Overridable ReadOnly Property DisplayCaption() As Boolean
        Get
            Return True
        End Get
    End Property

    ' Proprietary plug-ins are not counted among the user's plug-ins.
    Public Overridable ReadOnly Property Proprietary() As Boolean
        Get
            Return False
        End Get
    End Property

    ' A script plug-in is False until its script compiles; built plug-ins always are.
    Public Overridable ReadOnly Property Compiled() As Boolean
        Get
            Return True
        End Get
    End Property

#End Region

#Region "Parameters"

    Public Overridable ReadOnly Property NumParameters() As Integer Implements INSPlottable.NumParameters
        Get
            Return masParamName.Length
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterName(ByVal nIndex As Integer) As String Implements INSPlottable.ParameterName
        Get
            Return masParamName(nIndex)
        End Get
    End Property

    Public Overridable ReadOnly Property ParameterType(ByVal nIndex As Integer) As enuParamType Implements INSPlottable.ParameterType
        Get
            Return manParamType(nIndex)
        End Get
    End Property

    Public Overridable Property ParameterValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamValue(nIndex)
        End Get
        Set(ByVal fValue As Single)
            mafParamValue(nIndex) = fValue
        End Set
    End Property

    ' The value of a string parameter.
    Public Overridable Property ParameterValueString(ByVal nIndex As Integer) As String
        Get
            Return masParamValueString(nIndex)
        End Get
        Set(ByVal sValue As String)
            masParamValueString(nIndex) = sValue
        End Set
    End Property

    ' Range the optimizer steps through, the value it keeps when not optimizing, and whether it
    ' optimizes the parameter at all.
    Public ReadOnly Property ParameterMinValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamMinValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ParameterMaxValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamMaxValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ParameterIncrementValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamIncrementValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ParameterFixedValue(ByVal nIndex As Integer) As Single
        Get
            Return mafParamFixedValue(nIndex)
        End Get
    End Property

    Public ReadOnly Property ParameterOptimized(ByVal nIndex As Integer) As Boolean
        Get
            Return mabParamOptimized(nIndex)
        End Get
    End Property

#End Region

#Region "Lines"

    Public ReadOnly Property NumLines() As Integer
        Get
            Return manLineColor.Length
        End Get
    End Property

    Public Property LineColor(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            Return System.Drawing.ColorTranslator.FromWin32(manLineColor(nIndex))
        End Get
        Set(ByVal oColor As System.Drawing.Color)
            manLineColor(nIndex) = System.Drawing.ColorTranslator.ToWin32(oColor)
        End Set
    End Property

    Public Property LineStyle(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyle(nIndex)
        End Get
        Set(ByVal nStyle As enuLineStyle)
            manLineStyle(nIndex) = nStyle
        End Set
    End Property

    Public Property LineWidth(ByVal nIndex As Integer) As Short
        Get
            Return manLineWidth(nIndex)
        End Get
        Set(ByVal nWidth As Short)
            manLineWidth(nIndex) = nWidth
        End Set
    End Property

    Public ReadOnly Property LineColorDefault(ByVal nIndex As Integer) As System.Drawing.Color
        Get
            Return System.Drawing.ColorTranslator.FromWin32(manLineColorDefault(nIndex))
        End Get
    End Property

    Public ReadOnly Property LineStyleDefault(ByVal nIndex As Integer) As enuLineStyle
        Get
            Return manLineStyleDefault(nIndex)
        End Get
    End Property

#End Region

#Region "Plug-in library"

    Private moLibrary As CLibraryBase
    Protected masParamEnumNames()() As String = {}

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

    ''' <summary>
    ''' The licence library this plottable belongs to; 0 for one that belongs to none.
    ''' </summary>
    Public Overridable ReadOnly Property LibraryID() As Integer
        Get
            Return mnLibraryID
        End Get
    End Property

    ''' <summary>
    ''' An enumerated parameter read and set by its member's name (case ignored); a name that is
    ''' not a member leaves the value as it is.
    ''' </summary>
    Public Overridable Property ParameterValueEnum(ByVal nIndex As Integer) As String
        Get
            Return masParamEnumNames(nIndex)(CInt(mafParamValue(nIndex)))
        End Get
        Set(ByVal Value As String)
            Dim nMember As Integer = Array.FindIndex(masParamEnumNames(nIndex), Function(s) String.Equals(s, Value, StringComparison.OrdinalIgnoreCase))
            If nMember >= 0 Then mafParamValue(nIndex) = nMember
        End Set
    End Property

    ''' <summary>
    ''' Declares the next parameter with its default value. An enumerated parameter takes the names
    ''' of its members, in the order of their values.
    ''' </summary>
    Protected Sub AddParameter(ByVal sName As String, ByVal nType As enuParamType, ByVal fDefault As Single, Optional ByVal asEnumNames() As String = Nothing)
        Dim n As Integer = masParamName.Length
        ReDim Preserve masParamName(n), manParamType(n), mafParamValue(n), masParamValueString(n), mafParamMinValue(n), mafParamMaxValue(n), mafParamIncrementValue(n), mafParamFixedValue(n), mabParamOptimized(n), masParamEnumNames(n)
        masParamName(n) = sName
        manParamType(n) = nType
        mafParamValue(n) = fDefault
        mafParamFixedValue(n) = fDefault
        masParamEnumNames(n) = asEnumNames
    End Sub

#End Region

    ''' <summary>
    ''' False with a message in sErrorDescription when a parameter value can't be used.
    ''' </summary>
    Public Overridable Function ValidParameters(ByRef sErrorDescription As String) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Orders plottables by what a user sets on them: their kind (class name), then their parameter
    ''' values, then their lines' colours, styles and widths; 0 when all of those are the same. Any
    ''' plottable sorts after Nothing.
    ''' </summary>
    Public Overridable Function CompareTo(ByVal oOther As Object) As Integer
        Dim oPlottable As CPlottableBase = TryCast(oOther, CPlottableBase)
        Dim nComp As Integer
        Dim nIndex As Integer

        If oPlottable Is Nothing Then Return 1
        nComp = String.CompareOrdinal(Me.GetType().FullName, oPlottable.GetType().FullName)
        If nComp = 0 Then nComp = mafParamValue.Length.CompareTo(oPlottable.mafParamValue.Length)
        For nIndex = 0 To mafParamValue.Length - 1
            If nComp <> 0 Then Exit For
            nComp = mafParamValue(nIndex).CompareTo(oPlottable.mafParamValue(nIndex))
        Next
        If nComp = 0 Then nComp = manLineColor.Length.CompareTo(oPlottable.manLineColor.Length)
        For nIndex = 0 To manLineColor.Length - 1
            If nComp <> 0 Then Exit For
            nComp = manLineColor(nIndex).CompareTo(oPlottable.manLineColor(nIndex))
            If nComp = 0 Then nComp = manLineStyle(nIndex).CompareTo(oPlottable.manLineStyle(nIndex))
            If nComp = 0 Then nComp = manLineWidth(nIndex).CompareTo(oPlottable.manLineWidth(nIndex))
        Next
        Return Math.Sign(nComp)
    End Function

    Public Overridable ReadOnly Property ParameterEditable(ByVal nIndex As Integer) As Boolean
        Get
            Return nIndex >= 0 And nIndex < mafParamValue.Length
        End Get
    End Property

    ' Releases what the plug-in holds; the base holds nothing to release.
    Public Overridable Sub Dispose()
        moLibrary = Nothing
    End Sub

End Class
