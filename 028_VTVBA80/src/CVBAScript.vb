Option Strict On

''' <summary>
''' What the script objects (CVBAIndicator, CVBAStop, CVBAFuncFloat...) share: the binding to the
''' compiled script function through the IDE, the script's parameters, and a run of the function
''' on a data pack inside the script language's context (push, call, pop).
''' </summary>
Friend Class CVBAScript

    Private Shared mnLastID As Integer

    Private ReadOnly msName As String
    Private ReadOnly mtDelegate As Type
    Private ReadOnly matParams() As Type
    Private ReadOnly mtReturn As Type
    Private ReadOnly msKey As String
    Private ReadOnly msStackTrace As String
    Private moDelegate As [Delegate]

    ''' <summary>
    ''' sName is the script's function name (its file name without extension); the function is the
    ''' one of that name in module "_mod" + sName with the given parameter and return types.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal tDelegate As Type, ByVal atParams() As Type, ByVal tReturn As Type)
        msName = sName
        mtDelegate = tDelegate
        matParams = atParams
        mtReturn = tReturn
        mnLastID += 1
        msKey = sName & "#" & mnLastID
        msStackTrace = Environment.StackTrace
    End Sub

    Public ReadOnly Property Name() As String
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Key() As String
        Get
            Return msKey
        End Get
    End Property

    Public ReadOnly Property StackTrace() As String
        Get
            Return msStackTrace
        End Get
    End Property

    ''' <summary>The compiled script function; Nothing until the script has built.</summary>
    Public ReadOnly Property [Delegate]() As [Delegate]
        Get
            Return moDelegate
        End Get
    End Property

    ''' <summary>Registers oOwner for rebinding after each build, and binds now.</summary>
    Public Sub Register(ByVal oOwner As ICompileNotification)
        If goIDE Is Nothing Then Exit Sub
        goIDE.AddCompileNotification(oOwner)
        Bind()
    End Sub

    Public Sub Unregister(ByVal oOwner As ICompileNotification)
        If goIDE IsNot Nothing Then goIDE.RemoveCompileNotification(oOwner)
        moDelegate = Nothing
    End Sub

    Public Sub Bind()
        If goIDE Is Nothing Then Exit Sub
        moDelegate = goIDE.GetDelegate(CIDE.MODULEPREFIX & msName, msName, mtDelegate, matParams, mtReturn)
    End Sub

    ''' <summary>
    ''' Runs oCall on oDP in the script language's context for nScriptType (the indicator library
    ''' the caller gives is the one the language's functions compute with). False when the script
    ''' isn't built, throws (the IDE shows the error on its Runtime tab) or a language function
    ''' failed on the way.
    ''' </summary>
    Public Function Run(ByVal nScriptType As enumVBAScriptType, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPush As Action, ByVal oCall As Action) As Boolean
        Dim bFailure As Boolean
        If moDelegate Is Nothing OrElse oDP Is Nothing Then Return False
        If oIndicators IsNot Nothing Then VTLanguage80._modIndicators._Initialize(oIndicators)
        If oPush Is Nothing Then
            VTLanguage80._modMain._PushObjects(nScriptType, oDP)
        Else
            oPush()
        End If
        Try
            oCall()
            bFailure = VTLanguage80._modMain._GetVBAFailure()
        Catch ex As Exception
            Dim oInner As Exception = If(TypeOf ex Is Reflection.TargetInvocationException AndAlso ex.InnerException IsNot Nothing, ex.InnerException, ex)
            Log("Script " & msName & " failed on " & oDP.Symbol & ": " & oInner.Message)
            If goIDE IsNot Nothing Then goIDE.AddRuntimeError(oDP.Symbol, msName & CIDE.VBA_EXTENSION, oInner)
            bFailure = True
        Finally
            VTLanguage80._modMain._PopObjects()
        End Try
        Return Not bFailure
    End Function

#Region " Parameters "

    ''' <summary>
    ''' The parameters a script declares, one "#Param Name, Default" line each, in order; the
    ''' script reads them as Params(0), Params(1)...
    ''' </summary>
    Public Shared Function ReadParameters(ByVal sPath As String) As List(Of KeyValuePair(Of String, Single))
        Dim colParams As New List(Of KeyValuePair(Of String, Single))
        If sPath Is Nothing OrElse Not IO.File.Exists(sPath) Then Return colParams
        For Each oMatch As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(CFile.Load(sPath), "^\s*'?\s*#Param\s+""?([^"",]+)""?\s*(?:,\s*([-+0-9.eE]+))?", Text.RegularExpressions.RegexOptions.Multiline Or Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim fDefault As Single = 0
            If oMatch.Groups(2).Success Then Single.TryParse(oMatch.Groups(2).Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, fDefault)
            colParams.Add(New KeyValuePair(Of String, Single)(oMatch.Groups(1).Value.Trim, fDefault))
        Next
        Return colParams
    End Function

#End Region

End Class
