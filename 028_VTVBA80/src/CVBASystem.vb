Option Strict On

''' <summary>
''' A trading system written as a script (AppPath\VBA\Systems\Name.txt), listed by the voting
''' engine as "VBASystem.Name". The script returns the signal (enuSignals) it gives on each bar, 0
''' for none, which the voting block takes as the system's signals (IOTSystem); its parameters are
''' its "#Param Name, Default" lines.
''' </summary>
Public Class CVBASystem
    Inherits CSystemBase
    Implements ICompileNotification, IOTSystem

    Public Delegate Function DelegateSystem(ByVal afParams() As Single) As Single()

    Private ReadOnly moScript As CVBAScript

    Public Sub New(ByVal sPath As String)
        msName = IO.Path.GetFileNameWithoutExtension(sPath)
        For Each tParam As KeyValuePair(Of String, Single) In CVBAScript.ReadParameters(sPath)
            AddParameter(tParam.Key, enuParamType.enuParamTypeFloat, tParam.Value)
        Next
        moScript = New CVBAScript(msName, GetType(DelegateSystem), New Type() {GetType(Single())}, GetType(Single()))
        moScript.Register(Me)
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "(ByVal ParamArray Params() As Single) As Single()"
        sParamID = "Params"
        oReturnType = GetType(Single())
        sPlotFlag = ""
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

    Private ReadOnly Property SystemClass() As enuSystemClass Implements IOTSystem.Class
        Get
            Return enuSystemClass.enuSystemClassTrend
        End Get
    End Property

    Private ReadOnly Property AdvisorText() As String Implements IOTSystem.AdvisorText
        Get
            Return Name
        End Get
    End Property

    Private ReadOnly Property NumMeasurements() As Integer Implements IOTSystem.NumMeasurements
        Get
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' The script's signal on each bar from lStartRec to lEndRec (1 long, 2 short...; 0 none).
    ''' </summary>
    Private Sub CreateSignals(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib) Implements IOTSystem.CreateSignals
        Dim afData() As Single = Nothing
        Dim afParams() As Single = CType(mafParamValue.Clone, Single())
        Dim delScript As DelegateSystem = CType(moScript.Delegate, DelegateSystem)
        If Not moScript.Run(enumVBAScriptType.enuSystems, TryCast(oDP, CNSDPBase), TryCast(oIndicators, CIndicatorLibBase), Nothing, Sub() afData = delScript(afParams)) OrElse afData Is Nothing Then Exit Sub
        For nRec As Integer = Math.Max(0, lStartRec) To Math.Min(lEndRec, afData.Length - 1)
            If afData(nRec) <> 0 Then oSignals.AddSignal(CType(CInt(afData(nRec)), enuSignals), nRec)
        Next
    End Sub

    ''' <summary>A script system draws no lines of its own; its signals are on the chart's vote line.</summary>
    Private Sub CreatePlot(ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal oPlot As IOTSystemPlot) Implements IOTSystem.CreatePlot
    End Sub

    Private Sub CalculateSystemMeasurements(ByVal lStartRec As Integer, ByVal lEndRec As Integer, ByVal oDP As INSDP, ByVal oSignals As IOTSignals, ByVal oIndicators As INSIndicatorLib, ByVal nIndex As Integer, ByRef afMeasurement() As Single) Implements IOTSystem.CalculateSystemMeasurements
        afMeasurement = New Single() {}
    End Sub

    Public Overrides Sub Dispose()
        moScript.Unregister(Me)
        MyBase.Dispose()
    End Sub

    Private Function Key() As String Implements ICompileNotification.Key
        Return moScript.Key
    End Function

    Private Function StackTrace() As String Implements ICompileNotification.StackTrace
        Return moScript.StackTrace
    End Function

    Private Sub UpdateDelegate(ByVal nCompileType As enuVBACompileProject) Implements ICompileNotification.UpdateDelegate
        moScript.Bind()
    End Sub

End Class
