' A user control that lists the strategy files in the application's Strategies folder in a grid
' with an Enabled flag and a timeframe, and keeps that list in step with a CStrategyManager.
' Initialize must run first because it stores the manager and profile that every other method
' reads. Button and grid handlers create, edit and delete strategies and reload the grid
' afterwards. Enable flags changed in the grid stay in the DataTable and mColStrategies until
' SaveSettings pushes them to the manager, loading and compiling newly enabled strategies and
' removing newly disabled ones. Dirty compares the table with the manager to tell whether that
' push is pending.
Imports ADODB

Imports VTBase80
Imports VTVotingEngine80
Imports VCheck.modLocalize
Imports VTBase80.modOTError
Imports VTVotingEngine80.CStrategyManager
Imports VTUtility80.modAppUtils

Friend Class ctlStrategySelector
    Inherits VTBase80.ctlBase
    
    Public Event SelectedStrategyChanged()
    ''' <summary>
    ''' LoadStrategies skips any file whose name without extension is longer than this, so a
    ''' 35-character strategy name never appears in the grid.
    ''' </summary>
    Public Const MAX_STRATEGY_LEN = 34
    
    ''' <summary>
    ''' Rows are addressed both by name and by position, with Item(0) as Enabled, Item(1) as
    ''' Strategy and Item(2) as Timeframe, so the column order set in New must not change.
    ''' </summary>
    Private moStrategyTable As DataTable
    Private moVote As CStrategyManager
    Private msProfilePath As String
    Private msProfileName As String
    ''' <summary>
    ''' mbDirty is raised by creating a strategy, deleting a loaded one or an edit that reports
    ''' changes, and is cleared by SaveSettings; mbSVDirty only accumulates the result of editing
    ''' the manager's own settings.
    ''' </summary>
    Private mbDirty As Boolean
    Private mbSVDirty As Boolean
    
    ''' <summary>
    ''' Maps strategy name to enabled flag in key order. LoadStrategies removes every name the
    ''' manager has loaded, so right after a load it holds only the disabled names until
    ''' SelectedStrategy adds entries back.
    ''' </summary>
    Private mColStrategies As SortedList(Of String, Boolean) = New SortedList(Of String, Boolean)
    
    Protected Overrides Sub TranslateForm()
        
        ' Command buttons 
        cmdDelete.Text = TL("&Delete")
        cmdStrategyVoting.Text = TL("&Strategy Voting")
        cmdNew.Text = TL("&New")
        cmdEdit.Text = TL("&Edit")
    End Sub
    
    Public Sub New()
        MyBase.New()
        
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
            moStrategyTable = New DataTable
            ' The captions are translated once here, while the column names stay fixed because
            ' Dirty and SaveSettings look columns up by name.
            moStrategyTable.Columns.Add("Enabled", Type.GetType("System.Boolean")).Caption = TL("Enabled")
            moStrategyTable.Columns.Add("Strategy", Type.GetType("System.String")).Caption = TL("Strategy")
            moStrategyTable.Columns.Add("Timeframe", Type.GetType("System.String")).Caption = TL("Timeframe")
            
            ' The grid columns are removed from the highest index down so that each removal leaves
            ' the next index unchanged.
            tdbStrategies.Columns.RemoveAt(5)
            tdbStrategies.Columns.RemoveAt(4)
            tdbStrategies.Columns.RemoveAt(3)

    End Sub
    
    ''' <summary>
    ''' The manager is stored before LoadStrategies runs, since loading asks it for the enabled
    ''' strategies and their timeframes.
    ''' </summary>
    Friend Sub Initialize(ByVal sProfilePath As String, ByVal sProfileName As String, ByVal oVote As CStrategyManager)
        moVote = oVote
        msProfilePath = sProfilePath
        msProfileName = sProfileName
        LoadStrategies(sProfilePath)
        Translate()
    End Sub
    
    Friend Overloads Sub Translate()
        
            cmdDelete.Text = TL("&Delete")
            cmdStrategyVoting.Text = TL("&Strategy Voting")
            cmdNew.Text = TL("&New")
            cmdEdit.Text = TL("&Edit")

    End Sub
    
    Private Sub cmdStrategyVoting_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStrategyVoting.Click
        
            Dim sMatch As String = String.Empty
            
            Try
                ' An empty name makes EditStrategy open the manager's own settings instead of a
                ' single strategy.
                EditStrategy("")
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdNew.Click
        
            Dim sMatch As String = String.Empty

            Try
                Dim sStrategy As String
                Dim sNewName As String = ""
                Dim sNewPath As String = ""
                Dim oStrategyMain As CStrategyMain
                Dim frmStrategy As frmStrategyNew

                frmStrategy = New frmStrategyNew


                ' A cancelled dialog returns False and leaves the folder, the manager and the grid
                ' untouched.
                If (Not frmStrategy.GetNewStrategy(sNewPath, sNewName)) Then
                    Exit Sub
                End If
                ' Any loaded strategy with the new name is dropped first, because the copy below
                ' overwrites its file.
                moVote.DeleteStrategy(sNewName)
                sStrategy = AppPath() & "\Strategies\" & sNewName & ".ots"
                FileCopy(sNewPath, sStrategy)

                ' Stored results under the new name in this profile's results file are cleared so
                ' they do not carry over to the replacement strategy.
                If (System.IO.File.Exists(AppPath() & "\Results\" & msProfileName & ".otd")) Then
                    moVote.DeleteStrategyResults((AppPath() & "\Results\" & msProfileName & ".otd"), sNewName)
                End If
                oStrategyMain = moVote.AddStrategy(sStrategy)
                moVote.EnableStrategy(sNewName)
                ' SaveSettings also commits any pending enable changes from the grid before the
                ' new strategy is initialised.
                SaveSettings()
                moVote.InitStrategy(oStrategyMain, sStrategy)

                ' The grid is reloaded so the new strategy is listed as enabled before its editor
                ' opens; after editing it is reloaded again and the new row is reselected.
                LoadStrategies(msProfilePath)

                mbDirty = True
                EditStrategy(sNewName)

                LoadStrategies(msProfilePath)
                SelectStrategy(sNewName)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdEdit.Click
        
            Dim sMatch As String = String.Empty

            Try
                EditSelectedStrategy()
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub tdbStrategies_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tdbStrategies.DoubleClick
        
            Dim sMatch As String = String.Empty

            Try
                EditSelectedStrategy()
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDelete.Click
        
            Dim sMatch As String = String.Empty

            Try
                Dim nResp As MsgBoxResult
                Dim sStrategy As String
                
                ' SelectedStrategy also copies the row's Enabled flag into mColStrategies, and
                ' SaveSettings then applies pending changes so the manager matches the grid before
                ' deleting.
                sStrategy = SelectedStrategy()
                
                SaveSettings()
                If sStrategy <> "" Then
                    nResp = MsgBox(TL("Do you really want to delete the '%1' strategy?", sStrategy), MsgBoxStyle.YesNo + MsgBoxStyle.Question, TL("Delete strategy"))
                    If nResp = MsgBoxResult.Yes Then
                        
                        ' Only deleting a strategy the manager had loaded changes the running
                        ' setup, so only that case marks the control dirty.
                        If moVote.StrategyLoaded(sStrategy) Then
                            mbDirty = True
                        End If
                        
                        moVote.DeleteStrategy(sStrategy)
                        LoadStrategies(msProfilePath)
                    End If
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub tdbStrategies_AfterSort(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FilterEventArgs) Handles tdbStrategies.AfterSort
        
            Dim sMatch As String = String.Empty

            Try
                ' Sorting reorders the rows, so the selection is reset to the first row.
                SelectRow(0)
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub tdbStrategies_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbStrategies.MouseDown
        
            Dim sMatch As String = String.Empty

            Try
                ' RowContaining gives -1 when the pointer is not over a row, and such clicks leave
                ' the selection alone.
                If tdbStrategies.RowContaining(e.Y) > -1 Then
                    SelectRow((tdbStrategies.RowContaining(e.Y)))
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub tdbStrategies_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles tdbStrategies.MouseUp
        
            Dim sMatch As String = String.Empty

            Try
                If tdbStrategies.RowContaining(e.Y) > -1 Then
                    SelectRow((tdbStrategies.RowContaining(e.Y)))
                    ' Listeners are notified on mouse up only, after the row under the pointer is
                    ' selected.
                    RaiseEvent SelectedStrategyChanged()
                End If
            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatch)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace + ControlChars.NewLine + ControlChars.NewLine + "NATIVE EXCEPTION INFO/STACK:" + ControlChars.NewLine + sMatch, True)
            End Try
    End Sub
    
    Private Sub LoadStrategies(ByVal sProfilePath As String)
        Dim sFile As String
        Dim oDR As DataRow
        Dim i As Integer
        Dim sStrategy As String
        
        ' Everything in the strategies folder is first collected as disabled
        ' and the table is cleared. The enabled strategies are then added from
        ' the strategy manager, followed by the remaining disabled ones
        sFile = Dir((AppPath() & "\Strategies\*.ots"))
        moStrategyTable.Rows.Clear()
        mColStrategies.Clear()
        Do While Len(sFile) > 0
            ' The extension is checked again ignoring case, so only names ending exactly in .ots
            ' are kept.
            If StrComp(System.IO.Path.GetExtension(sFile), ".ots", CompareMethod.Text) = 0 Then
                sStrategy = System.IO.Path.GetFileNameWithoutExtension(sFile)
                If Len(sStrategy) <= MAX_STRATEGY_LEN Then
                    mColStrategies.Add(sStrategy, False)
                End If
            End If
            sFile = Dir()
        Loop
        
        ' Add the enabled ones in the correct order
        For i = 0 To moVote.NumStrategies() - 1
            oDR = moStrategyTable.NewRow
            oDR.Item(0) = True
            oDR.Item(1) = moVote.Strategy(i)
            oDR.Item(2) = moVote.GetTimeFrameDescription(moVote.Strategy(i))
            moStrategyTable.Rows.Add(oDR)
            ' Removing a name that is not in the list, such as one longer than MAX_STRATEGY_LEN,
            ' returns False and changes nothing.
            mColStrategies.Remove(moVote.Strategy(i))
        Next i
        
        For i = 0 To mColStrategies.Count - 1
            oDR = moStrategyTable.NewRow
            oDR.Item(0) = False
            oDR.Item(1) = mColStrategies.Keys(i)
            oDR.Item(2) = moVote.GetTimeFrameDescription(mColStrategies.Keys(i))
            moStrategyTable.Rows.Add(oDR)
        Next i
        
        ' Rebinding makes the grid show the rebuilt table, and the first row is selected when
        ' there is one.
        tdbStrategies.SetDataBinding(moStrategyTable, "", True)
        If moStrategyTable.Rows.Count > 0 Then
            SelectRow(0)
        End If
        
        ' The checkbox shows the inverse of the manager's analysis flag.
        chkDisableAnalysis.Checked = Not moVote.IsAnalysisEnabled
        
    End Sub
    
    Private Sub EditSelectedStrategy()
        Dim sStrategy As String
        sStrategy = SelectedStrategy()
        ' Settings are saved first so that whether the manager has the strategy loaded, which
        ' picks the branch in EditStrategy, matches the grid.
        SaveSettings()
        If sStrategy <> "" Then
            EditStrategy(sStrategy)
        End If
    End Sub
    
    Private Sub EditStrategy(ByVal sStrategy As String)
        
        Dim oStrategyMain As CStrategyBlockBase
        Dim sPath As String
        Dim bEditSettings As Boolean
        
        If sStrategy = "" Then
            oStrategyMain = moVote
            sPath = ""
            ' Changes to the manager's own settings are tracked separately in mbSVDirty and need
            ' no grid reload.
            mbSVDirty = mbSVDirty Or oStrategyMain.EditSettings(msProfileName, sPath, Nothing)
        Else
            If moVote.StrategyLoaded(sStrategy) Then
                
                Dim sTimeFrameDescription As String
                oStrategyMain = moVote.Strategy(sStrategy)
                sPath = AppPath() & "\Strategies\" & sStrategy & ".ots"
                sTimeFrameDescription = moVote.GetTimeFrameDescription(sStrategy)
                bEditSettings = oStrategyMain.EditSettings(msProfileName, sPath, Nothing)
                moVote.SaveStrategyTimeFrames(oStrategyMain)
                
                ' A changed timeframe description means the timeframes changed, so running signal
                ' queries are stopped, the settings date is stamped and the edit counts as a
                ' change even if the editor reported none.
                If (sTimeFrameDescription <> moVote.GetTimeFrameDescription(sStrategy)) Then
                    moVote.KillSignalQueries()
                    moVote.StrategyManagerSettingsDate = Now
                    bEditSettings = True
                End If
            Else
                ' A strategy that is not loaded is edited through a temporary instance that is
                ' initialised from its file, saved and disposed again, so the manager's loaded set
                ' stays as it was.
                oStrategyMain = New CStrategyMain
                sPath = AppPath() & "\Strategies\" & sStrategy & ".ots"
                moVote.InitStrategy(oStrategyMain, sPath)
                bEditSettings = oStrategyMain.EditSettings(msProfileName, sPath, Nothing)
                moVote.SaveStrategyTimeFrames(oStrategyMain)
                DirectCast(oStrategyMain, CStrategyMain).Dispose()
            End If
        End If
        
        If sStrategy <> "" Then
            ' Reloading shows any new timeframe description, and the edited strategy is selected
            ' again.
            LoadStrategies(msProfilePath)
            SelectStrategy(sStrategy)
        End If
        
        mbDirty = mbDirty Or bEditSettings

    End Sub
    
    ''' <summary>
    ''' Only the grid and list flags change; the manager keeps its strategies loaded until
    ''' SaveSettings removes them.
    ''' </summary>
    Public Sub DisableAllStrategies()
        Dim strategy As String
        For i As Integer = 0 To moStrategyTable.Rows.Count - 1
            moStrategyTable.Rows(i).Item(0) = False
            strategy = CStr(moStrategyTable.Rows(i).Item(1))
            If mColStrategies.ContainsKey(strategy) Then
                mColStrategies(strategy) = False
            End If
            
        Next
    End Sub
    
    ''' <summary>
    ''' Every row with that name is updated, while the list entry changes only if the name is
    ''' already a key there.
    ''' </summary>
    Public Sub EnableStrategy(ByVal sStrategy As String, ByVal bEnable As Boolean)
        Dim strategy As String
        For i As Integer = 0 To moStrategyTable.Rows.Count - 1
            If (CStr(moStrategyTable.Rows(i).Item(1)) = sStrategy) Then
                moStrategyTable.Rows(i).Item(0) = bEnable
                strategy = CStr(moStrategyTable.Rows(i).Item(1))
                If mColStrategies.ContainsKey(strategy) Then
                    mColStrategies(strategy) = bEnable
                End If
            End If
        Next
        
    End Sub
    
    Public Sub RemoveStrategy(ByVal sStrategy As String)
        
        Dim i As Integer
        For i = 0 To moStrategyTable.Rows.Count - 1
            If CStr(moStrategyTable.Rows(i).Item(1)) = sStrategy Then
                moStrategyTable.Rows(i).Delete()
                Return ' Because after delete, the enumeration is not correct
                ' so we cannot check the rest
            End If
        Next i
    End Sub
    
    ''' <summary>
    ''' With several matching rows the last one ends up selected, and with no match the selection
    ''' stays as it was.
    ''' </summary>
    Private Sub SelectStrategy(ByVal sStrategy As String)
        For i As Integer = 0 To moStrategyTable.Rows.Count - 1
            If (CStr(moStrategyTable.Rows(i).Item(1)) = sStrategy) Then
                SelectRow(i)
            End If
        Next
    End Sub
    
    Public Overloads Function SelectedStrategy() As String
        Return SelectedStrategy(False)
    End Function
    
    Public Overloads Function SelectedStrategy(ByRef bEnabled As Boolean) As String
        Dim nStartRow As Integer
        ' The first selected row is used, or row 0 when nothing is selected.
        Dim soSelRowCol As C1.Win.C1TrueDBGrid.SelectedRowCollection = tdbStrategies.SelectedRows
        If soSelRowCol.Count = 0 Then
            nStartRow = 0
        Else
            nStartRow = soSelRowCol(0)
        End If
        
        Dim sStrategy As String = CStr(tdbStrategies(nStartRow, 1))
        
        bEnabled = CBool(tdbStrategies(nStartRow, 0))
        ' The grid's checkbox value is written back into mColStrategies, adding the name when it
        ' is missing, so later IsStrategyEnabled and GetStrategies calls see it.
        If mColStrategies.ContainsKey(sStrategy) Then
            mColStrategies(sStrategy) = CBool(tdbStrategies(nStartRow, 0))
        Else
            mColStrategies.Add(sStrategy, CBool(tdbStrategies(nStartRow, 0)))
        End If
        
        Return sStrategy
    End Function
    
    Friend ReadOnly Property Dirty() As Boolean
        Get
            ' Any row whose Enabled flag differs from the manager's loaded state also counts as a
            ' pending change.
            If mbDirty Or mbSVDirty Then Return True
            
            Dim bEnabled As Boolean
            Dim bIsLoaded As Boolean
            For i As Integer = 0 To moStrategyTable.Rows.Count - 1
                bIsLoaded = moVote.StrategyLoaded(CStr(moStrategyTable.Rows(i)("Strategy")))
                bEnabled = CBool(moStrategyTable.Rows(i)("Enabled"))
                If (bIsLoaded <> bEnabled) Then
                    Return True
                End If
            Next
            
            ' Equal values mean the checkbox disagrees with the manager: analysis enabled with the
            ' disable box ticked returns True.
            If (chkDisableAnalysis.Checked = moVote.IsAnalysisEnabled) Then
                Return True
            End If
            
            Return False
            
        End Get
    End Property
    
    Friend ReadOnly Property StrategyVotingDirty() As Boolean
        Get
            Return mbSVDirty
        End Get
    End Property
    
    Friend Sub SaveSettings()
        
        Dim bIsLoaded As Boolean
        Dim bEnabled As Boolean
        Dim oStrategyMain As CStrategyMain
        Dim sStr As String
        Dim sStratFile As String
        
        ' Dirty is checked before the loop because the changes below and the reset of mbDirty
        ' would hide it.
        If Dirty Then
            moVote.StrategyManagerSettingsDate = Now
        End If
        
        For i As Integer = 0 To moStrategyTable.Rows.Count - 1
            sStr = CStr(moStrategyTable.Rows(i)("Strategy"))
            sStratFile = AppPath() & "\Strategies\" & sStr & ".ots"
            bIsLoaded = moVote.StrategyLoaded(sStr)
            bEnabled = CBool(moStrategyTable.Rows(i)("Enabled"))
            ' An enabled row that is not loaded is added, enabled and compiled; a loaded row that
            ' is disabled is removed and its scripts are cleaned up; matching rows are left alone.
            If (Not bIsLoaded) And (bEnabled) Then
                oStrategyMain = moVote.AddStrategy(sStratFile)
                moVote.EnableStrategy(sStr)
                oStrategyMain.CompileStrategy(sStr)
            End If
            If (bIsLoaded) And Not (bEnabled) Then
                moVote.RemoveStrategy((sStratFile))
                moVote.CleanStrategyScripts(sStr)
            End If
        Next
        
        moVote.EnableAnalysis(Not chkDisableAnalysis.Checked)

        ' Only mbDirty is reset; mbSVDirty stays as it is.
        mbDirty = False
        
    End Sub
    
    Private Sub SelectRow(ByVal nIndex As Integer)
        ' Clearing first keeps exactly one row selected, and the bookmark moves the grid's current
        ' row to it.
        tdbStrategies.SelectedRows.Clear()
        tdbStrategies.SelectedRows.Add(nIndex)
        tdbStrategies.Bookmark = nIndex
    End Sub
    
    Public Function IsStrategyEnabled(ByVal sStrategy As String) As Boolean
        ' Names that are not keys return False, which includes strategies the manager has loaded
        ' unless SelectedStrategy has since added them.
        Return mColStrategies.ContainsKey(sStrategy) AndAlso mColStrategies(sStrategy)
    End Function
    
    Public Function GetStrategies() As SortedList(Of String, Boolean)
        ' The caller gets the control's own list object, so changes made through it show up here.
        Return mColStrategies
    End Function
    
    Public Function GetStrategyAtRow(ByVal nRow As Integer) As String
        ' Row numbers past the end give an empty string instead of an exception.
        If nRow >= moStrategyTable.Rows.Count Then Return ""
        Return CStr(moStrategyTable.Rows(nRow).Item("Strategy"))
    End Function
    
End Class
