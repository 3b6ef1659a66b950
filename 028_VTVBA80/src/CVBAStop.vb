Option Strict On

''' <summary>
''' A stop written as a script (AppPath\VBA\Stops\Name.txt), listed by the voting engine as
''' "VBAStop.Name". The script runs over a trade's bars (from Signal.EntryRecord) with IsLong and
''' EntryPrice set, and returns the stop level on each bar (0 for none): a long trade leaves on the
''' next bar whose low (close, when exits go through the close) reaches the level, a short one on
''' the next bar whose high does.
''' </summary>
Public Class CVBAStop
    Inherits CStopBase
    Implements ICompileNotification

    Public Delegate Function DelegateStop(ByVal bLong As Boolean, ByVal fEntryValue As Single, ByVal afParams() As Single) As Single()

    Private ReadOnly moScript As CVBAScript

    Public Sub New(ByVal sPath As String)
        msName = IO.Path.GetFileNameWithoutExtension(sPath)
        For Each tParam As KeyValuePair(Of String, Single) In CVBAScript.ReadParameters(sPath)
            AddParameter(tParam.Key, enuParamType.enuParamTypeFloat, tParam.Value)
        Next
        ReDim manLineColor(0), manLineStyle(0), manLineWidth(0), manLineColorDefault(0), manLineStyleDefault(0)
        manLineColor(0) = ColorTranslator.ToWin32(Color.Red)
        manLineColorDefault(0) = manLineColor(0)
        manLineWidth(0) = 1
        moScript = New CVBAScript(msName, GetType(DelegateStop), New Type() {GetType(Boolean), GetType(Single), GetType(Single())}, GetType(Single()))
        moScript.Register(Me)
    End Sub

    Friend Shared Sub GetProcInfo(ByVal sFileName As String, ByRef sProcDeclaration As String, ByRef sParamID As String, ByRef oReturnType As Type, ByRef sPlotFlag As String)
        sProcDeclaration = "Public Overloads Function " & sFileName & "(ByVal IsLong As Boolean, ByVal EntryPrice As Single, ByVal ParamArray Params() As Single) As Single()"
        sParamID = "Params"
        oReturnType = GetType(Single())
        sPlotFlag = ""
    End Sub

    Public Overrides ReadOnly Property Compiled() As Boolean
        Get
            Return moScript.Delegate IsNot Nothing
        End Get
    End Property

    Public Overrides ReadOnly Property StopLossType() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The script's stop levels for a trade entered on nEntryRec and held at most to nExitRec.
    ''' </summary>
    Private Function GetLevels(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal nExitRec As Integer, ByVal fEntryValue As Single, ByVal anLongAdvisor() As Short, ByVal anShortAdvisor() As Short) As Single()
        Dim afLevels() As Single = Nothing
        Dim afParams() As Single = CType(mafParamValue.Clone, Single())
        Dim delScript As DelegateStop = CType(moScript.Delegate, DelegateStop)
        If Not moScript.Run(enumVBAScriptType.enuStops, oDP, oIndicators, _
                Sub() VTLanguage80._modMain._PushObjects(enumVBAScriptType.enuStops, oDP, Nothing, Nothing, enuSignals.enuSignalsNone, nEntryRec, nExitRec, fEntryValue, anLongAdvisor, anShortAdvisor), _
                Sub() afLevels = delScript(bLong, fEntryValue, afParams)) Then Return Nothing
        Return afLevels
    End Function

    ''' <summary>
    ''' Moves tExitInfo.nExitBar to the first bar after the entry that reaches the stop level of the
    ''' bar before it (nSigExit is then enuStopUserDefined and fCurrentLossLevel the level);
    ''' fNextLossLevel is the level for the bar after the last one looked at.
    ''' </summary>
    Public Overrides Sub CalculateExit(ByVal bLong As Boolean, ByVal oDP As CNSDPBase, ByVal oIndicators As CIndicatorLibBase, ByVal nEntryRec As Integer, ByVal fEntryValue As Single, ByVal bCloseThruStop As Boolean, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short, ByRef tExitInfo As INSStops.TypeExitInfo)
        Dim nLastRec As Integer = Math.Min(tExitInfo.nExitBar, oDP.NumRec - 1)
        If nLastRec < nEntryRec Then nLastRec = oDP.NumRec - 1
        Dim afLevels() As Single = GetLevels(bLong, oDP, oIndicators, nEntryRec, nLastRec, fEntryValue, anLongAdvisor, anShortAdvisor)
        If afLevels Is Nothing Then Exit Sub

        For nRec As Integer = nEntryRec + 1 To nLastRec
            Dim fLevel As Single = afLevels(nRec - 1)
            If fLevel <= 0 Then Continue For
            Dim fPrice As Single
            If bCloseThruStop Then
                fPrice = oDP.ArrClose()(nRec)
            ElseIf bLong Then
                fPrice = oDP.ArrLow()(nRec)
            Else
                fPrice = oDP.ArrHigh()(nRec)
            End If
            If (bLong AndAlso fPrice <= fLevel) OrElse (Not bLong AndAlso fPrice >= fLevel) Then
                tExitInfo.nExitBar = nRec
                tExitInfo.nSigExit = enuStops.enuStopUserDefined
                tExitInfo.fCurrentLossLevel = fLevel
                tExitInfo.fNextLossLevel = fLevel
                tExitInfo.bActive = True
                Exit Sub
            End If
        Next
        tExitInfo.fCurrentLossLevel = afLevels(nLastRec)
        tExitInfo.fNextLossLevel = afLevels(nLastRec)
        tExitInfo.bActive = afLevels(nLastRec) > 0
    End Sub

    ''' <summary>
    ''' Draws the stop levels of each trade of oSignals, from its entry to its exit.
    ''' </summary>
    Public Overrides Sub Plot(ByVal oDP As CNSDPBase, ByVal oSignals As CSignalsBase, ByVal oIndicators As CIndicatorLibBase, ByVal oPlot As CSystemPlotBase, ByRef anLongAdvisor() As Short, ByRef anShortAdvisor() As Short)
        Dim nStartRec As Integer = 0
        Dim nEntryRec, nExitRec, nNextEntryRec, nLastExitRec As Integer
        Dim fEntryValue As Single
        Dim bLong As Boolean
        Dim aoPositions() As CPositionInfo = Nothing
        If oSignals Is Nothing OrElse oPlot Is Nothing Then Exit Sub
        Do While oSignals.GetNextTrade(nStartRec, nEntryRec, nExitRec, nNextEntryRec, nLastExitRec, fEntryValue, bLong, aoPositions)
            If nEntryRec < 0 Then Exit Do
            Dim nLastRec As Integer = If(nExitRec < 0, oDP.NumRec - 1, nExitRec)
            Dim afLevels() As Single = GetLevels(bLong, oDP, oIndicators, nEntryRec, nLastRec, fEntryValue, anLongAdvisor, anShortAdvisor)
            If afLevels IsNot Nothing Then
                For nRec As Integer = nEntryRec + 1 To nLastRec
                    If afLevels(nRec - 1) > 0 AndAlso afLevels(nRec) > 0 Then
                        oPlot.PlotPriceLine(nRec - 1, afLevels(nRec - 1), nRec, afLevels(nRec), manLineColor(0), manLineStyle(0), manLineWidth(0))
                    End If
                Next
            End If
            If nExitRec < 0 OrElse nExitRec + 1 <= nStartRec Then Exit Do
            nStartRec = nExitRec + 1
        Loop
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
