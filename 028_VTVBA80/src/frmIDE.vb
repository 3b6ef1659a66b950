''' <summary>
''' The script editor: the scripts under AppPath\VBA on the left (folder by folder), the selected
''' script in the editor, and the Build, Runtime and Debug messages below. Saving a script builds
''' its project (Compile event, handled by CIDE); Delete removes it (Delete event). Without the Pro
''' licence the scripts can be read but not changed, built or deleted.
''' </summary>
Public Class frmIDE
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each value is the index of a tab in tabMessages, because the constructor adds the pages in
    ''' the order Build, Runtime, Debug; SwitchToTab assigns the value straight to SelectedIndex, so
    ''' reordering either side breaks the match.
    ''' </summary>
    Public Enum enuSwitchToTab
        enuBuild = 0
        enuRuntime = 1
        enuDebug = 2
    End Enum

    ''' <summary>
    ''' Raised by the Build button with the script's own project and bForce False, and by Build All
    ''' with enuAllTemplates, an empty project and bForce True; the form builds nothing itself.
    ''' </summary>
    Public Event Compile(ByVal sender As Object, ByVal nCompileType As enuVBACompileProject, ByVal sProject As String, ByVal bForce As Boolean)
    ''' <summary>
    ''' Raised by DeleteScript before the list is reread, so the handler must already have removed
    ''' the files when the event returns.
    ''' </summary>
    Public Event Delete(ByVal sFileFullPath As String)

    Friend WithEvents tvwScripts As System.Windows.Forms.TreeView
    Friend WithEvents txtEditor As Editor.TextEditorControl
    Friend WithEvents tabMessages As System.Windows.Forms.TabControl
    Friend WithEvents txtBuild As System.Windows.Forms.TextBox
    Friend WithEvents txtRuntime As System.Windows.Forms.TextBox
    Friend WithEvents txtDebug As System.Windows.Forms.TextBox
    Friend WithEvents tlbMain As System.Windows.Forms.ToolStrip
    Friend WithEvents cmdNew As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdSave As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdCompile As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdCompileAll As System.Windows.Forms.ToolStripButton
    Friend WithEvents cmdDelete As System.Windows.Forms.ToolStripButton

    ''' <summary>
    ''' Set by Initialize and again by SetFiles; cmdNew and DeleteScript pass it back into SetFiles
    ''' when they relist the scripts.
    ''' </summary>
    Private mbAuthorizedPro As Boolean
    ''' <summary>The script shown in the editor ("" for none).</summary>
    Private msCurrentFile As String = ""

    ''' <summary>
    ''' The whole layout is built here in code: a narrow script tree on the left, and on the right a
    ''' horizontal split with the editor above the message tabs.
    ''' </summary>
    Public Sub New()
        Dim splMain As New System.Windows.Forms.SplitContainer
        Dim splEditor As New System.Windows.Forms.SplitContainer

        tvwScripts = New System.Windows.Forms.TreeView
        txtEditor = New Editor.TextEditorControl
        tabMessages = New System.Windows.Forms.TabControl
        ' The three message boxes share one set of settings: read-only, multi-line, unwrapped and
        ' filling their tab.
        txtBuild = NewMessageBox()
        txtRuntime = NewMessageBox()
        txtDebug = NewMessageBox()
        tlbMain = New System.Windows.Forms.ToolStrip
        cmdNew = New System.Windows.Forms.ToolStripButton(TL("New"))
        cmdSave = New System.Windows.Forms.ToolStripButton(TL("Save"))
        cmdCompile = New System.Windows.Forms.ToolStripButton(TL("Build"))
        cmdCompileAll = New System.Windows.Forms.ToolStripButton(TL("Build All"))
        cmdDelete = New System.Windows.Forms.ToolStripButton(TL("Delete"))

        SuspendLayout()
        Text = TL("OmniLanguage")
        Name = "frmIDE"
        Size = New System.Drawing.Size(900, 650)
        StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen

        tlbMain.Items.AddRange(New System.Windows.Forms.ToolStripItem() {cmdNew, cmdSave, cmdCompile, cmdCompileAll, cmdDelete})

        tvwScripts.Dock = System.Windows.Forms.DockStyle.Fill
        ' Keeps the open script highlighted in the tree while focus is in the editor.
        tvwScripts.HideSelection = False
        txtEditor.Dock = System.Windows.Forms.DockStyle.Fill
        txtEditor.Font = New System.Drawing.Font(System.Drawing.FontFamily.GenericMonospace, 10)
        txtEditor.AcceptsTab = True
        txtEditor.WordWrap = False

        ' Pairs each tab title with its text box; the order of this array fixes the tab indexes
        ' that enuSwitchToTab relies on.
        For Each oPage As KeyValuePair(Of String, System.Windows.Forms.TextBox) In New KeyValuePair(Of String, System.Windows.Forms.TextBox)() { _
                New KeyValuePair(Of String, System.Windows.Forms.TextBox)(TL("Build"), txtBuild), _
                New KeyValuePair(Of String, System.Windows.Forms.TextBox)(TL("Runtime"), txtRuntime), _
                New KeyValuePair(Of String, System.Windows.Forms.TextBox)(TL("Debug"), txtDebug)}
            Dim oTab As New System.Windows.Forms.TabPage(oPage.Key)
            oTab.Controls.Add(oPage.Value)
            tabMessages.TabPages.Add(oTab)
        Next
        tabMessages.Dock = System.Windows.Forms.DockStyle.Fill

        splEditor.Orientation = System.Windows.Forms.Orientation.Horizontal
        splEditor.Dock = System.Windows.Forms.DockStyle.Fill
        splEditor.Panel1.Controls.Add(txtEditor)
        splEditor.Panel2.Controls.Add(tabMessages)

        splMain.Dock = System.Windows.Forms.DockStyle.Fill
        splMain.Panel1.Controls.Add(tvwScripts)
        splMain.Panel2.Controls.Add(splEditor)

        Controls.Add(splMain)
        ' The toolbar is added last, so WinForms docks it first and the Fill splitter takes only
        ' the space below it.
        Controls.Add(tlbMain)
        ResumeLayout(False)
        PerformLayout()
        ' The split sizes once the form has its size: the list narrow, the editor above the messages.
        splMain.SplitterDistance = 220
        splEditor.SplitterDistance = 420
    End Sub

    Private Shared Function NewMessageBox() As System.Windows.Forms.TextBox
        Dim txtBox As New System.Windows.Forms.TextBox
        txtBox.Multiline = True
        txtBox.ReadOnly = True
        txtBox.ScrollBars = System.Windows.Forms.ScrollBars.Both
        txtBox.WordWrap = False
        txtBox.Dock = System.Windows.Forms.DockStyle.Fill
        Return txtBox
    End Function

    ''' <summary>
    ''' Readies the form for showing: the licence decides whether scripts can be changed.
    ''' </summary>
    Public Sub Initialize(ByVal bAuthorizedPro As Boolean)
        ' The licence flag turns every changing button on or off together and makes the editor
        ' read-only without it, so scripts can still be opened and read.
        mbAuthorizedPro = bAuthorizedPro
        cmdNew.Enabled = bAuthorizedPro
        cmdSave.Enabled = bAuthorizedPro
        cmdCompile.Enabled = bAuthorizedPro
        cmdCompileAll.Enabled = bAuthorizedPro
        cmdDelete.Enabled = bAuthorizedPro
        txtEditor.ReadOnly = Not bAuthorizedPro
        ' Appended rather than replaced, so any earlier build text stays above the notice.
        If Not bAuthorizedPro Then ShowBuildMessage(TL("The Pro licence is needed to change and build scripts.") & vbCrLf, True)
    End Sub

    ''' <summary>
    ''' Lists the scripts, each under its folder (relative to AppPath\VBA).
    ''' </summary>
    Public Sub SetFiles(ByVal asFiles() As String, ByVal bAuthorizedPro As Boolean)
        ' The root whose path is cut off each script's folder to give the folder node's name and
        ' key.
        Dim sRoot As String = AppPath() & CIDE.VBA_DIRECTORY
        mbAuthorizedPro = bAuthorizedPro
        tvwScripts.BeginUpdate()
        tvwScripts.Nodes.Clear()
        For Each sFile As String In asFiles
            ' Slashes are normalised to backslashes on both sides, so a path with either separator
            ' matches the root. Replace keeps the length, so cutting by sRoot.Length stays right;
            ' for example AppPath\VBA\Stops\X.txt gives the folder "Stops".
            Dim sFolder As String = IO.Path.GetDirectoryName(sFile).Replace("/"c, "\"c)
            If sFolder.StartsWith(sRoot.Replace("/"c, "\"c), StringComparison.OrdinalIgnoreCase) Then sFolder = sFolder.Substring(sRoot.Length)
            sFolder = sFolder.TrimStart("\"c)
            Dim oFolder As System.Windows.Forms.TreeNode
            ' Folder nodes are keyed by their relative folder, so scripts of the same folder share
            ' one node; a folder node exists only once a file has been added to it.
            If tvwScripts.Nodes.ContainsKey(sFolder) Then
                oFolder = tvwScripts.Nodes(sFolder)
            Else
                oFolder = tvwScripts.Nodes.Add(sFolder, sFolder)
            End If
            ' The full path is both the node's key and its Tag; the Files property and the
            ' AfterSelect handler read it back from the Tag, while the node text shows only the
            ' bare name.
            Dim oNode As System.Windows.Forms.TreeNode = oFolder.Nodes.Add(sFile, IO.Path.GetFileNameWithoutExtension(sFile))
            oNode.Tag = sFile
        Next
        tvwScripts.ExpandAll()
        tvwScripts.EndUpdate()
        ' When the shown script was deleted or moved, the editor is cleared before the
        ' first-script rule below is applied.
        If msCurrentFile.Length > 0 AndAlso Not IO.File.Exists(msCurrentFile) Then OpenScript("")
        ' The IDE opens on a script: the first one listed when none is shown yet.
        If msCurrentFile.Length = 0 AndAlso tvwScripts.Nodes.Count > 0 Then
            ' Nodes(0).Nodes(0) always exists here, since every folder node gets a script in the
            ' same pass that creates it.
            tvwScripts.SelectedNode = tvwScripts.Nodes(0).Nodes(0)
            OpenScript(CStr(tvwScripts.Nodes(0).Nodes(0).Tag))
        End If
    End Sub

    ''' <summary>The scripts listed, by full path.</summary>
    Public ReadOnly Property Files() As String()
        Get
            ' Flattens the tree, folder by folder, in the order the nodes were added.
            Return tvwScripts.Nodes.Cast(Of System.Windows.Forms.TreeNode).SelectMany(Function(oFolder) oFolder.Nodes.Cast(Of System.Windows.Forms.TreeNode)).Select(Function(oNode) CStr(oNode.Tag)).ToArray
        End Get
    End Property

    Public Function GetEditor() As Editor.TextEditorControl
        Return txtEditor
    End Function

    ''' <summary>Shows sPath in the editor ("" clears it).</summary>
    Public Sub OpenScript(ByVal sPath As String)
        ' The current file is set before loading, so Save and Build act on this path even when
        ' sPath is "".
        msCurrentFile = sPath
        If sPath.Length = 0 Then
            txtEditor.Text = ""
            Text = TL("OmniLanguage")
        Else
            ' Replaces the editor text outright; unsaved edits to the previous script are lost.
            txtEditor.Text = CFile.Load(sPath)
            Text = TL("OmniLanguage") & " - " & IO.Path.GetFileNameWithoutExtension(sPath)
        End If
    End Sub

    Public ReadOnly Property CurrentFile() As String
        Get
            Return msCurrentFile
        End Get
    End Property

    Public Sub SwitchToTab(ByVal nTab As enuSwitchToTab)
        ' Goes through RunOnUI, so a build running on another thread can switch the tab.
        RunOnUI(Sub() tabMessages.SelectedIndex = nTab)
    End Sub

    Public Sub ShowBuildMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        ShowMessage(txtBuild, sMessage, bAppend)
    End Sub

    Public Sub ShowRuntimeMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        ShowMessage(txtRuntime, sMessage, bAppend)
    End Sub

    Public Sub ShowDebugMessage(ByVal sMessage As String, ByVal bAppend As Boolean)
        ShowMessage(txtDebug, sMessage, bAppend)
    End Sub

    Public ReadOnly Property BuildMessages() As String
        Get
            Return txtBuild.Text
        End Get
    End Property

    ''' <summary>
    ''' bAppend False replaces the box's text, so a fresh build can start its log anew; True adds to
    ''' the end.
    ''' </summary>
    Private Sub ShowMessage(ByVal txtBox As System.Windows.Forms.TextBox, ByVal sMessage As String, ByVal bAppend As Boolean)
        RunOnUI(Sub()
                    If bAppend Then
                        ' A build that failed before it had a message hands Nothing: no text.
                        txtBox.AppendText(If(sMessage, ""))
                    Else
                        txtBox.Text = sMessage
                    End If
                End Sub)
    End Sub

    ''' <summary>Builds run on the thread that asks for them; the form's own thread shows their messages.</summary>
    Private Sub RunOnUI(ByVal oWork As Action)
        ' Before the form has a handle there is nothing to invoke on, so the work runs on the
        ' caller's thread. BeginInvoke does not wait, so the calling build carries on while the
        ' messages are shown in the order they were queued.
        If IsHandleCreated AndAlso InvokeRequired Then
            BeginInvoke(oWork)
        Else
            oWork()
        End If
    End Sub

    ''' <summary>
    ''' The project a script belongs to, as CIDE builds it: the global scripts (indicators, systems,
    ''' stops...), a custom project (its folder), or a strategy, list, color chart, trade plan, setup
    ''' or trade scope project.
    ''' </summary>
    Friend Shared Sub GetCompileProject(ByVal sPath As String, ByRef nCompileType As enuVBACompileProject, ByRef sProject As String)
        ' Cuts AppPath\VBA off the script's folder and splits the rest; for example
        ' Setups\Proj\Rule.txt gives asFolders {"Setups", "Proj"} and sProject "Proj".
        Dim sRelative As String = IO.Path.GetDirectoryName(sPath).Substring((AppPath() & CIDE.VBA_DIRECTORY).Length).TrimStart("\"c, "/"c)
        Dim asFolders() As String = sRelative.Split("\"c, "/"c)
        ' A script lying directly in the first folder has no second level, so sProject is "".
        sProject = If(asFolders.Length > 1, asFolders(1), "")
        ' The first folder, prefixed with "\" and lowercased, is compared with the lowercased CIDE
        ' folder names, so the case of the folder on disk does not matter.
        Select Case "\" & asFolders(0).ToLowerInvariant
            Case CIDE.VBA_STRATEGIES.ToLowerInvariant
                nCompileType = enuVBACompileProject.enuStrategyTemplate
            Case CIDE.VBA_LISTS.ToLowerInvariant
                nCompileType = enuVBACompileProject.enuListTemplate
            Case CIDE.VBA_COLORCHARTS.ToLowerInvariant
                nCompileType = enuVBACompileProject.enuColorChartsTempl
            Case CIDE.VBA_TRADEPLANS.ToLowerInvariant
                nCompileType = enuVBACompileProject.TradePlansTemplates
            Case CIDE.VBA_SETUPS.ToLowerInvariant
                nCompileType = enuVBACompileProject.SetupsTemplates
            Case CIDE.VBA_TRADESCOPES.ToLowerInvariant
                nCompileType = enuVBACompileProject.TradeScopesTemplates
            Case Else
                ' Any other folder is either a global one or a custom project, whose name is that
                ' first folder itself.
                If CIDE.IsGlobalDirectory(IO.Path.GetDirectoryName(sPath)) Then
                    nCompileType = enuVBACompileProject.enuGlobalAndOmniPilot
                Else
                    nCompileType = enuVBACompileProject.enuCustomProject
                    sProject = asFolders(0)
                End If
        End Select
    End Sub

    Private Sub tvwScripts_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvwScripts.AfterSelect
        ' Folder nodes have no Tag, so selecting one leaves the open script in place.
        If e.Node.Tag IsNot Nothing Then OpenScript(CStr(e.Node.Tag))
    End Sub

    ''' <summary>Saves the script in the editor and builds its project.</summary>
    Private Sub cmdSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdSave.Click
        If msCurrentFile.Length = 0 Then Exit Sub
        ' The file is written before the build event is raised, so the project is compiled from
        ' the saved text.
        CFile.Save(msCurrentFile, txtEditor.Text)
        cmdCompile_Click(sender, e)
    End Sub

    Private Sub cmdCompile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCompile.Click
        Dim nCompileType As enuVBACompileProject
        Dim sProject As String = ""
        ' Without an open script there is no project to build.
        If msCurrentFile.Length = 0 Then Exit Sub
        GetCompileProject(msCurrentFile, nCompileType, sProject)
        RaiseEvent Compile(Me, nCompileType, sProject, False)
    End Sub

    Private Sub cmdCompileAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCompileAll.Click
        ' Builds every project, forced, whichever script is open.
        RaiseEvent Compile(Me, enuVBACompileProject.enuAllTemplates, "", True)
    End Sub

    ''' <summary>
    ''' A new script in the folder of the selected one (Indicators when none is selected), begun with
    ''' the folder's directive.
    ''' </summary>
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        ' New scripts default to the Indicators folder but go beside the open script when there is
        ' one.
        Dim sFolder As String = AppPath() & CIDE.VBA_DIRECTORY & CIDE.GetScriptDirectory(enumVBAScriptType.enuIndicators, "")
        If msCurrentFile.Length > 0 Then sFolder = IO.Path.GetDirectoryName(msCurrentFile)
        Dim sName As String = InputBox(TL("Name of the new script:"), TL("New Script")).Trim
        ' An empty name (including a cancelled InputBox) or one CIDE.SafeVBAName rejects creates
        ' nothing.
        If sName.Length = 0 OrElse Not CIDE.SafeVBAName(sName) Then Exit Sub
        Dim sPath As String = IO.Path.Combine(sFolder, sName & CIDE.VBA_EXTENSION)
        If IO.File.Exists(sPath) Then
            MsgBox(TL("The script '%1' already exists.", sName), MsgBoxStyle.Exclamation)
            Exit Sub
        End If
        ' The type is asked for a placeholder path in the target folder, since the new file does
        ' not exist yet.
        Dim nType As enumVBAScriptType = CIDE.DetermineScriptType(IO.Path.Combine(sFolder, "_" & CIDE.VBA_EXTENSION))
        Dim sDirective As String = CIDE.GetScriptDirective(nType)
        ' The new script starts with its folder's directive line, when there is one, and a
        ' one-line body returning Close.
        CFile.Save(sPath, If(sDirective.Length > 0, sDirective & vbCrLf, "") & "Return Close" & vbCrLf)
        ' The tree is reread from disk so the new file appears before it is opened.
        SetFiles(CIDE.GetScriptFiles(enumVBAScriptType.enuAllScriptTypes), mbAuthorizedPro)
        OpenScript(sPath)
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If msCurrentFile.Length = 0 Then Exit Sub
        ' Nothing is deleted unless the user answers Yes.
        If MsgBox(TL("Delete the script '%1'?", IO.Path.GetFileNameWithoutExtension(msCurrentFile)), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub
        DeleteScript(msCurrentFile)
    End Sub

    ''' <summary>Removes the script (CIDE deletes its files) and takes it off the list.</summary>
    Public Sub DeleteScript(ByVal sPath As String)
        RaiseEvent Delete(sPath)
        ' After the handler has removed the files, relisting finds the shown script gone, so
        ' SetFiles clears the editor and opens the first script listed.
        SetFiles(CIDE.GetScriptFiles(enumVBAScriptType.enuAllScriptTypes), mbAuthorizedPro)
    End Sub

    ''' <summary>Closing only hides the IDE: CIDE keeps it for the session.</summary>
    Private Sub frmIDE_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user is turned into hiding; any other close reason lets the form
        ' close for real.
        If e.CloseReason = System.Windows.Forms.CloseReason.UserClosing Then
            e.Cancel = True
            Hide()
        End If
    End Sub

End Class
