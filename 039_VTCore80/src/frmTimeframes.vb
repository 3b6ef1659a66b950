' Dialog for editing the list of analysis timeframes kept in the "Timeframes" section of an ini
' file. ShowMe opens the file, and InitTimeframes loads its indexed entries into a DataTable that
' the grid shows through a sorted DataView. The Add and Delete buttons and the per-cell validation
' change that table while the dialog is open. When the dialog closes with OK, SaveChanges rewrites
' the whole section from the table, but only if rows were added, edited or removed. mbValidated is
' shared between cell validation and the OK button, and mbRowsRemoved carries deletions through to
' SaveChanges.
Option Strict Off
Option Explicit On


<ComClass("EDCB464A-B3A7-4A0F-B55F-45CF26575C6B", "99DF20DD-A4F8-4726-A19D-BF62C4F2F159")> _
Public Class frmTimeframes
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Working copy of the timeframes, one row per entry. It has Periodicity, Compression, display
    ''' text, the two analysis flags and the bar count. Its row order is load/add order, not the
    ''' sorted order shown in the grid.
    ''' </summary>
    Private mdtData As DataTable
    Private moGrid As VTUtility80.CGrid
    ''' <summary>
    ''' Set False by cell validation when an edit is refused. It is read by the OK button to choose
    ''' between OK and Cancel.
    ''' </summary>
    Private mbValidated As Boolean
    ''' <summary>
    ''' Needed because DataRowCollection.RemoveAt drops a row outright instead of marking it
    ''' Deleted, so GetChanges cannot report removals.
    ''' </summary>
    Private mbRowsRemoved As Boolean

    ''' <summary>
    ''' Built in BeforeColUpdate from the row's Strategies and Patterns check boxes: both ticked
    ''' gives Both, neither gives None.
    ''' </summary>
    Public Enum enuAnalysisEnalbed
        Both = 0
        StrategiesOnly = 1
        PatternsOnly = 2
        None = 3
    End Enum


    ''' <summary>
    ''' bDirty is always reset to False first and becomes True only when OK is chosen and
    ''' SaveChanges actually rewrote the section. InitTimeframes must run before ShowDialog because
    ''' it builds the table and binds the grid.
    ''' </summary>
    Public Sub ShowMe(ByVal sIniPath As String, ByRef bDirty As Boolean)

        Dim sNativeInfo As String = String.Empty
        Dim oIni As VCheck.CIni

        Try
            oIni = New VCheck.CIni(sIniPath, "Ini")
            bDirty = False

            Call InitTimeframes(oIni)
            mbValidated = True

            If Me.ShowDialog() = Windows.Forms.DialogResult.OK Then
                bDirty = SaveChanges(oIni)
            End If

            oIni.Dispose()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try

    End Sub

    Private Sub InitTimeframes(ByVal oIni As VCheck.CIni)

        Dim bPatterns As Boolean, bStrategies As Boolean, enuPeriodicity As VTBase80.enuPeriodicity
        Dim i As Integer, nBarsLoaded As Integer, nNumTimeframes As Integer
        Dim oPivDataView As DataView
        Dim sDesc As String
        Dim iCompression As Short

        mdtData = New DataTable
        mdtData.Columns.Add("Periodicity", GetType(Integer))
        mdtData.Columns.Add("Compression", GetType(Integer))
        mdtData.Columns.Add("Timeframe", GetType(String))
        mdtData.Columns.Add("Strategies", GetType(Boolean))
        mdtData.Columns.Add("Patterns", GetType(Boolean))
        mdtData.Columns.Add("BarsLoaded", GetType(Integer))

        ' The count decides how many indexed keys are read. Missing or zero means an empty table.
        nNumTimeframes = oIni.LoadData("Timeframes", "NumTimeframes", 0)

        For i = 0 To nNumTimeframes - 1
            ' -100 is the default used to detect a missing Periodicity_i key, so such entries are
            ' skipped.
            enuPeriodicity = oIni.LoadData("Timeframes", "Periodicity_" & i, -100)
            iCompression = oIni.LoadData("Timeframes", "Compression_" & i, CInt(1))

            ' An entry is dropped when its periodicity key is missing, its compression is below 1,
            ' or its periodicity is 1 and goSecurity.AuthorizedRT() is False. For example, with
            ' NumTimeframes=3 and no Periodicity_1, two rows load, and a later save renumbers them
            ' 0 and 1.
            If enuPeriodicity <> -100 And iCompression >= 1 AndAlso _
                ((enuPeriodicity <> 1) Or goSecurity.AuthorizedRT()) Then

                sDesc = VTUtility80.CPeriod.GetDescription(enuPeriodicity, iCompression, VTUtility80.CPeriod.enuCPeriodDescription.Full)

                ' The ini key "Voting_i" feeds the Strategies column. SaveChanges writes it back
                ' under the same key.
                bStrategies = oIni.LoadData("Timeframes", "Voting_" & i, False)
                bPatterns = oIni.LoadData("Timeframes", "Patterns_" & i, False)
                nBarsLoaded = oIni.LoadData("Timeframes", "BarsLoaded_" & i, 500)
                ' Stored bar counts are clamped to 2000, so 3500 loads as 2000 and is written back
                ' as 2000 if the section is saved.
                If nBarsLoaded > 2000 Then
                    nBarsLoaded = 2000
                End If
                mdtData.Rows.Add(enuPeriodicity, iCompression, sDesc, bStrategies, bPatterns, nBarsLoaded)
            End If
        Next i
        ' Marks the loaded rows as unchanged so that only edits made in the dialog make GetChanges
        ' non-empty.
        mdtData.AcceptChanges()
        mbRowsRemoved = False

        moGrid = New VTUtility80.CGrid(tdbTimeframes, VTUtility80.CGrid.enuMultiSelect.Simple, False)
        ' Sorted by Periodicity then Compression, so grid row positions need not match mdtData
        ' indexes. cmdDelete therefore looks rows up by value.
        oPivDataView = New DataView(mdtData, "", "Periodicity ASC, Compression ASC", DataViewRowState.CurrentRows)
        Me.tdbTimeframes.DataSource = oPivDataView


        ' Periodicity and Compression stay bound but hidden. cmdDelete and BeforeColUpdate still
        ' read them from the selected or current row.
        tdbTimeframes.Splits(0).DisplayColumns("Periodicity").Visible = False
        tdbTimeframes.Splits(0).DisplayColumns("Compression").Visible = False
        ' The description is derived from periodicity and compression, so it is locked against
        ' direct editing.
        tdbTimeframes.Splits(0).DisplayColumns("Timeframe").Locked = True
        tdbTimeframes.Columns("Strategies").ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
        tdbTimeframes.Columns("Patterns").ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
        tdbTimeframes.Columns("BarsLoaded").ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.Normal

        tdbTimeframes.Splits(0).DisplayColumns("Timeframe").Width = 120
        tdbTimeframes.Splits(0).DisplayColumns("Strategies").Width = 60
        tdbTimeframes.Splits(0).DisplayColumns("Patterns").Width = 60
        tdbTimeframes.Splits(0).DisplayColumns("BarsLoaded").Width = 60

    End Sub

    Private Function SaveChanges(ByVal oIni As VCheck.CIni) As Boolean

        Dim i As Integer

        ' An edit the grid still holds is committed first, so that GetChanges sees it.
        Me.BindingContext(tdbTimeframes.DataSource).EndCurrentEdit()

        ' GetChanges returns Nothing when no row was added or changed, and mbRowsRemoved records
        ' removed rows. When neither applies the file is left untouched and the caller is not
        ' marked dirty.
        If Not mbRowsRemoved AndAlso (mdtData.GetChanges Is Nothing OrElse mdtData.GetChanges.Rows.Count = 0) Then
            Return False
        End If

        ' The section is cleared before rewriting so that keys for higher indexes from a longer
        ' old list do not linger.
        oIni.DeleteSection("Timeframes")

        oIni.SaveData("Timeframes", "NumTimeframes", mdtData.Rows.Count)

        ' Entries are written in table order with contiguous indexes 0..Count-1, matching the
        ' NumTimeframes value written above.
        For i = 0 To mdtData.Rows.Count - 1
            oIni.SaveData("Timeframes", "Periodicity_" & i, CInt(mdtData.Rows(i).Item("Periodicity")))
            oIni.SaveData("Timeframes", "Compression_" & i, CInt(mdtData.Rows(i).Item("Compression")))
            oIni.SaveData("Timeframes", "Voting_" & i, CBool(mdtData.Rows(i).Item("Strategies")))
            oIni.SaveData("Timeframes", "Patterns_" & i, CBool(mdtData.Rows(i).Item("Patterns")))
            oIni.SaveData("Timeframes", "BarsLoaded_" & i, CInt(mdtData.Rows(i).Item("BarsLoaded")))
        Next i

        Return True

    End Function

    ''' <summary>
    ''' Every caption and tooltip passes through TL so the dialog follows the active language.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        Me.Text = VCheck.modLocalize.TL("Timeframes")

        'Command buttons
        cmdCancel.Text = VCheck.modLocalize.TL("&Cancel")
        cmdOK.Text = VCheck.modLocalize.TL("&OK")
        cmdAdd.Text = VCheck.modLocalize.TL("&Add")
        cmdDelete.Text = VCheck.modLocalize.TL("&Delete")

        'ToolTips
        ToolTip1.SetToolTip(cmdCancel, VCheck.modLocalize.TL("Cancel any changes made."))
        ToolTip1.SetToolTip(cmdOK, VCheck.modLocalize.TL("Accept the changes made"))
        ToolTip1.SetToolTip(cmdAdd, VCheck.modLocalize.TL("Add a timeframe."))
        ToolTip1.SetToolTip(cmdDelete, VCheck.modLocalize.TL("Remove a timeframe."))

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Dim sNativeInfo As String = String.Empty

        Try
            ' Closing a modal form without setting DialogResult leaves it as Cancel, so ShowMe
            ' skips SaveChanges.
            Me.Close()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        Dim sNativeInfo As String = String.Empty

        Try
            ' Maps the validation flag onto the dialog result. Cancel makes ShowMe discard all
            ' changes made in the dialog.
            If mbValidated = True Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Else
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If

            Me.Close()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click

        Dim sNativeInfo As String = String.Empty
        Dim oNewTP As VTUtility80.CPeriod
        Dim bStrategies As Boolean
        Dim nBarsLoaded As Integer
        Dim oForm As frmDataPeriodsAdd
        Dim sDesc As String
        Dim i As Integer

        Try
            oNewTP = New VTUtility80.CPeriod

            ' The list is capped at 7 timeframes. The check runs before the period picker is
            ' opened.
            If mdtData.Rows.Count >= 7 Then
                MsgBox("The maximum number of timeframes is 7. Delete a timeframe prior to adding another one.", MsgBoxStyle.Exclamation, "Reached Maximum Timeframes")
                Exit Sub
            End If

            oForm = New frmDataPeriodsAdd
            ' The vote check box is hidden because new rows always start with Strategies and
            ' Patterns off. The user ticks them in the grid, which triggers cell validation.
            oForm.chkVote.Visible = False
            If oForm.GetPeriod(oNewTP, nBarsLoaded, bStrategies) = True Then
                sDesc = VTUtility80.CPeriod.GetDescription(oNewTP, VTUtility80.CPeriod.enuCPeriodDescription.Full)
                'Check to see if we already have this value. It will be rare, but can happen ...we'll check anyway!
                For i = 0 To mdtData.Rows.Count - 1
                    If CInt(mdtData.Rows(i).Item("Periodicity")) = oNewTP.Periodicity AndAlso CInt(mdtData.Rows(i).Item("Compression")) = oNewTP.Compression Then
                        'We already have this value.
                        MsgBox(VCheck.modLocalize.TL("The timeframe '%1' is already enabled.", sDesc), MsgBoxStyle.Exclamation, _
                               "Timeframe already exists!")
                        oForm.Dispose()
                        Exit Sub
                    End If
                Next i
                ' The new row is in the Added state, so GetChanges reports it and SaveChanges will
                ' rewrite the section.
                mdtData.Rows.Add(oNewTP.Periodicity, oNewTP.Compression, sDesc, False, False, nBarsLoaded)
            End If

            oForm.Dispose()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    Private Sub cmdDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdDelete.Click

        Dim sNativeInfo As String = String.Empty
        Dim nPtr, iCompression As Integer
        Dim enuPeriodicity As VTBase80.enuPeriodicity

        Try
            ' Exactly one grid row must be selected. Otherwise the click does nothing.
            If tdbTimeframes.SelectedRows.Count <> 1 Then
                Exit Sub
            End If

            ' At least one timeframe must remain, so deleting from a one-row table is refused.
            If mdtData.Rows.Count <= 1 Then
                MsgBox("Can't remove the last timeframe!. At least 1 timeframe needs to be enabled.", MsgBoxStyle.Exclamation, "Can't delete")
                Exit Sub
            End If
            ' SelectedRows holds a position in the sorted view, not in mdtData. The hidden key
            ' cells of that view row are read to identify the timeframe.
            nPtr = tdbTimeframes.SelectedRows(0)
            enuPeriodicity = CInt(tdbTimeframes.Splits(0).DisplayColumns("Periodicity").DataColumn.CellValue(nPtr))
            iCompression = CInt(tdbTimeframes.Splits(0).DisplayColumns("Compression").DataColumn.CellValue(nPtr))
            ' nPtr is reused as the index into mdtData. Because duplicates are refused on add, the
            ' first Periodicity/Compression match is the selected timeframe.
            For nPtr = 0 To mdtData.Rows.Count - 1
                If CInt(mdtData.Rows(nPtr).Item("Periodicity")) = enuPeriodicity AndAlso CInt(mdtData.Rows(nPtr).Item("Compression")) = iCompression Then
                    mdtData.Rows.RemoveAt(nPtr)
                    mbRowsRemoved = True
                    Exit For
                End If
            Next nPtr

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs before a cell edit is committed and checks the row's bar count against what the enabled
    ''' analyses need. A refused edit is undone by writing e.OldValue back into the cell, not by
    ''' cancelling the event.
    ''' </summary>
    Private Sub tdbTimeframes_BeforeColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColUpdateEventArgs) Handles tdbTimeframes.BeforeColUpdate

        Dim sNativeInfo As String = String.Empty
        Dim nBarsRequired, nBarsLoaded As Integer
        Dim sMsg As String
        Dim eResult As MsgBoxResult
        Dim oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid
        Dim eTP As frmTimeframes.enuAnalysisEnalbed
        Dim enuPeriodicity As VTBase80.enuPeriodicity
        Dim eDataSource As VTUtility80.SenSourceIDs
        ' The 2000 default applies when no analysis is ticked. Otherwise it is replaced by the
        ' pattern manager's MaxBarsToRun, which is also used as the upper bar limit below.
        Dim nFlatPatternBTBars As Integer = 2000
        Dim iCompression As Short
        Dim oTimeframe As VTBase80.INSTradePeriodPC

        Try
            oGrid = sender

            If CBool(oGrid.Columns("Strategies").Value) Then
                eTP = frmTimeframes.enuAnalysisEnalbed.StrategiesOnly
                If CBool(oGrid.Columns("Patterns").Value) Then
                    eTP = frmTimeframes.enuAnalysisEnalbed.Both
                End If
            Else
                If CBool(oGrid.Columns("Patterns").Value) Then
                    eTP = frmTimeframes.enuAnalysisEnalbed.PatternsOnly
                Else
                    eTP = frmTimeframes.enuAnalysisEnalbed.None
                End If
            End If

            enuPeriodicity = CInt(oGrid.Columns("Periodicity").Value)
            iCompression = oGrid.Columns("Compression").Value
            mbValidated = True

            eDataSource = goSecurity.RealTime
            nBarsLoaded = CInt(oGrid.Columns("BarsLoaded").Value)
            oTimeframe = VTUtility80.modUtilityMain.goTradePeriodMgr.DefaultTP(enuPeriodicity, iCompression)
            If eTP = frmTimeframes.enuAnalysisEnalbed.None Then
                nBarsRequired = 0
            Else
                ' Strategies need GetMinBars bars, patterns need MaxBarsToRun, and Both needs the
                ' larger. For example, with GetMinBars=300 and MaxBarsToRun=1000, Both requires
                ' 1000, so BarsLoaded=500 triggers the Yes/No prompt.
                nBarsRequired = GetMinBars(oTimeframe)
                nFlatPatternBTBars = goPatternMgr.MaxBarsToRun
                Select Case eTP
                    Case frmTimeframes.enuAnalysisEnalbed.Both
                        nBarsRequired = Math.Max(nFlatPatternBTBars, nBarsRequired)
                    Case frmTimeframes.enuAnalysisEnalbed.PatternsOnly
                        nBarsRequired = nFlatPatternBTBars
                    Case frmTimeframes.enuAnalysisEnalbed.StrategiesOnly
                    Case frmTimeframes.enuAnalysisEnalbed.None
                End Select

                ' A requirement of 0, from None or from GetMinBars returning 0, accepts any bar
                ' count without asking.
                If nBarsRequired = 0 Then
                    mbValidated = True
                ElseIf nBarsLoaded < nBarsRequired Then
                    sMsg = VCheck.modLocalize.TL("Number of bars loaded is less than the number of bars defined in back test( %1 ), and you might get incorrect votes, do you want to proceed?", nBarsRequired)
                    eResult = MsgBox(sMsg, MsgBoxStyle.YesNo, VCheck.modLocalize.TL("Not Enough Bars Loaded"))
                    If eResult = MsgBoxResult.No Then
                        mbValidated = False
                    Else
                        mbValidated = True
                    End If
                End If
            End If

            ' The upper limits apply even after the user answered Yes. EOD_1 allows at most 250
            ' bars, and every periodicity is capped at nFlatPatternBTBars.
            If mbValidated = True Then
                If enuPeriodicity = VTBase80.enuPeriodicity.EOD_1 Then
                    If nBarsLoaded > 250 Then
                        eResult = MsgBox(VCheck.modLocalize.TL("The max number of bars allowed for this timeframe is ") & 250, MsgBoxStyle.Information, VCheck.modLocalize.TL("Too Many Bars Loaded"))
                        mbValidated = False
                    End If
                End If
                If nBarsLoaded > nFlatPatternBTBars Then
                    eResult = MsgBox(VCheck.modLocalize.TL("The max number of bars allowed for this timeframe is ") & nFlatPatternBTBars, MsgBoxStyle.Information, VCheck.modLocalize.TL("Too Many Bars Loaded"))
                    mbValidated = False
                End If
            End If

            ' The old value is restored and the flag reset to True, so the refused edit is undone
            ' and the dialog can still close with OK.
            If mbValidated = False Then
                CType(sender, C1.Win.C1TrueDBGrid.C1TrueDBGrid).Columns(e.ColIndex).Value = e.OldValue
                mbValidated = True
            End If

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeInfo)
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the number of bars the analysis settings need for oTP, or 0 when none can be worked
    ''' out.
    ''' </summary>
    Private Function GetMinBars(ByRef oTP As VTBase80.INSTradePeriodPC) As Integer

        Dim oStartDate As Date
        Dim tSettings As VTBase80.TypeAnalyzeSettings
        Dim nMinBarsRequired As Integer = 0

        ' When goWorld.MinPeriodicity is 99, no requirement is computed and 0 is returned.
        If VTUtility80.modUtilityMain.goWorld.MinPeriodicity = 99 Then
            GetMinBars = 0
        Else
            ' When GetAnalyzeSettings returns False, nMinBarsRequired keeps its initial 0.
            If VTUtility80.modUtilityMain.goWorld.GetAnalyzeSettings(oTP, VTUtility80.modUtilityMain.goWorld.MinPeriodicity, VTUtility80.modUtilityMain.goWorld.MinCompression, tSettings) Then
                ' A floating backtest needs its backtest plus forward-test lengths, so nLenBT=200
                ' and nLenFT=50 need 250 bars. A fixed start date needs every trade bar from that
                ' date up to now.
                If tSettings.bFloatingBacktest Then
                    nMinBarsRequired = tSettings.nLenBT + tSettings.nLenFT
                Else
                    oStartDate = tSettings.dBTFixedStartDate
                    nMinBarsRequired = oTP.NumTradeBarsBetween(oStartDate, Now)
                End If
            End If
            GetMinBars = nMinBarsRequired
        End If

    End Function


End Class
