' Drives the licensed pattern dialog modally from a test. A 50 ms WinForms timer polls
' Application.OpenForms for the newest visible modal form and handles each form once. The steps
' are: select a finder, edit its line in frmPlottable, give it custom strength in
' frmStrengthDefinition, close with a refused right edge, then close again with a valid one. Each
' step queues the next button click with BeginInvoke, so the current tick returns before that
' click opens its own modal form, which a later tick then catches. Exceptions raised inside a tick
' are kept and rethrown after ShowDialog returns, so a failure closes the form instead of hanging
' the test.
Imports VTPatternEngine80

''' <summary>
''' The licensed pattern dialog, opened as CPatternManager.EditSettings opens it once the CPRM3
''' licence check has passed (the licence itself stays refused, so the test starts behind it).
''' </summary>
<Collection("Pattern engine")>
Public Class PatternsCPRM3Tests

    ''' The dialog lists the version-3 finders; without the CPRM4 licence (refused) the statistics,
    ''' filter (Apply, Restore, Report) and Enable All stay hidden. A click on Gaps 3 selects it;
    ''' Edit changes its first line's colour, the strength definition gives it custom strength, a
    ''' right edge of 0 is refused with its message on Close, and with 7 Close saves the grids'
    ''' layout into the profile; the caller then reads the display settings back.
    <Fact>
    Public Sub EditPatternsOpensTheLicensedDialog()
        Dim oApp As New CPatternApp
        ' An icon file is placed under Bitmaps in the application folder before the manager and
        ' the dialog are made; the system application icon serves as the file's content.
        IO.Directory.CreateDirectory(IO.Path.Combine(oApp.AppDir, "Bitmaps"))
        Using oIcon As New IO.FileStream(IO.Path.Combine(oApp.AppDir, "Bitmaps", "VelmeVik.ico"), IO.FileMode.Create)
            Drawing.SystemIcons.Application.Save(oIcon)
        End Using
        Dim oMgr As CPatternManager = oApp.NewManager()
        ' The dialog is given this same array, and the asserts at the end read it, so edits made
        ' in the dialog show up in these settings objects.
        Dim atPatterns() As CPatternSettings = oMgr.GetPatternInfo()
        Dim asForms As New List(Of String)
        Dim asMessages As New List(Of String)
        Dim abShown As New List(Of Boolean)
        Dim oError As Exception = Nothing
        Dim frmEdit3 As New frmPatternsCPRM3

        frmEdit3.Initialize(oApp.ProfilePath, atPatterns, CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge, oMgr.PatternVisibility, oMgr.MaxBarsToRun, oMgr.RightEdge, enuTerm.enuTermShort, False, 0, False, False, False, 0, 0, 0, 0, 10, False, enuPeriodicity.enuPeriodDaily, 1)
        ' ShowDialog blocks the test in a modal message loop, so the timer's ticks on that loop
        ' are the only way to act on the forms it opens.
        Dim oTimer As New Timer With {.Interval = 50}
        Dim oDone As New HashSet(Of Form)
        Dim bRefused As Boolean
        AddHandler oTimer.Tick, Sub()
                                    ' Taking the last modal, visible form means a child dialog
                                    ' opened over frmEdit3 is handled before frmEdit3 itself.
                                    Dim oForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal AndAlso o.Visible)
                                    ' This check comes before the oDone test because frmEdit3 is
                                    ' already recorded there; clearing bRefused first makes the
                                    ' retry happen only once.
                                    If bRefused AndAlso oForm Is frmEdit3 Then
                                        ' Closed again once the refused close (and its message box) is over.
                                        bRefused = False
                                        frmEdit3.txtRightEdge.Text = "7"
                                        frmEdit3.cmdClose.PerformClick()
                                    End If
                                    ' While the same form stays topmost, later ticks return here,
                                    ' so each form instance is acted on only once.
                                    If oForm Is Nothing OrElse Not oDone.Add(oForm) Then Exit Sub
                                    asForms.Add(oForm.GetType().Name)
                                    Try
                                        Select Case oForm.GetType().Name
                                            Case "frmPatternsCPRM3"
                                                ' Read before any interaction; all three are
                                                ' expected False because the CPRM4 licence is
                                                ' refused.
                                                abShown.AddRange({frmEdit3.fraStats.Visible, frmEdit3.fraFilter.Visible, frmEdit3.cmdEnableAll.Visible})
                                                Click(frmEdit3.tdbPatterns, "Gaps 3")
                                                frmEdit3.optPatternVisibilityAll.Checked = True
                                                ' Posting the click lets this tick return before
                                                ' frmPlottable's ShowDialog blocks; the next tick
                                                ' then finds frmPlottable.
                                                frmEdit3.BeginInvoke(New MethodInvoker(AddressOf frmEdit3.cmdEditPattern.PerformClick))
                                            Case "frmPlottable"
                                                oForm.Controls.Find("cmdColor0", True).Single().BackColor = Drawing.Color.Blue
                                                CType(oForm.Controls.Find("cmdOK", True).Single(), Button).PerformClick()
                                                ' Queued on frmEdit3 after OK has closed
                                                ' frmPlottable, so the strength dialog opens from
                                                ' the main dialog.
                                                frmEdit3.BeginInvoke(New MethodInvoker(AddressOf frmEdit3.cmdStrength.PerformClick))
                                            Case "frmStrengthDefinition"
                                                Dim frmStrength As frmStrengthDefinition = CType(oForm, frmStrengthDefinition)
                                                frmStrength.cboPattern.SelectedIndex = frmStrength.cboPattern.Items.IndexOf("Gaps 3")
                                                ' OnClick is protected, so reflection raises the
                                                ' checkbox's Click handling as a user click would,
                                                ' rather than only setting Checked.
                                                GetType(Control).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(frmStrength.chkCustomStrength, {EventArgs.Empty})
                                                ' The first row's second cell is read back as
                                                ' anMinHits(0) = 9 in the final asserts.
                                                frmStrength.grdLevels.Rows(0).Cells(1).Value = 9
                                                frmStrength.cmdOK.PerformClick()
                                                ' A right edge of 0 makes the queued close fail with
                                                ' a message box, and the FormClosing handler then
                                                ' sets bRefused.
                                                frmEdit3.txtRightEdge.Text = "0"
                                                frmEdit3.BeginInvoke(New MethodInvoker(AddressOf frmEdit3.cmdClose.PerformClick))
                                            Case "MessageBoxForm"
                                                ' The box's text is read from its non-public
                                                ' msgbox_text field; closing the box lets the
                                                ' refused close return.
                                                asMessages.Add(CStr(oForm.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).GetValue(oForm)))
                                                oForm.Close()
                                        End Select
                                    Catch ex As Exception
                                        oError = ex
                                        ' Closing the form ends ShowDialog, so the stored error is
                                        ' reported instead of the test waiting forever.
                                        oForm.Close()
                                    End Try
                                End Sub
        ' A refused close is taken up again only once the form's Closing handler (and the message box
        ' it showed) has returned.
        AddHandler frmEdit3.FormClosing, Sub(o, a) bRefused = a.Cancel
        oTimer.Start()
        frmEdit3.ShowDialog()
        oTimer.Dispose()
        If oError IsNot Nothing Then Throw New Exception("In the dialog: " & oError.Message, oError)

        Dim nAssistantVisibility, nPatternVisibility As CPatternPlotManager.enuPatternVisibility
        Dim nBars, nRightEdge, nColor, nMinPatterns As Integer
        Dim nPivotTerm As enuTerm
        Dim bForming, bFibST, bFibMT, bFibLT, bFilterAll As Boolean
        Dim fMinPPT, fMinHR, fMinAPR, fMaxADD As Single
        ' An emptied bars-to-run box leaves the caller's value.
        frmEdit3.txtBarsToRun.Text = ""
        nBars = 250
        frmEdit3.GetDisplaySettings(nAssistantVisibility, nPatternVisibility, nBars, nRightEdge, nPivotTerm, bForming, nColor, bFibST, bFibMT, bFibLT, nMinPatterns, fMinPPT, fMinHR, fMinAPR, fMaxADD, bFilterAll)

        ' Exactly one message box shows that the second close, with 7, went through.
        Assert.Equal(New String() {"frmPatternsCPRM3", "frmPlottable", "frmStrengthDefinition", "MessageBoxForm"}, asForms.ToArray())
        Assert.Equal(New Boolean() {False, False, False}, abShown.ToArray())
        Assert.Equal(New String() {"The right edge tolerance needs to be a positive value!"}, asMessages.ToArray())
        Assert.Equal(7, nRightEdge)
        Assert.Equal(250, nBars)
        Assert.Equal(CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll, nPatternVisibility)
        Assert.Equal(enuTerm.enuTermShort, nPivotTerm)
        Dim oGap3 As CPatternSettings = atPatterns.Single(Function(o) o.Pattern.UniqueID = "Gap3")
        Assert.Equal(Drawing.Color.Blue.ToArgb, oGap3.Pattern.LineColor(0).ToArgb)
        Assert.True(oGap3.bCustomStrength)
        Assert.Equal(9, oGap3.anMinHits(0))
        Dim oIni As New CIni(oApp.ProfilePath, "Ini")
        ' Both the grid's column width and the form's width being positive shows that Close wrote
        ' the layout into the profile.
        Assert.True(oIni.LoadData("tdbPatterns_Width", "Pattern", 0) > 0 AndAlso oIni.LoadData("frmPatternsCPRM3", "Width", 0) > 0)
        oIni.Dispose()
        frmEdit3.Dispose()
        Assert.False(modOTError.ErrorOccurred(), oApp.LogText())
        oMgr.Dispose()
    End Sub

    ''' <summary>A user's click on the grid row that shows sPattern.</summary>
    Private Shared Sub Click(ByVal oGrid As C1.Win.C1TrueDBGrid.C1TrueDBGrid, ByVal sPattern As String)
        ' The grid holds an inner DataGridView, whose cell rectangle gives the click coordinates.
        Dim oView As DataGridView = oGrid.Controls.OfType(Of DataGridView)().First()
        ' Single throws unless exactly one row shows sPattern.
        Dim nRow As Integer = Enumerable.Range(0, oGrid.RowCount).Single(Function(n) oGrid.Columns("Pattern").CellText(n) = sPattern)
        ' The row is scrolled into view first, because GetCellDisplayRectangle returns an empty
        ' rectangle for rows that are not displayed.
        oView.FirstDisplayedScrollingRowIndex = nRow
        Dim oCell As Drawing.Rectangle = oView.GetCellDisplayRectangle(oView.Columns.Cast(Of DataGridViewColumn).First(Function(c) c.DataPropertyName = "Pattern").Index, nRow, False)
        ' The point is 2 pixels inside the cell's top-left corner, so it falls within the cell and
        ' not on its border.
        Dim oArgs As New MouseEventArgs(MouseButtons.Left, 1, oCell.X + 2, oCell.Y + 2, 0)
        For Each sEvent As String In {"OnMouseDown", "OnMouseUp"}
            ' The protected handlers are raised on the outer grid in down-then-up order, the same
            ' order a real click sends them.
            GetType(Control).GetMethod(sEvent, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(oGrid, {oArgs})
        Next
    End Sub

End Class
