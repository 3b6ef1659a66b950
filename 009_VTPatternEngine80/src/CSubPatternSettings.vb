Imports VTBase80

''' <summary>
''' Settings of one sub-pattern of a CPRM3 finder (one of its pattern codes): whether it is found,
''' whether it shows in the focus list, and the terms it is kept for. Stored under the section
''' "[CPRM3_]Patterns_&lt;UniqueID&gt;_&lt;code&gt;" of the profile's settings.
''' </summary>
Public Class CSubPatternSettings
    Implements IComparable, ICloneable

    Private msPatternCode As String = ""
    Private msName As String = ""
    Private msUniqueID As String = ""
    Private mbEnabled As Boolean
    Private mbDisplayInFL As Boolean
    Private mnPatternTerm As CPatternPlotManager.enuPatternTerm

    ''' <summary>The finder's code of the sub-pattern (the second part of a result's key).</summary>
    Public Property PatternCode() As String
        Get
            Return msPatternCode
        End Get
        Set(ByVal Value As String)
            msPatternCode = Value
        End Set
    End Property

    ''' <summary>The sub-pattern's description, as the finder gives it for the code.</summary>
    Public Property Name() As String
        Get
            Return msName
        End Get
        Set(ByVal Value As String)
            msName = Value
        End Set
    End Property

    ''' <summary>UniqueID of the finder the sub-pattern belongs to.</summary>
    Public Property UniqueID() As String
        Get
            Return msUniqueID
        End Get
        Set(ByVal Value As String)
            msUniqueID = Value
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return mbEnabled
        End Get
        Set(ByVal Value As Boolean)
            mbEnabled = Value
        End Set
    End Property

    Public Property DisplayInFL() As Boolean
        Get
            Return mbDisplayInFL
        End Get
        Set(ByVal Value As Boolean)
            mbDisplayInFL = Value
        End Set
    End Property

    ''' <summary>The terms (short, medium, long flags) the sub-pattern is kept for.</summary>
    Public Property PatternTerm() As CPatternPlotManager.enuPatternTerm
        Get
            Return mnPatternTerm
        End Get
        Set(ByVal Value As CPatternPlotManager.enuPatternTerm)
            mnPatternTerm = Value
        End Set
    End Property

    ''' <summary>
    ''' Compares the settings the user edits (Enabled, DisplayInFL, PatternTerm), in that order; any
    ''' settings sort after Nothing.
    ''' </summary>
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements System.IComparable.CompareTo
        Dim oOther As CSubPatternSettings
        Dim nComp As Integer

        If oObject Is Nothing Then Return 1
        If Not TypeOf oObject Is CSubPatternSettings Then Throw New ArgumentException("Invalid object type (!=CSubPatternSettings).", oObject.ToString)
        oOther = CType(oObject, CSubPatternSettings)

        nComp = mbEnabled.CompareTo(oOther.mbEnabled)
        If nComp = 0 Then nComp = mbDisplayInFL.CompareTo(oOther.mbDisplayInFL)
        If nComp = 0 Then nComp = mnPatternTerm.CompareTo(oOther.mnPatternTerm)
        Return nComp
    End Function

    Public Function Clone() As Object Implements System.ICloneable.Clone
        Return MyBase.MemberwiseClone()
    End Function
End Class
