''' <summary>
''' The easy setups (goEasySetupManager): named setups whose columns colour a square of the focus
''' list for a symbol. Each column looks at one of the profile's timeframes (its index in them, or
''' -1 for each) and holds rules in priority order, each a formula of the script language with the
''' colour index its square takes when the formula holds on the bar. The setups are kept in an XML
''' file; each rule is a "#Setups" script of the script IDE (AppPath\VBA\Setups\Setup\Rule.txt),
''' built by Compile.
''' </summary>
Public Class CEasySetupManager
    Implements IEasySetupManager

    Private Const SETUPS_FILE As String = "EasySetups.xml"

    ''' <summary>
    ''' The colours by index (RGB): 5 is the neutral one a square has when no rule holds; above 5
    ''' sorts first, below 5 last.
    ''' </summary>
    Private Shared ReadOnly manColors() As Integer = {&H0, &HFF, &HFF00FF, &HFFFF, &HFFFF00, &H808080, &HFFFFFF, &HFF8000, &HFF0000, &HFF00}
    Private Shared ReadOnly masColorNames() As String = {"Black", "Blue", "Magenta", "Cyan", "Yellow", "Gray", "White", "Orange", "Red", "Green"}

    Private Shared ReadOnly manPeriodicities() As enuPeriodicity = {enuPeriodicity.Tick, enuPeriodicity.Minute, enuPeriodicity.Daily, enuPeriodicity.Weekly, enuPeriodicity.Monthly, enuPeriodicity.Quarterly, enuPeriodicity.Yearly}
    Private Const PERIODICITY_CODES As String = "TIDWMQY"

    Private msPath As String
    Private msDefaultSetup As String = ""
    Private mbUseDefaultSetupWhenNoSignal As Boolean
    Private mcolSetups As New List(Of IEasySetup)

    Public Property DefaultSetup() As String Implements IEasySetupManager.DefaultSetup
        Get
            Return msDefaultSetup
        End Get
        Set(ByVal Value As String)
            msDefaultSetup = Value
        End Set
    End Property

    Public Property UseDefaultSetupWhenNoSignal() As Boolean Implements IEasySetupManager.UseDefaultSetupWhenNoSignal
        Get
            Return mbUseDefaultSetupWhenNoSignal
        End Get
        Set(ByVal Value As Boolean)
            mbUseDefaultSetupWhenNoSignal = Value
        End Set
    End Property

    Default Public ReadOnly Property Setup(ByVal sName As String) As IEasySetup Implements IEasySetupManager.Setup
        Get
            Dim oSetup As IEasySetup = Nothing
            TryGetSetup(sName, oSetup)
            Return oSetup
        End Get
    End Property

    ''' <summary>
    ''' The squares a row of the focus list needs: the most columns of any setup.
    ''' </summary>
    Public ReadOnly Property NumSquaresDefined() As Integer Implements IEasySetupManager.NumSquaresDefined
        Get
            Dim nSquares As Integer = 0
            For Each oSetup As IEasySetup In mcolSetups
                nSquares = Math.Max(nSquares, oSetup.Columns.Count)
            Next
            Return nSquares
        End Get
    End Property

    Public ReadOnly Property Setups() As IList(Of IEasySetup) Implements IEasySetupManager.Setups
        Get
            Return mcolSetups
        End Get
    End Property

    Public Function TryGetSetup(ByVal sName As String, ByRef oSetup As IEasySetup) As Boolean Implements IEasySetupManager.TryGetSetup
        For Each oItem As IEasySetup In mcolSetups
            If String.Compare(oItem.Name, sName, True) = 0 Then
                oSetup = oItem
                Return True
            End If
        Next
        oSetup = Nothing
        Return False
    End Function

#Region "File"

    ''' <summary>
    ''' Reads the setups of sPath (a folder: its EasySetups.xml), which Save writes back; none when
    ''' the file isn't there yet. The rules are built (Compile).
    ''' </summary>
    Public Sub Load(ByVal sPath As String) Implements IEasySetupManager.Load
        Dim sNativeStack As String = String.Empty
        Try
            msPath = IO.Path.Combine(sPath, SETUPS_FILE)
            DisposeRules()
            mcolSetups = New List(Of IEasySetup)
            msDefaultSetup = ""
            mbUseDefaultSetupWhenNoSignal = False
            If Not IO.File.Exists(msPath) Then Exit Sub

            Dim oDoc As New XmlDocument
            oDoc.Load(msPath)
            msDefaultSetup = oDoc.DocumentElement.GetAttribute("DefaultSetup")
            mbUseDefaultSetupWhenNoSignal = (oDoc.DocumentElement.GetAttribute("UseDefaultSetupWhenNoSignal") = "True")
            For Each oSetupNode As XmlElement In oDoc.DocumentElement.SelectNodes("Setup")
                Dim oSetup As New CEasySetup(oSetupNode.GetAttribute("Name"))
                For Each oColumnNode As XmlElement In oSetupNode.SelectNodes("Column")
                    Dim oColumn As New CEasySetupColumn With {.Ordinal = CInt(oColumnNode.GetAttribute("Ordinal")), .Timeframe = CInt(oColumnNode.GetAttribute("Timeframe"))}
                    For Each oRuleNode As XmlElement In oColumnNode.SelectNodes("Rule")
                        oColumn.Rules.Add(New CEasySetupRule(oRuleNode.InnerText, CInt(oRuleNode.GetAttribute("Color"))))
                    Next
                    oSetup.Columns.Add(oColumn)
                Next
                mcolSetups.Add(oSetup)
            Next
            Compile()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the setups to the file Load read.
    ''' </summary>
    Public Sub Save() Implements IEasySetupManager.Save
        Dim sNativeStack As String = String.Empty
        Try
            Using oWriter As New XmlTextWriter(msPath, Text.Encoding.UTF8)
                oWriter.WriteStartDocument()
                modEasySetupUtils.XMLNewLine(oWriter, 0)
                oWriter.WriteStartElement("EasySetups")
                oWriter.WriteAttributeString("DefaultSetup", msDefaultSetup)
                oWriter.WriteAttributeString("UseDefaultSetupWhenNoSignal", mbUseDefaultSetupWhenNoSignal.ToString)
                For Each oSetup As IEasySetup In mcolSetups
                    modEasySetupUtils.XMLNewLine(oWriter, 1)
                    oWriter.WriteStartElement("Setup")
                    oWriter.WriteAttributeString("Name", oSetup.Name)
                    For Each oColumn As CEasySetupColumn In oSetup.Columns
                        modEasySetupUtils.XMLNewLine(oWriter, 2)
                        oWriter.WriteStartElement("Column")
                        oWriter.WriteAttributeString("Ordinal", oColumn.Ordinal.ToString)
                        oWriter.WriteAttributeString("Timeframe", oColumn.Timeframe.ToString)
                        For Each oRule As CEasySetupRule In oColumn.Rules
                            modEasySetupUtils.XMLNewLine(oWriter, 3)
                            oWriter.WriteStartElement("Rule")
                            oWriter.WriteAttributeString("Color", oRule.ColorIndex.ToString)
                            oWriter.WriteString(oRule.Formula)
                            oWriter.WriteEndElement()
                        Next
                        modEasySetupUtils.XMLNewLine(oWriter, 2)
                        oWriter.WriteEndElement()
                    Next
                    modEasySetupUtils.XMLNewLine(oWriter, 1)
                    oWriter.WriteEndElement()
                Next
                modEasySetupUtils.XMLNewLine(oWriter, 0)
                oWriter.WriteEndElement()
                oWriter.WriteEndDocument()
            End Using
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    Private Shared Function ProjectName(ByVal sSetup As String) As String
        Return VTVBA80.CIDE.MakeValidUniqueVBAIdentifier(sSetup)
    End Function

    Private Shared Function RuleName(ByVal sSetup As String, ByVal nOrdinal As Integer, ByVal nPriority As Integer) As String
        Return "Setup" & ProjectName(sSetup) & "_" & nOrdinal & "_" & nPriority
    End Function

#End Region

#Region "Rules"

    ''' <summary>
    ''' Builds each setup's rules with the script IDE (made, with its global scripts, on first use)
    ''' and binds them; a rule that doesn't build holds nowhere, and its errors are logged.
    ''' </summary>
    Public Sub Compile() Implements IEasySetupManager.Compile
        Dim sNativeStack As String = String.Empty
        Try
            DisposeRules()
            SaveRuleScripts()
            If Not mcolSetups.Any(Function(o) o.Columns.Any(Function(c) CType(c, CEasySetupColumn).Rules.Count > 0)) Then Exit Sub
            If VTVBA80.goIDE Is Nothing Then
                Dim oIDE As New VTVBA80.CIDE
            End If
            If Not VTVBA80.goIDE.GlobalCompiled() Then VTVBA80.goIDE.InitCompileGlobals()
            For Each oSetup As IEasySetup In mcolSetups
                Dim sErrors As String = ""
                If Not VTVBA80.goIDE.Compile(enuVBACompileProject.SetupsTemplates, ProjectName(oSetup.Name), False, False, True, False, Nothing, sErrors) Then
                    Log("[Setups] The rules of setup " & oSetup.Name & " did not build: " & sErrors)
                End If
                For Each oColumn As CEasySetupColumn In oSetup.Columns
                    For nRule As Integer = 0 To oColumn.Rules.Count - 1
                        oColumn.Rules(nRule).Script = New VTVBA80.CVBASetupRule(RuleName(oSetup.Name, oColumn.Ordinal, nRule + 1))
                    Next
                Next
            Next
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try
    End Sub

    ''' <summary>
    ''' The setups' rules as scripts ("Return formula") of their setup's project, named after the
    ''' setup, the column's ordinal and the rule's priority; the scripts of rules gone are deleted,
    ''' and a script is written only when it changed, so that its build is kept.
    ''' </summary>
    Private Sub SaveRuleScripts()
        Dim colScripts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each oSetup As IEasySetup In mcolSetups
            For Each oColumn As CEasySetupColumn In oSetup.Columns
                For nRule As Integer = 0 To oColumn.Rules.Count - 1
                    Dim sPath As String = FullPath(ScriptsFolder() & "\" & ProjectName(oSetup.Name) & "\" & RuleName(oSetup.Name, oColumn.Ordinal, nRule + 1) & VTVBA80.CIDE.VBA_EXTENSION)
                    Dim sScript As String = "#Setups" & vbCrLf & "Return " & oColumn.Rules(nRule).Formula.Replace(vbCrLf, " ")
                    colScripts(sPath) = sScript
                    If Not IO.File.Exists(sPath) OrElse IO.File.ReadAllText(sPath) <> sScript Then
                        VTVBA80.CIDE.SaveScript(enumVBAScriptType.enuSetups, ProjectName(oSetup.Name), RuleName(oSetup.Name, oColumn.Ordinal, nRule + 1), sScript, True)
                    End If
                Next
            Next
        Next
        If Not IO.Directory.Exists(FullPath(ScriptsFolder)) Then Exit Sub
        For Each sFile As String In IO.Directory.GetFiles(FullPath(ScriptsFolder), "*" & VTVBA80.CIDE.VBA_EXTENSION, IO.SearchOption.AllDirectories)
            If Not colScripts.ContainsKey(FullPath(sFile)) Then IO.File.Delete(sFile)
        Next
    End Sub

    Private Shared Function ScriptsFolder() As String
        Return AppPath() & VTVBA80.CIDE.VBA_DIRECTORY & "\Setups"
    End Function

    Private Shared Function FullPath(ByVal sPath As String) As String
        Return IO.Path.GetFullPath(sPath.Replace("\"c, IO.Path.DirectorySeparatorChar))
    End Function

    Private Sub DisposeRules()
        For Each oSetup As IEasySetup In mcolSetups
            For Each oColumn As CEasySetupColumn In oSetup.Columns
                For Each oRule As CEasySetupRule In oColumn.Rules
                    If oRule.Script IsNot Nothing Then oRule.Script.Dispose()
                    oRule.Script = Nothing
                Next
            Next
        Next
    End Sub

    Public Sub Dispose() Implements IEasySetupManager.Dispose
        DisposeRules()
    End Sub

    ''' <summary>
    ''' The formula of a setup's rule: the column by its ordinal, the rule by its priority (1 first).
    ''' </summary>
    Public Function GetRuleFormula(ByVal sSetupName As String, ByVal nColumn As Integer, ByVal nRulePriority As Integer, ByRef sFormula As String) As Boolean Implements IEasySetupManager.GetRuleFormula
        Dim oSetup As IEasySetup = Nothing
        Dim oColumn As IEasySetupColumn = Nothing
        If Not TryGetSetup(sSetupName, oSetup) OrElse Not oSetup.TryGetColumn(nColumn, oColumn) Then Return False
        Dim colRules As List(Of CEasySetupRule) = CType(oColumn, CEasySetupColumn).Rules
        If nRulePriority < 1 OrElse nRulePriority > colRules.Count Then Return False
        sFormula = colRules(nRulePriority - 1).Formula
        Return True
    End Function

#End Region

#Region "Editor"

    ''' <summary>
    ''' Edit > Setups: the setups in their editor; on OK they are saved and built. True when they
    ''' changed.
    ''' </summary>
    Public Function Edit() As Boolean Implements IEasySetupManager.Edit
        Using frm As New frmEasySetups
            Dim colSetups As List(Of CEasySetup) = mcolSetups.Select(Function(o) CType(o, CEasySetup).Clone()).ToList()
            Dim sDefault As String = msDefaultSetup
            Dim bUseDefault As Boolean = mbUseDefaultSetupWhenNoSignal
            If Not frm.EditSetups(colSetups, sDefault, bUseDefault) Then Return False
            DisposeRules()
            mcolSetups = New List(Of IEasySetup)(colSetups)
            msDefaultSetup = sDefault
            mbUseDefaultSetupWhenNoSignal = bUseDefault
            Save()
            Compile()
            Return True
        End Using
    End Function

#End Region

#Region "Timeframes and colours"

    ''' <summary>
    ''' A timeframe's code in the setup data: the periodicity's letter (T, I for minutes, D, W, M,
    ''' Q, Y) and the compression, e.g. "I15" or "D1".
    ''' </summary>
    Public Function CodeTimeframe(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As String Implements IEasySetupManager.CodeTimeframe
        Dim nIndex As Integer = Array.IndexOf(manPeriodicities, nPeriodicity)
        If nIndex < 0 Then Return ""
        Return PERIODICITY_CODES.Chars(nIndex) & nCompression.ToString
    End Function

    Public Function DecodeTimeframe(ByVal sCode As String, ByRef nPeriodicity As enuPeriodicity, ByRef nCompression As Short) As Boolean Implements IEasySetupManager.DecodeTimeframe
        If String.IsNullOrEmpty(sCode) Then Return False
        Dim nIndex As Integer = PERIODICITY_CODES.IndexOf(sCode.Chars(0))
        Dim nValue As Short
        If nIndex < 0 OrElse Not Short.TryParse(sCode.Substring(1), nValue) Then Return False
        nPeriodicity = manPeriodicities(nIndex)
        nCompression = nValue
        Return True
    End Function

    ''' <summary>The index of a colour; the neutral 5 for one that has none.</summary>
    Public Function GetColorIndex(ByVal nColor As Integer) As Integer Implements IEasySetupManager.GetColorIndex
        Dim nIndex As Integer = Array.IndexOf(manColors, nColor And &HFFFFFF)
        Return If(nIndex < 0, 5, nIndex)
    End Function

    Public Function GetColor(ByVal nColorIndex As Integer) As Integer Implements IEasySetupManager.GetColor
        If nColorIndex < 0 OrElse nColorIndex >= manColors.Length Then nColorIndex = 5
        Return manColors(nColorIndex)
    End Function

    ''' <summary>The colour of an index as GDI takes it (blue, green, red).</summary>
    Public Function GetColorGDI(ByVal nColorIndex As Integer) As Integer Implements IEasySetupManager.GetColorGDI
        Return ColorTranslator.ToWin32(Color.FromArgb(GetColor(nColorIndex)))
    End Function

    Friend Shared ReadOnly Property ColorNames() As String()
        Get
            Return masColorNames
        End Get
    End Property

#End Region

#Region "Setup data"

    ''' <summary>
    ''' The squares of a symbol's setup data ("sort:setup:cell:cell...", each cell
    ''' "ordinal/timeframe/day only/rule/colour index", the cells of a column of each timeframe
    ''' joined by "|"): their colours, and which are of the active timeframe. Gives their number.
    ''' </summary>
    Public Function ExtractDrawInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByRef anColors() As Integer, ByRef abCurrentTimeframe() As Boolean) As Integer Implements IEasySetupManager.ExtractDrawInfo
        Dim asCells() As String = SetupCells(sSetupData)
        Dim sActive As String = CodeTimeframe(nActivePeriodicity, CShort(nActiveCompression))
        ReDim anColors(asCells.Length - 1)
        ReDim abCurrentTimeframe(asCells.Length - 1)
        For i As Integer = 0 To asCells.Length - 1
            Dim asField() As String = asCells(i).Split("/"c)
            Dim nColorIndex As Integer = 5
            If asField.Length = 5 AndAlso asField(4).Length > 0 Then nColorIndex = CInt(asField(4))
            anColors(i) = GetColor(nColorIndex)
            abCurrentTimeframe(i) = asField.Length > 1 AndAlso asField(1) = sActive
        Next
        Return asCells.Length
    End Function

    ''' <summary>
    ''' The tooltip of a square (its index among the squares ExtractDrawInfo gives): the setup, the
    ''' timeframe and the formula of the rule that holds, or that none does.
    ''' </summary>
    Public Function ExtractTooltipInfo(ByVal nActivePeriodicity As enuPeriodicity, ByVal nActiveCompression As Integer, ByVal sSetupData As String, ByVal nSubColIndex As Integer) As String Implements IEasySetupManager.ExtractTooltipInfo
        Dim asCells() As String = SetupCells(sSetupData)
        If nSubColIndex < 0 OrElse nSubColIndex >= asCells.Length Then Return ""
        Dim sSetup As String = sSetupData.Split(":"c)(1)
        Dim asField() As String = asCells(nSubColIndex).Split("/"c)
        Dim sFormula As String = ""
        If asField.Length = 5 AndAlso asField(3).Length > 0 AndAlso GetRuleFormula(sSetup, CInt(asField(0)), CInt(asField(3)), sFormula) Then
            Return sSetup & " (" & asField(1) & "): " & sFormula
        End If
        Return sSetup & " (" & If(asField.Length > 1, asField(1), "") & "): " & TL("no rule holds")
    End Function

    Private Shared Function SetupCells(ByVal sSetupData As String) As String()
        Dim asParts() As String = If(sSetupData, "").Split(":"c)
        If asParts.Length < 3 Then Return New String() {}
        Return String.Join("|", asParts, 2, asParts.Length - 2).Split("|"c)
    End Function

#End Region

End Class

''' <summary>
''' A setup: its name and its columns.
''' </summary>
Public Class CEasySetup
    Implements IEasySetup

    Private msName As String
    Private ReadOnly mcolColumns As New List(Of IEasySetupColumn)

    Friend Sub New(ByVal sName As String)
        msName = sName
    End Sub

    Public ReadOnly Property Name() As String Implements IEasySetup.Name
        Get
            Return msName
        End Get
    End Property

    Public ReadOnly Property Columns() As IList(Of IEasySetupColumn) Implements IEasySetup.Columns
        Get
            Return mcolColumns
        End Get
    End Property

    Public Function TryGetColumn(ByVal nOrdinal As Integer, ByRef oColumn As IEasySetupColumn) As Boolean Implements IEasySetup.TryGetColumn
        oColumn = mcolColumns.FirstOrDefault(Function(o) o.Ordinal = nOrdinal)
        Return oColumn IsNot Nothing
    End Function

    Friend Function Clone() As CEasySetup
        Dim oCopy As New CEasySetup(msName)
        For Each oColumn As CEasySetupColumn In mcolColumns
            oCopy.mcolColumns.Add(oColumn.Clone())
        Next
        Return oCopy
    End Function

End Class

''' <summary>
''' A column of a setup: the timeframe it looks at (an index in the profile's timeframes, -1 for
''' each of them) and its rules, the first that holds giving the square its colour.
''' </summary>
Public Class CEasySetupColumn
    Implements IEasySetupColumn

    Private Shared ReadOnly moIndicators As CIndicatorLibBase = New VTIndi80.CIndicatorLib

    Private mnOrdinal As Integer
    Private mnTimeframe As Integer
    Friend ReadOnly Rules As New List(Of CEasySetupRule)

    Public Property Ordinal() As Integer Implements IEasySetupColumn.Ordinal
        Get
            Return mnOrdinal
        End Get
        Set(ByVal Value As Integer)
            mnOrdinal = Value
        End Set
    End Property

    Public Property Timeframe() As Integer Implements IEasySetupColumn.Timeframe
        Get
            Return mnTimeframe
        End Get
        Set(ByVal Value As Integer)
            mnTimeframe = Value
        End Set
    End Property

    ''' <summary>
    ''' The rules on oDP's bar nRec in priority order: the first that holds gives its priority (1
    ''' first) and colour index. False when none holds.
    ''' </summary>
    Public Function GetColor(ByVal oDP As COTDPBase, ByVal nRec As Integer, ByRef nRuleTriggered As Integer, ByRef nColorIndex As Integer) As Boolean Implements IEasySetupColumn.GetColor
        For nRule As Integer = 0 To Rules.Count - 1
            If Rules(nRule).Script IsNot Nothing AndAlso Rules(nRule).Script.Evaluate(DirectCast(oDP, CNSDPBase), nRec, moIndicators) Then
                nRuleTriggered = nRule + 1
                nColorIndex = Rules(nRule).ColorIndex
                Return True
            End If
        Next
        Return False
    End Function

    Friend Function Clone() As CEasySetupColumn
        Dim oCopy As New CEasySetupColumn With {.Ordinal = mnOrdinal, .Timeframe = mnTimeframe}
        For Each oRule As CEasySetupRule In Rules
            oCopy.Rules.Add(New CEasySetupRule(oRule.Formula, oRule.ColorIndex))
        Next
        Return oCopy
    End Function

End Class

''' <summary>
''' A rule of a column: its formula, the colour index it gives, and its built script.
''' </summary>
Friend Class CEasySetupRule
    Public Formula As String
    Public ColorIndex As Integer
    Public Script As VTVBA80.CVBASetupRule

    Public Sub New(ByVal sFormula As String, ByVal nColorIndex As Integer)
        Formula = sFormula
        ColorIndex = nColorIndex
    End Sub
End Class
