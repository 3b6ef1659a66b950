''' <summary>
''' The colour chart rules of a template: for each pane (price, volume) and each area of it (bars,
''' volume), rules in order of priority, each a criteria formula with the colour (and symbol) its
''' bars take when it holds.
''' </summary>
Public Class CColorChart

    Private ReadOnly moTemplate As CChartTemplate
    Private ReadOnly mcolPanes As New List(Of CColorPane)

    Friend Sub New(ByVal oTemplate As CChartTemplate)
        moTemplate = oTemplate
        mcolPanes.Add(New CColorPane(enuPCDChartZone.enuChartZonePricePlot, "Price", New String() {"Bars"}))
        mcolPanes.Add(New CColorPane(enuPCDChartZone.enuChartZoneVolumePlot, "Volume", New String() {"Volume"}))
    End Sub

    Public ReadOnly Property NumPanes() As Integer
        Get
            Return mcolPanes.Count
        End Get
    End Property

    Default Public ReadOnly Property Pane(ByVal nIndex As Integer) As CColorPane
        Get
            Return mcolPanes(nIndex)
        End Get
    End Property

    ''' <summary>
    ''' The pane of a zone and its index (-1 when there is none).
    ''' </summary>
    Private Function FindPane(ByVal nZone As enuPCDChartZone, ByRef nPaneIndex As Integer) As CColorPane
        For nPaneIndex = 0 To mcolPanes.Count - 1
            If mcolPanes(nPaneIndex).ChartZone = nZone Then Return mcolPanes(nPaneIndex)
        Next
        nPaneIndex = -1
        Return Nothing
    End Function

    Private Function FindArea(ByVal nZone As enuPCDChartZone, ByVal sArea As String, ByRef nPaneIndex As Integer, ByRef nAreaIndex As Integer) As CColorPaneArea
        Dim oPane As CColorPane = FindPane(nZone, nPaneIndex)
        If oPane Is Nothing Then Throw New ArgumentException("No colour chart pane for zone " & nZone)
        For nAreaIndex = 0 To oPane.NumAreas - 1
            If String.Equals(oPane.Area(nAreaIndex).Area, sArea, StringComparison.OrdinalIgnoreCase) Then Return oPane.Area(nAreaIndex)
        Next
        Throw New ArgumentException("No colour chart area " & sArea)
    End Function

    ''' <summary>
    ''' Adds a rule at the lowest priority of an area; returns its priority.
    ''' </summary>
    Public Function AddColorChartRule(ByVal nZone As enuPCDChartZone, ByVal sArea As String, ByVal sRule As String, ByVal nColor As Integer, ByVal sSymbol As String) As Integer
        Dim nPaneIndex, nAreaIndex As Integer
        Dim oArea As CColorPaneArea = FindArea(nZone, sArea, nPaneIndex, nAreaIndex)
        oArea.Add(sRule, nColor, sSymbol)
        moTemplate.OnColorChartChanged()
        Return oArea.NumRules
    End Function

    ''' <summary>
    ''' Changes the rule of the given priority.
    ''' </summary>
    Public Sub EditColorChartRule(ByVal nZone As enuPCDChartZone, ByVal sArea As String, ByVal nPriority As Integer, ByVal sRule As String, ByVal nColor As Integer, ByVal sSymbol As String)
        Dim nPaneIndex, nAreaIndex As Integer
        Dim oArea As CColorPaneArea = FindArea(nZone, sArea, nPaneIndex, nAreaIndex)
        oArea.SetRule(nPriority - 1, sRule, nColor, sSymbol)
        moTemplate.OnColorChartChanged()
    End Sub

    ''' <summary>
    ''' Deletes the rule of the given priority; the template tells of it (ColorChartRuleDeleted).
    ''' </summary>
    Public Sub DeleteColorChartRule(ByVal nZone As enuPCDChartZone, ByVal sArea As String, ByVal nPriority As Integer)
        Dim nPaneIndex, nAreaIndex As Integer
        Dim oArea As CColorPaneArea = FindArea(nZone, sArea, nPaneIndex, nAreaIndex)
        Dim nRuleIndex As Integer = nPriority - 1
        Dim sOldRule As String = oArea.Rule(nRuleIndex)
        Dim nOldColor As Integer = oArea.RuleColor(nRuleIndex)
        oArea.RemoveAt(nRuleIndex)
        moTemplate.OnColorChartRuleDeleted(nPaneIndex, nAreaIndex, nRuleIndex, nPriority, sOldRule, nOldColor)
    End Sub

    ''' <summary>
    ''' Moves the rule of the given priority one up (a higher priority) or down; the template tells
    ''' of the swap (ColorChartPriorityChanged). False at the end of the list.
    ''' </summary>
    Public Function MoveColorChartRule(ByVal nZone As enuPCDChartZone, ByVal sArea As String, ByVal nPriority As Integer, ByVal bUp As Boolean) As Boolean
        Dim nPaneIndex, nAreaIndex As Integer
        Dim oArea As CColorPaneArea = FindArea(nZone, sArea, nPaneIndex, nAreaIndex)
        Dim nRuleIndex As Integer = nPriority - 1
        Dim nNewRuleIndex As Integer = CInt(IIf(bUp, nRuleIndex - 1, nRuleIndex + 1))
        If nNewRuleIndex < 0 OrElse nNewRuleIndex >= oArea.NumRules Then Return False
        oArea.Swap(nRuleIndex, nNewRuleIndex)
        ' The handlers find the two rows by the priorities, which stay with their places.
        moTemplate.OnColorChartPriorityChanged(nPaneIndex, nAreaIndex, nRuleIndex, nNewRuleIndex)
        Return True
    End Function

#Region "Bar colours"

    ' The rules as the script IDE built them, by their criteria (Nothing for one that did not build).
    Private ReadOnly mcolBuilt As New Dictionary(Of String, VTVBA80.CVBAColorChartRule)

    ''' <summary>
    ''' The colour of each bar of oDP by the rules of the zone's pane (the first of an area's rules,
    ''' in order of priority, that holds on the bar), -1 where none holds.
    ''' </summary>
    Friend Function BarColors(ByVal nZone As enuPCDChartZone, ByVal oDP As CNSDPBase) As Integer()
        Dim nPaneIndex As Integer
        Dim oPane As CColorPane = FindPane(nZone, nPaneIndex)
        Dim anColors() As Integer = Enumerable.Repeat(-1, oDP.NumRec).ToArray()
        BuildRules()
        Dim oIndicators As New VTIndi80.CIndicatorLib
        For nArea As Integer = 0 To oPane.NumAreas - 1
            Dim oArea As CColorPaneArea = oPane.Area(nArea)
            For nRule As Integer = oArea.NumRules - 1 To 0 Step -1
                If mcolBuilt(oArea.Rule(nRule)) Is Nothing Then Continue For
                Dim abHolds() As Boolean = mcolBuilt(oArea.Rule(nRule)).EvaluateAll(oDP, oIndicators)
                If abHolds Is Nothing Then Continue For
                For nRec As Integer = 0 To Math.Min(abHolds.Length, anColors.Length) - 1
                    If abHolds(nRec) Then anColors(nRec) = oArea.RuleColor(nRule)
                Next
            Next
        Next
        Return anColors
    End Function

    ''' <summary>
    ''' Builds the rules (a colour chart script "Return criteria" each, in the template's project of
    ''' AppPath\VBA\ColorCharts) with the script IDE when one is not built yet; a rule that doesn't
    ''' build holds nowhere, and its errors are logged.
    ''' </summary>
    Private Sub BuildRules()
        Dim colRules As List(Of String) = mcolPanes.SelectMany(Function(o) Enumerable.Range(0, o.NumAreas).Select(Function(n) o.Area(n))).SelectMany(Function(o) Enumerable.Range(0, o.NumRules).Select(Function(n) o.Rule(n))).Distinct().ToList()
        If colRules.All(Function(s) mcolBuilt.ContainsKey(s)) Then Exit Sub

        For Each oRule As VTVBA80.CVBAColorChartRule In mcolBuilt.Values.Where(Function(o) o IsNot Nothing)
            oRule.Dispose()
        Next
        mcolBuilt.Clear()
        Dim sProject As String = VTVBA80.CIDE.MakeValidUniqueVBAIdentifier(moTemplate.Name)
        Dim sFolder As String = IO.Path.Combine(AppPath(), "VBA", "ColorCharts", sProject)
        If IO.Directory.Exists(sFolder) Then IO.Directory.Delete(sFolder, True)
        For i As Integer = 0 To colRules.Count - 1
            VTVBA80.CIDE.SaveScript(enumVBAScriptType.enuColorCharts, sProject, RuleName(sProject, i), "#ColorCharts" & vbCrLf & "Return " & colRules(i).Replace(vbCrLf, " "), True)
        Next
        If VTVBA80.goIDE Is Nothing Then
            Dim oIDE As New VTVBA80.CIDE
        End If
        If Not VTVBA80.goIDE.GlobalCompiled() Then VTVBA80.goIDE.InitCompileGlobals()
        Dim sErrors As String = ""
        Dim colFailed As New List(Of String)
        If Not VTVBA80.goIDE.Compile(enuVBACompileProject.enuColorChartsTempl, sProject, False, False, True, False, Nothing, sErrors) Then
            Log("[Color chart] The rules of template " & moTemplate.Name & " did not build: " & sErrors)
            ' The others are built again without the rules named in the errors; when they still do
            ' not build, no rule is bound (the build loaded is an older one).
            colFailed = VTVBA80.CIDE.GetFailedFileVBAErrorMsg(sErrors).Select(Function(t) IO.Path.GetFileNameWithoutExtension(t.sName)).ToList()
            For Each sRule As String In colFailed
                VTVBA80.CIDE.DeleteScript(sRule, enumVBAScriptType.enuColorCharts, sProject)
            Next
            If Not VTVBA80.goIDE.Compile(enuVBACompileProject.enuColorChartsTempl, sProject, False, False, True, False, Nothing, sErrors) Then colFailed = Enumerable.Range(0, colRules.Count).Select(Function(i) RuleName(sProject, i)).ToList()
        End If
        For i As Integer = 0 To colRules.Count - 1
            mcolBuilt(colRules(i)) = If(colFailed.Contains(RuleName(sProject, i)), Nothing, New VTVBA80.CVBAColorChartRule(RuleName(sProject, i)))
        Next
    End Sub

    Private Shared Function RuleName(ByVal sProject As String, ByVal nRule As Integer) As String
        Return "ColorChart" & sProject & "_" & nRule
    End Function

#End Region

    Friend Sub CopyFrom(ByVal oSource As CColorChart)
        For i As Integer = 0 To mcolPanes.Count - 1
            mcolPanes(i).CopyFrom(oSource.mcolPanes(i))
        Next
    End Sub

    Friend Sub SaveTo(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        For nPane As Integer = 0 To mcolPanes.Count - 1
            For nArea As Integer = 0 To mcolPanes(nPane).NumAreas - 1
                Dim oArea As CColorPaneArea = mcolPanes(nPane).Area(nArea)
                Dim sKey As String = "ColorRule." & nPane & "." & nArea & "."
                oIni.SaveData(sSection, sKey & "Count", oArea.NumRules)
                For i As Integer = 0 To oArea.NumRules - 1
                    oIni.SaveData(sSection, sKey & i, oArea.RuleColor(i) & vbTab & oArea.RuleSymbol(i) & vbTab & oArea.Rule(i))
                Next
            Next
        Next
    End Sub

    Friend Sub LoadFrom(ByVal oIni As VCheck.CIni, ByVal sSection As String)
        For nPane As Integer = 0 To mcolPanes.Count - 1
            For nArea As Integer = 0 To mcolPanes(nPane).NumAreas - 1
                Dim oArea As CColorPaneArea = mcolPanes(nPane).Area(nArea)
                Dim sKey As String = "ColorRule." & nPane & "." & nArea & "."
                oArea.Clear()
                For i As Integer = 0 To oIni.LoadData(sSection, sKey & "Count", 0) - 1
                    Dim asField() As String = oIni.LoadData(sSection, sKey & i, "0" & vbTab & vbTab).Split(CChar(vbTab))
                    oArea.Add(asField(2), CInt(asField(0)), asField(1))
                Next
            Next
        Next
    End Sub

End Class

''' <summary>
''' A pane of the colour chart: its zone and its areas.
''' </summary>
Public Class CColorPane

    Private ReadOnly mnChartZone As enuPCDChartZone
    Private ReadOnly msTitle As String
    Private ReadOnly mcolAreas As New List(Of CColorPaneArea)

    Friend Sub New(ByVal nChartZone As enuPCDChartZone, ByVal sTitle As String, ByVal asAreas() As String)
        mnChartZone = nChartZone
        msTitle = sTitle
        For Each sArea As String In asAreas
            mcolAreas.Add(New CColorPaneArea(sArea))
        Next
    End Sub

    Public ReadOnly Property ChartZone() As enuPCDChartZone
        Get
            Return mnChartZone
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return msTitle
        End Get
    End Property

    Public ReadOnly Property NumAreas() As Integer
        Get
            Return mcolAreas.Count
        End Get
    End Property

    Public ReadOnly Property Area(ByVal nIndex As Integer) As CColorPaneArea
        Get
            Return mcolAreas(nIndex)
        End Get
    End Property

    Friend Sub CopyFrom(ByVal oSource As CColorPane)
        For i As Integer = 0 To mcolAreas.Count - 1
            mcolAreas(i).CopyFrom(oSource.mcolAreas(i))
        Next
    End Sub

End Class

''' <summary>
''' An area of a colour chart pane and its rules; ColorRule(i) is the priority (1 the highest) of
''' rule i.
''' </summary>
Public Class CColorPaneArea

    Private ReadOnly msArea As String
    Private ReadOnly masRules As New List(Of String)
    Private ReadOnly manColors As New List(Of Integer)
    Private ReadOnly masSymbols As New List(Of String)

    Friend Sub New(ByVal sArea As String)
        msArea = sArea
    End Sub

    Public ReadOnly Property Area() As String
        Get
            Return msArea
        End Get
    End Property

    Public ReadOnly Property NumRules() As Integer
        Get
            Return masRules.Count
        End Get
    End Property

    Public ReadOnly Property ColorRule(ByVal nIndex As Integer) As Integer
        Get
            If nIndex < 0 OrElse nIndex >= masRules.Count Then Throw New ArgumentOutOfRangeException("nIndex")
            Return nIndex + 1
        End Get
    End Property

    Public ReadOnly Property Rule(ByVal nIndex As Integer) As String
        Get
            Return masRules(nIndex)
        End Get
    End Property

    Public ReadOnly Property RuleColor(ByVal nIndex As Integer) As Integer
        Get
            Return manColors(nIndex)
        End Get
    End Property

    Public ReadOnly Property RuleSymbol(ByVal nIndex As Integer) As String
        Get
            Return masSymbols(nIndex)
        End Get
    End Property

    Friend Sub Add(ByVal sRule As String, ByVal nColor As Integer, ByVal sSymbol As String)
        masRules.Add(sRule)
        manColors.Add(nColor)
        masSymbols.Add(sSymbol)
    End Sub

    Friend Sub SetRule(ByVal nIndex As Integer, ByVal sRule As String, ByVal nColor As Integer, ByVal sSymbol As String)
        masRules(nIndex) = sRule
        manColors(nIndex) = nColor
        masSymbols(nIndex) = sSymbol
    End Sub

    Friend Sub RemoveAt(ByVal nIndex As Integer)
        masRules.RemoveAt(nIndex)
        manColors.RemoveAt(nIndex)
        masSymbols.RemoveAt(nIndex)
    End Sub

    Friend Sub Swap(ByVal nIndex1 As Integer, ByVal nIndex2 As Integer)
        Dim sRule As String = masRules(nIndex1), nColor As Integer = manColors(nIndex1), sSymbol As String = masSymbols(nIndex1)
        SetRule(nIndex1, masRules(nIndex2), manColors(nIndex2), masSymbols(nIndex2))
        SetRule(nIndex2, sRule, nColor, sSymbol)
    End Sub

    Friend Sub Clear()
        masRules.Clear()
        manColors.Clear()
        masSymbols.Clear()
    End Sub

    Friend Sub CopyFrom(ByVal oSource As CColorPaneArea)
        Clear()
        For i As Integer = 0 To oSource.NumRules - 1
            Add(oSource.Rule(i), oSource.RuleColor(i), oSource.RuleSymbol(i))
        Next
    End Sub

End Class
