' A window control that shows the symbol list manager's folders and lists as a tree, the selected
' list's symbols in a list box, and a toolbar of commands. Reload rebuilds the tree from
' goSymbolListManager and restores the selection by list or folder ID, and ShowSymbols then fills
' the list box from the selected node. Each toolbar command prompts the user and calls a public
' method that changes lists through goSymbolListManager or custom groups through goGroupsManager,
' then calls Reload. Symbol edits read the whole list through GetListSymbols, change it in memory
' and write it all back through SaveSymbols. The constructor puts the instance in gctlOmniScans,
' and Dispose clears it.
Option Strict Off
Option Explicit On

Imports System.IO

''' <summary>
''' The symbol lists window's control (Edit > Symbol List): the folders and their lists as a tree,
''' the symbols of the selected list, and the commands the list manager carries out: folders and
''' lists made, renamed and deleted, symbols of a My Symbols list or custom group added, removed,
''' imported from and exported to text files (one "country:exchange:symbol" a line), rules added
''' to a scan and the scan run.
''' </summary>
Public Class ctlOmniScans
    Inherits UserControl

    ''' <summary>
    ''' HideSelection False keeps the selected list highlighted while focus is in the symbol list
    ''' box or toolbar.
    ''' </summary>
    Private WithEvents tvwLists As New TreeView With {.Dock = DockStyle.Left, .Width = 260, .HideSelection = False}
    ''' <summary>
    ''' MultiExtended lets several symbols be selected at once for Remove Symbols, which copies all
    ''' selected items.
    ''' </summary>
    Private ReadOnly lstSymbols As New ListBox With {.Dock = DockStyle.Fill, .SelectionMode = SelectionMode.MultiExtended, .IntegralHeight = False}
    Private ReadOnly lblStatus As New Label With {.Dock = DockStyle.Bottom, .Height = 20}
    ''' <summary>
    ''' Each button's Tag keeps the untranslated command text, which tlbCommands_ItemClicked
    ''' dispatches on.
    ''' </summary>
    Private WithEvents tlbCommands As New ToolStrip With {.Dock = DockStyle.Top}

    Public Sub New()
        ' A "|" entry becomes a separator; the array's order is the toolbar's order.
        For Each sCommand As String In New String() {"New Folder", "New List", "New Group", "Rename", "Delete", "|", "Add Symbols", "Remove Symbols", "Import", "Export", "|", "Start From", "Add Rule", "Add Formula", "Run Scan"}
            If sCommand = "|" Then
                tlbCommands.Items.Add(New ToolStripSeparator)
            Else
                ' Only the button text passes through TL; the Select Case labels must match these
                ' Tag strings exactly, or the button does nothing.
                tlbCommands.Items.Add(New ToolStripButton(TL(sCommand)) With {.Tag = sCommand})
            End If
        Next
        ' WinForms docks controls from the last in the collection to the first, so the toolbar,
        ' status label and tree take their edges first and the Fill list box gets the space left
        ' over.
        Controls.AddRange(New Control() {lstSymbols, tvwLists, lblStatus, tlbCommands})
        Size = New Size(640, 420)
        ' Other code reaches this control through gctlOmniScans.
        gctlOmniScans = Me
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Reload()
    End Sub

    Protected Overrides Sub Dispose(ByVal bDisposing As Boolean)
        ' The global is cleared only if it still points at this instance, so a newer control that
        ' replaced it stays registered.
        If gctlOmniScans Is Me Then gctlOmniScans = Nothing
        MyBase.Dispose(bDisposing)
    End Sub

#Region "Showing"

    ''' <summary>Shows the manager's folders and lists again, keeping the selection.</summary>
    Public Sub Reload()
        ' The selection is saved as an ID key before the nodes are cleared, because node text
        ' includes the list's count and can change between reloads.
        Dim sSelected As String = If(tvwLists.SelectedNode Is Nothing, "", NodeKey(tvwLists.SelectedNode.Tag))
        tvwLists.BeginUpdate()
        ' If there is no manager, the tree stays empty.
        tvwLists.Nodes.Clear()
        If goSymbolListManager IsNot Nothing Then
            For Each oFolder As CSymbolListFolder In goSymbolListManager.Folders
                Dim oNode As TreeNode = tvwLists.Nodes.Add(oFolder.FolderName)
                oNode.Tag = oFolder
                AddListNodes(oNode, oFolder.Lists)
            Next
        End If
        tvwLists.EndUpdate()
        ' FindNode returns Nothing for an empty key or a list that no longer exists, and then
        ' nothing is selected. The ShowSymbols call after it refreshes the symbols in that case
        ' too.
        tvwLists.SelectedNode = FindNode(tvwLists.Nodes, sSelected)
        ShowSymbols()
    End Sub

    Private Shared Sub AddListNodes(ByVal oParent As TreeNode, ByVal colLists As CSymbolListCollection)
        For Each oList As CSymbolList In colLists
            ' Node text is the name and count, for example "Tech (12)". FindByName therefore
            ' compares the tagged object's name rather than the node text.
            Dim oNode As TreeNode = oParent.Nodes.Add(String.Format("{0} ({1})", oList.ListName, oList.Count))
            oNode.Tag = oList
            ' Lists can hold lists, so this recursion builds nodes at any depth.
            AddListNodes(oNode, oList.Lists)
        Next
    End Sub

    ''' <summary>What identifies a node's list or folder across reloads.</summary>
    Private Shared Function NodeKey(ByVal oTag As Object) As String
        ' The prefix keeps a list and a folder with the same ID apart: list ID 5 gives "L5", and
        ' folder ID 5 gives "F5".
        If TypeOf oTag Is CSymbolList Then Return "L" & CType(oTag, CSymbolList).ListID
        If TypeOf oTag Is CSymbolListFolder Then Return "F" & CType(oTag, CSymbolListFolder).FolderID
        Return ""
    End Function

    Private Shared Function FindNode(ByVal colNodes As TreeNodeCollection, ByVal sKey As String) As TreeNode
        For Each oNode As TreeNode In colNodes
            ' Search is depth-first in tree order, and the first match wins. An empty key never
            ' matches.
            If sKey.Length <> 0 AndAlso NodeKey(oNode.Tag) = sKey Then Return oNode
            Dim oFound As TreeNode = FindNode(oNode.Nodes, sKey)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    ''' <summary>Reads the My Symbols lists from their folders again.</summary>
    Public Sub ReloadMySymbols()
        If goSymbolListManager Is Nothing Then Exit Sub
        ' The folder is cleared before loading so the lists aren't added a second time.
        goSymbolListManager.ClearMySymbolsFolder()
        goSymbolListManager.LoadMySymbolsLists(goSymbolListManager.GetMySymbolsFolder(Nothing))
        Reload()
    End Sub

    ''' <summary>The list selected in the tree (Nothing when a folder or nothing is).</summary>
    Public ReadOnly Property SelectedList() As CSymbolList
        Get
            If tvwLists.SelectedNode Is Nothing Then Return Nothing
            Return TryCast(tvwLists.SelectedNode.Tag, CSymbolList)
        End Get
    End Property

    ''' <summary>The selected folder, or the folder of the selected list.</summary>
    Public ReadOnly Property SelectedFolder() As CSymbolListFolder
        Get
            Dim oNode As TreeNode = tvwLists.SelectedNode
            ' The walk goes up through parent nodes to the nearest folder node. It yields Nothing
            ' only when nothing is selected or no ancestor is a folder.
            Do While oNode IsNot Nothing AndAlso Not TypeOf oNode.Tag Is CSymbolListFolder
                oNode = oNode.Parent
            Loop
            Return If(oNode Is Nothing, Nothing, CType(oNode.Tag, CSymbolListFolder))
        End Get
    End Property

    ''' <summary>Selects the list (or folder) of the name.</summary>
    Public Function SelectItem(ByVal sName As String) As Boolean
        ' The first node in tree order whose list or folder has the name is selected. If none
        ' matches, the selection becomes Nothing and False is returned.
        tvwLists.SelectedNode = FindByName(tvwLists.Nodes, sName)
        ShowSymbols()
        Return tvwLists.SelectedNode IsNot Nothing
    End Function

    Private Shared Function FindByName(ByVal colNodes As TreeNodeCollection, ByVal sName As String) As TreeNode
        For Each oNode As TreeNode In colNodes
            If (TypeOf oNode.Tag Is CSymbolList AndAlso CType(oNode.Tag, CSymbolList).ListName = sName) OrElse
               (TypeOf oNode.Tag Is CSymbolListFolder AndAlso CType(oNode.Tag, CSymbolListFolder).FolderName = sName) Then Return oNode
            Dim oFound As TreeNode = FindByName(oNode.Nodes, sName)
            If oFound IsNot Nothing Then Return oFound
        Next
        Return Nothing
    End Function

    ''' <summary>The symbols the selected list shows.</summary>
    Public Function ListedSymbols() As String()
        ' With no items, the bound is -1, which gives a zero-length array.
        Dim asSymbols(lstSymbols.Items.Count - 1) As String
        lstSymbols.Items.CopyTo(asSymbols, 0)
        Return asSymbols
    End Function

    Private Sub ShowSymbols()
        lstSymbols.Items.Clear()
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing Then Exit Sub
        For Each tSymbol As tSymbol In GetListSymbols(oList)
            lstSymbols.Items.Add(tSymbol.sSymbol)
        Next
        ' For example, "Tech: 12 symbols", with the name and count filling %1 and %2.
        lblStatus.Text = TL("%1: %2 symbols", oList.ListName, lstSymbols.Items.Count)
    End Sub

    ''' <summary>The list's symbols: a custom group's from its file, the others' as the list selects them.</summary>
    Private Shared Function GetListSymbols(ByVal oList As CSymbolList) As List(Of tSymbol)
        Dim colSymbols As New List(Of tSymbol)
        If oList.IsCustomGroup Then
            Dim aoSymbols() As CNSSymbol = Nothing
            ' GetSymbols fills aoSymbols and returns its count, so zero symbols means no
            ' iterations. Only symbol, country, exchange and type are copied; the other fields
            ' stay empty.
            For i As Integer = 0 To goGroupsManager.Groups(oList.ListID).GetSymbols(aoSymbols) - 1
                Dim t As tSymbol
                t.sSymbol = aoSymbols(i).Symbol
                t.sCountry = aoSymbols(i).Country
                t.sExchange = aoSymbols(i).Exchange
                t.nSymbolType = aoSymbols(i).SymbolType
                colSymbols.Add(t)
            Next
        Else
            Dim atSymbols() As tSymbol = Nothing
            Dim nSymbols As Integer
            ' The returned array can be longer than the count in nSymbols, so only the first
            ' nSymbols entries are taken. If the call returns False, the result is empty.
            If oList.GetSymbolsUsedInVb60(atSymbols, nSymbols) Then colSymbols.AddRange(atSymbols.Take(nSymbols))
        End If
        Return colSymbols
    End Function

    Private Sub tvwLists_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles tvwLists.AfterSelect
        ShowSymbols()
    End Sub

#End Region

#Region "Commands"

    Private Sub tlbCommands_ItemClicked(ByVal sender As Object, ByVal e As ToolStripItemClickedEventArgs) Handles tlbCommands.ItemClicked
        Dim sName As String
        Select Case CStr(e.ClickedItem.Tag)
            Case "New Folder"
                sName = InputBox(TL("Name of the new folder:"), TL("New Folder"))
                ' VB's InputBox returns an empty string on Cancel, so cancelling and an empty
                ' answer both do nothing.
                If sName.Length <> 0 Then NewFolder(sName)
            Case "New List"
                sName = InputBox(TL("Name of the new list:"), TL("New List"))
                If sName.Length <> 0 Then NewList(sName)
            Case "New Group"
                sName = InputBox(TL("Symbol of the new custom group:"), TL("New Custom Group"))
                ' The second prompt suggests the group's symbol as its name.
                If sName.Length <> 0 Then NewGroup(sName, InputBox(TL("Name of the custom group:"), TL("New Custom Group"), sName))
            Case "Rename"
                sName = InputBox(TL("New name:"), TL("Rename"))
                If sName.Length <> 0 Then RenameSelected(sName)
            Case "Delete"
                DeleteSelected(False)
            Case "Add Symbols"
                sName = InputBox(TL("Symbols to add (separated by commas or spaces):"), TL("Add Symbols"))
                ' "AAPL, MSFT" splits into "AAPL" and "MSFT"; empty pieces from double separators
                ' are dropped.
                If sName.Length <> 0 Then AddSymbols(sName.Split(New Char() {","c, " "c}, StringSplitOptions.RemoveEmptyEntries))
            Case "Remove Symbols"
                ' If nothing is selected, the array is empty, RemoveSymbols removes nothing and
                ' the list is still saved.
                Dim asSelected(lstSymbols.SelectedItems.Count - 1) As String
                lstSymbols.SelectedItems.CopyTo(asSelected, 0)
                RemoveSymbols(asSelected)
            Case "Import"
                Using oDialog As New OpenFileDialog With {.Filter = TL("Symbol files (*.txt)|*.txt|All files (*.*)|*.*")}
                    If oDialog.ShowDialog(Me) = DialogResult.OK Then ImportSymbols(oDialog.FileName)
                End Using
            Case "Export"
                Using oDialog As New SaveFileDialog With {.Filter = TL("Symbol files (*.txt)|*.txt"), .DefaultExt = "txt"}
                    If oDialog.ShowDialog(Me) = DialogResult.OK Then ExportSymbols(oDialog.FileName)
                End Using
            Case "Start From"
                sName = InputBox(TL("Name of the list the scan starts from:"), TL("Start From"))
                If sName.Length <> 0 Then AddStartList(sName)
            Case "Add Rule"
                sName = InputBox(TL("Condition on the symbols' fields (for example [PE] < 20):"), TL("Add Rule"))
                If sName.Length <> 0 Then AddRule(sName)
            Case "Add Formula"
                sName = InputBox(TL("Technical formula each symbol must pass (for example Close > Open):"), TL("Add Formula"))
                If sName.Length <> 0 Then AddRule(sName, True)
            Case "Run Scan"
                RunScan()
        End Select
    End Sub

    ''' <summary>A new user folder of the name.</summary>
    Public Function NewFolder(ByVal sName As String) As CSymbolListFolder
        ' The folder is created, then renamed, and then selected by name. With duplicate names,
        ' the first folder or list of that name in the tree is selected.
        Dim oFolder As CSymbolListFolder = goSymbolListManager.AddFolder(Nothing)
        If oFolder IsNot Nothing Then goSymbolListManager.RenameFolder(oFolder, sName)
        Reload()
        SelectItem(sName)
        Return oFolder
    End Function

    ''' <summary>
    ''' A new list of the name in the selected folder: a My Symbols list (symbols of its own) in
    ''' the My Symbols folder, a scan (custom list) in a user folder.
    ''' </summary>
    Public Function NewList(ByVal sName As String) As CSymbolList
        Dim oFolder As CSymbolListFolder = SelectedFolder
        Dim oList As CSymbolList
        If oFolder Is Nothing Then Return Nothing
        ' The static folder is the My Symbols folder. Its new list gets the name directly and an
        ' empty symbol set, while a user folder's list is renamed through the manager.
        If oFolder.IsStaticFolder Then
            oList = goSymbolListManager.AddSymbolList(oFolder, enuListType.enuStaticSymbolList, "")
            If oList Is Nothing Then Return Nothing
            oList.ListName = sName
            oList.UpdateSymbols(New tSymbol() {}, 0)
        ElseIf oFolder.IsUserFolder Then
            oList = goSymbolListManager.AddSymbolList(oFolder, enuListType.enuCustomList, "")
            If oList Is Nothing Then Return Nothing
            goSymbolListManager.RenameList(oList, sName)
        Else
            modGeneral.NSMsgBox(TL("Lists can be added to My Symbols and to your own folders only."), MsgBoxStyle.Information, TL("New List"))
            Return Nothing
        End If
        Reload()
        SelectItem(sName)
        Return oList
    End Function

    ''' <summary>A new custom group (its symbol and name) in My Custom Groups.</summary>
    Public Function NewGroup(ByVal sSymbol As String, ByVal sName As String) As CSymbolList
        ' Both the symbol and the name must be unused.
        If goGroupsManager.GroupExists(sSymbol) OrElse goGroupsManager.GroupNameExists(sName) Then
            modGeneral.NSMsgBox(TL("The custom group '%1' already exists.", sName), MsgBoxStyle.Exclamation, TL("New Custom Group"))
            Return Nothing
        End If
        goGroupsManager.AddGroup(sSymbol, sName)
        ' The group file is saved before the manager reloads the custom groups. The new list is
        ' then looked up by its symbol, since a custom group's list ID is the key into
        ' goGroupsManager.Groups.
        goGroupsManager.Save()
        goSymbolListManager.LoadCustomGroups(Nothing)
        Reload()
        Dim oList As CSymbolList = goSymbolListManager.FindListByID(Nothing, sSymbol)
        If oList IsNot Nothing Then SelectItem(oList.ListName)
        Return oList
    End Function

    Public Function RenameSelected(ByVal sName As String) As Boolean
        Dim bDone As Boolean
        ' A list is checked first because SelectedFolder is also set when a list is selected. With
        ' neither selected, the result is False and the tree is still reloaded.
        If SelectedList IsNot Nothing Then
            bDone = goSymbolListManager.RenameList(SelectedList, sName)
        ElseIf SelectedFolder IsNot Nothing Then
            bDone = goSymbolListManager.RenameFolder(SelectedFolder, sName)
        End If
        Reload()
        Return bDone
    End Function

    ''' <summary>Deletes the selected list or folder (asking first unless bSilent).</summary>
    Public Function DeleteSelected(ByVal bSilent As Boolean) As Boolean
        ' A list is checked first, because a selected list would also yield its folder here and
        ' the folder would be deleted instead.
        Dim bDone As Boolean
        If SelectedList IsNot Nothing Then
            bDone = goSymbolListManager.DeleteList(SelectedList, bSilent)
        ElseIf SelectedFolder IsNot Nothing Then
            bDone = goSymbolListManager.DeleteFolder(SelectedFolder, bSilent)
        End If
        Reload()
        Return bDone
    End Function

    ''' <summary>
    ''' Adds symbols to the selected My Symbols list or custom group. A symbol the symbols database
    ''' knows takes its exchange and type from it; "exchange:symbol" and "country:exchange:symbol"
    ''' give them.
    ''' </summary>
    Public Function AddSymbols(ByVal asSymbols() As String) As Boolean
        Dim oList As CSymbolList = SelectedList
        ' Only My Symbols lists and custom groups hold their own symbols. Scans get theirs from
        ' their rules.
        If oList Is Nothing OrElse Not (oList.IsStatic OrElse oList.IsCustomGroup) Then
            modGeneral.NSMsgBox(TL("Select a My Symbols list or a custom group to add symbols to."), MsgBoxStyle.Information, TL("Add Symbols"))
            Return False
        End If
        ' The current symbols are read and the new ones merged in, and then the whole set is
        ' rewritten.
        Dim colSymbols As List(Of tSymbol) = GetListSymbols(oList)
        For Each sText As String In asSymbols
            ' Each entry is uppercased and parsed, with the list's name given as the symbol's
            ' sub-group.
            Dim tNew As tSymbol = ParseSymbol(sText.Trim.ToUpperInvariant(), oList.ListName)
            ' Duplicates are judged by symbol text alone, ignoring case, exchange and country.
            ' "NYSE:IBM" is skipped if IBM is already listed.
            If Not colSymbols.Exists(Function(t) String.Compare(t.sSymbol, tNew.sSymbol, True) = 0) Then colSymbols.Add(tNew)
        Next
        SaveSymbols(oList, colSymbols)
        Return True
    End Function

    Public Function RemoveSymbols(ByVal asSymbols() As String) As Boolean
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing OrElse Not (oList.IsStatic OrElse oList.IsCustomGroup) Then Return False
        Dim colSymbols As List(Of tSymbol) = GetListSymbols(oList)
        ' Every entry whose symbol matches, ignoring case, is removed, whatever its exchange or
        ' country.
        colSymbols.RemoveAll(Function(t) asSymbols.Contains(t.sSymbol, StringComparer.OrdinalIgnoreCase))
        SaveSymbols(oList, colSymbols)
        Return True
    End Function

    ''' <summary>Adds the symbols of a text file (a custom group's format) to the selected list.</summary>
    Public Function ImportSymbols(ByVal sFile As String) As Boolean
        ' The file is read as a custom group, so import takes the same format that ExportSymbols
        ' writes.
        Dim oGroup As New CCustomGroup
        Dim aoSymbols() As CNSSymbol = Nothing
        oGroup.Initialize(sFile)
        oGroup.Load()
        Dim n As Integer = oGroup.GetSymbols(aoSymbols)
        Dim asSymbols(n - 1) As String
        For i As Integer = 0 To n - 1
            ' Symbols go back to text so AddSymbols parses them and removes duplicates, as it does
            ' for typed symbols.
            asSymbols(i) = CCustomGroup.SymbolToString(aoSymbols(i))
        Next
        ' AddSymbols shows its message and returns False when no My Symbols list or custom group
        ' is selected.
        Return AddSymbols(asSymbols)
    End Function

    ''' <summary>Writes the selected list's symbols to a text file, one "country:exchange:symbol" a line.</summary>
    Public Function ExportSymbols(ByVal sFile As String) As Boolean
        Dim oList As CSymbolList = SelectedList
        If oList Is Nothing Then Return False
        Dim oGroup As New CCustomGroup
        oGroup.Initialize(sFile)
        ' Any list type can be exported, scans included.
        For Each t As tSymbol In GetListSymbols(oList)
            oGroup.AddSymbol(New CNSSymbol(t.sSymbol, t.sCountry, t.sExchange, t.nSymbolType))
        Next
        oGroup.Save()
        Return True
    End Function

    Private Shared Function ParseSymbol(ByVal sText As String, ByVal sSubGroup As String) As tSymbol
        ' "US:NYSE:IBM" gives symbol IBM, exchange NYSE and country US. "NYSE:IBM" gives the
        ' default country, and "IBM" gives an empty exchange. With four parts, the first, third
        ' and last are used.
        Dim asPart() As String = sText.Split(":"c)
        Dim t As tSymbol
        t.sSymbol = asPart(asPart.Length - 1)
        t.sExchange = If(asPart.Length >= 2, asPart(asPart.Length - 2), "")
        t.sCountry = If(asPart.Length >= 3, asPart(0), CCustomGroupManager.msDefCountry)
        t.nSymbolType = CNSSymbol.TypeFromSymbol(t.sSymbol)
        t.sSubGroup = sSubGroup
        Dim tInfo As TypeHistoryInfo
        ' The symbols database is consulted only when no exchange was given. It then supplies both
        ' the exchange and the type, replacing the type guessed from the symbol text.
        If t.sExchange.Length = 0 AndAlso goDBCD IsNot Nothing AndAlso goDBCD.GetSymbolInfo(t.sCountry, t.sSymbol, tInfo) Then
            t.sExchange = tInfo.tSymbol.sExchange
            t.nSymbolType = tInfo.tSymbol.nType
        End If
        Return t
    End Function

    Private Sub SaveSymbols(ByVal oList As CSymbolList, ByVal colSymbols As List(Of tSymbol))
        ' A custom group is unloaded, refilled from the full set and saved, and the list's Count
        ' is updated so the tree shows the new total.
        If oList.IsCustomGroup Then
            Dim oGroup As CCustomGroup = goGroupsManager.Groups(oList.ListID)
            oGroup.Unload()
            For Each t As tSymbol In colSymbols
                oGroup.AddSymbol(New CNSSymbol(t.sSymbol, t.sCountry, t.sExchange, t.nSymbolType))
            Next
            oGroup.Save()
            oList.Count = oGroup.Count
        Else
            Dim atSymbols() As tSymbol = colSymbols.ToArray()
            For i As Integer = 0 To atSymbols.Length - 1
                ' Entries without a sub-group get the list's name, as ParseSymbol gives new ones.
                If String.IsNullOrEmpty(atSymbols(i).sSubGroup) Then atSymbols(i).sSubGroup = oList.ListName
            Next
            oList.UpdateSymbols(atSymbols, atSymbols.Length)
        End If
        Reload()
    End Sub

    ''' <summary>
    ''' Adds a rule to the selected scan: a condition on the symbols' fields (SQL), or with
    ''' bTechnical a technical formula (script) run on each symbol's bars.
    ''' </summary>
    Public Function AddRule(ByVal sCondition As String, Optional ByVal bTechnical As Boolean = False) As CCriteriaRule
        Dim oList As CSymbolList = SelectedList
        ' Only user lists, which are scans, take rules.
        If oList Is Nothing OrElse Not oList.IsUserList Then
            modGeneral.NSMsgBox(TL("Select one of your scans to add a rule to."), MsgBoxStyle.Information, TL("Add Rule"))
            Return Nothing
        End If
        Dim oRule As CCriteriaRule = goSymbolListManager.AddBlankRule(oList)
        ' The rule type follows bTechnical. A field condition is also stored as the rule's SQL
        ' text.
        goSymbolListManager.UpdateRule_Text(oRule, If(bTechnical, enuCriteriaRuleType.enuTechnicalFormula, enuCriteriaRuleType.enuFundamentalFormula), sCondition)
        If Not bTechnical Then oRule.SQLText = sCondition
        ' The scan's script is updated after each rule is added.
        goSymbolListManager.UpdateOmniScript(oList)
        Return oRule
    End Function

    ''' <summary>Makes the list of the name one the selected scan starts from.</summary>
    Public Function AddStartList(ByVal sListName As String) As Boolean
        Dim oList As CSymbolList = SelectedList
        Dim oStart As CSymbolList = goSymbolListManager.FindListByName(sListName)
        ' False is returned unless a scan is selected and a list of the given name is found.
        If oList Is Nothing OrElse oStart Is Nothing OrElse Not oList.IsUserList Then Return False
        Return goSymbolListManager.AddStartList(oList, oStart)
    End Function

    ''' <summary>Runs the selected scan's rules over its start lists; the count shows in the tree.</summary>
    Public Function RunScan() As Boolean
        Dim oList As CSymbolList = SelectedList
        Dim sErrors As String = ""
        If oList Is Nothing Then Return False
        ' AnalyzeList fills sErrors. The message appears only on failure and only when there is
        ' error text, and the reload shows the scan's new count either way.
        Dim bDone As Boolean = goSymbolListManager.AnalyzeList(oList, True, sErrors)
        If Not bDone AndAlso sErrors.Length <> 0 Then modGeneral.NSMsgBox(sErrors, MsgBoxStyle.Exclamation, TL("Run Scan"))
        Reload()
        Return bDone
    End Function

#End Region

End Class
