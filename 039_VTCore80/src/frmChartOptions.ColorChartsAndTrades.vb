Partial Friend Class frmChartOptions
    Inherits VTBase80.frmBase

#Region "Declarations and Enums"

#End Region

#Region "Member Variables"

#End Region

#Region "Member Controls"

#End Region

#Region "Member Objects"

    Private WithEvents moTemplate As CChartTemplate
    Private WithEvents moGridStops As VTUtility80.CGrid
    Private WithEvents moGridPanes As VTUtility80.CGrid

#End Region

#Region "Events"
    ''' <summary>
    ''' Runs when the template reorders two colour rules in one pane area. The matching grid rows
    ''' are found by the ColorRule values at the old and new indexes.
    ''' </summary>
    Private Sub moTemplate_ColorChartPriorityChanged(ByVal oChartTemplate As CChartTemplate, ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nNewRuleIndex As Integer) Handles moTemplate.ColorChartPriorityChanged
        Const sPROC_NAME As String = "moTemplate_ColorChartPriorityChanged"
        'Priority has changed, so refresh the row that corresponds to the new/old priorities
        Dim oChartPane As CColorPane
        Dim oChartArea As CColorPaneArea
        Dim dtRow As DataRow
        Dim dtNewRowPosition As DataRow
        Dim dtOldRowPosition As DataRow
        Dim sLastError As String = String.Empty
        Try

            ' Both are cleared so that the swap test below fires only after both rows have been
            ' matched in this call.
            dtOldRowPosition = Nothing
            dtNewRowPosition = Nothing

            oChartPane = oChartTemplate.ColorChart(nPaneIndex)
            oChartArea = oChartPane.Area(nAreaIndex)

            'compute the indexes of the rows that correspond to the locations of the old and new rows
            For Each dtRow In mdtPanes.Rows
                'find location of old row
                If CInt(dtRow("Chart Zone")) = oChartPane.ChartZone And CStr(VTUtility80.modDBUtils.ScreenForNull(dtRow("Area"), "")) = oChartArea.Area And CInt(VTUtility80.modDBUtils.ScreenForNull(dtRow("Priority"), 0)) = oChartArea.ColorRule(nRuleIndex) Then
                    dtOldRowPosition = dtRow
                End If
                'find location of new row
                If CInt(dtRow("Chart Zone")) = oChartPane.ChartZone And CStr(VTUtility80.modDBUtils.ScreenForNull(dtRow("Area"), "")) = oChartArea.Area And CInt(VTUtility80.modDBUtils.ScreenForNull(dtRow("Priority"), 0)) = oChartArea.ColorRule(nNewRuleIndex) Then
                    dtNewRowPosition = dtRow
                End If
                ' Both rows are swapped as soon as they have been found, then the loop stops. If
                ' either row is missing, nothing changes. Only Criteria Rule, Color and Symbol are
                ' exchanged. Priority stays with its row, so the grid order is unchanged while the
                ' contents trade places.
                If Not dtOldRowPosition Is Nothing AndAlso Not dtNewRowPosition Is Nothing Then
                    'Here we have rules swapped then we just need to change a few elements in the table
                    Dim sColor As String
                    Dim sSymbol As String
                    Dim sCriteria As String
                    sColor = dtNewRowPosition("Color")
                    sCriteria = dtNewRowPosition("Criteria Rule")
                    sSymbol = dtNewRowPosition("Symbol")
                    dtNewRowPosition("Criteria Rule") = dtOldRowPosition("Criteria Rule")
                    dtNewRowPosition("Color") = dtOldRowPosition("Color")
                    dtNewRowPosition("Symbol") = dtOldRowPosition("Symbol")
                    dtOldRowPosition("Criteria Rule") = sCriteria
                    dtOldRowPosition("Color") = sColor
                    dtOldRowPosition("Symbol") = sSymbol
                    Exit For
                End If
            Next dtRow

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try

    End Sub
    ''' <summary>
    ''' Runs after the template deletes a rule. It removes the matching grid row and renumbers the
    ''' priorities after it.
    ''' </summary>
    Private Sub moTemplate_ColorChartRuleDeleted(ByVal oChartTemplate As CChartTemplate, ByVal nPaneIndex As Integer, ByVal nAreaIndex As Integer, ByVal nRuleIndex As Integer, ByVal nOldPriority As Integer, ByVal sOldRule As String, ByVal nOldColor As Integer) Handles moTemplate.ColorChartRuleDeleted
        Const sPROC_NAME As String = "moTemplate_ColorChartRuleDeleted"
        'a rule was deleted from the template
        Dim i As Integer
        Dim dtPanesRow As DataRow
        Dim oChartPane As CColorPane
        Dim oChartArea As CColorPaneArea
        Dim sLastError As String = String.Empty
        Try

            oChartPane = oChartTemplate.ColorChart(nPaneIndex)
            oChartArea = oChartPane.Area(nAreaIndex)
            'find the rule that we are deleting and delete it and refresh grid
            i = 0
            Do While i < mdtPanes.Rows.Count
                dtPanesRow = mdtPanes.Rows(i)
                ' Rows match on Chart Zone, Area and Priority. A null Area reads as "" and a null
                ' Priority as 0, so those rows can still match an empty area or priority 0.
                If CInt(dtPanesRow("Chart Zone")) = oChartPane.ChartZone And CStr(VTUtility80.modDBUtils.ScreenForNull(dtPanesRow("Area"), "")) = oChartArea.Area And CInt(VTUtility80.modDBUtils.ScreenForNull(dtPanesRow("Priority"), 0)) = nOldPriority Then
                    dtPanesRow.Delete()
                    ' Selects the row before the deleted one. This is index -1 when the first row
                    ' is deleted.
                    moGridPanes.SelectRow(i - 1)
                    moTemplate.Refresh()
                    ' Stepping i back cancels the increment below, so the same index is checked
                    ' again.
                    i = i - 1
                ElseIf CInt(dtPanesRow("Chart Zone")) = oChartPane.ChartZone And CStr(VTUtility80.modDBUtils.ScreenForNull(dtPanesRow("Area"), "")) = oChartArea.Area And CInt(VTUtility80.modDBUtils.ScreenForNull(dtPanesRow("Priority"), 0)) > nOldPriority Then
                    dtPanesRow("Priority") = CInt(dtPanesRow("Priority")) - 1
                End If
                i = i + 1
            Loop

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try

    End Sub
    Private Sub cmdPaneDeleteRule_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles muiDeleteColorChartRule.Click, cmdPaneDeleteRule.Click
        Const sPROC_NAME As String = "cmdPaneDeleteRule_Click"
        'deletes a rule and refresh our grid
        Dim sLastError As String = String.Empty
        Dim nBookmark As Integer
        Dim sArea As String
        Dim eChartZone As VTBase80.enuPCDChartZone
        Dim nRuleIndex As Integer
        Try
            ' Needs at least one selected row, and only the first one is used. The Priority value
            ' is passed as the rule index.
            nBookmark = tdbPanes.RowBookmark(tdbPanes.SelectedRows(0))
            sArea = tdbPanes.Columns("Area").CellText(nBookmark)
            eChartZone = CType(CInt(tdbPanes.Columns("Chart Zone").CellText(nBookmark)), VTBase80.enuPCDChartZone)
            nRuleIndex = CInt(tdbPanes.Columns("Priority").CellText(nBookmark))
            ' The grid is not changed here. The template's ColorChartRuleDeleted event removes the
            ' row and renumbers the remaining priorities.
            moTemplate.ColorChart.DeleteColorChartRule(eChartZone, sArea, nRuleIndex)
            'the template will raise an event and our handler will delete the current row from grid.


        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try
    End Sub
    ''' <summary>
    ''' Paints every cell itself. The layout comes from each row's Row Type, and selected rows use
    ''' the split's selected style.
    ''' </summary>
    Private Sub tdbPanes_OwnerDrawCell(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.OwnerDrawCellEventArgs) Handles tdbPanes.OwnerDrawCell
        Const sPROC_NAME As String = "tdbPanes_OwnerDrawCell"
        'owner draws the given cell
        Dim i As Integer
        Dim sText As String
        Dim oBrush As SolidBrush
        Dim oFont As Font
        Dim bAreaTitleRow As Boolean
        Dim bTitleRow As Boolean
        Dim oPen As Pen
        Dim oTextBrush As SolidBrush
        Dim nIndent As Integer
        Dim sLastError As String = String.Empty
        Try

            oBrush = Nothing
            'initialize stuff
            oPen = New Pen(tdbPanes.RowDivider.Color)
            'get the current split
            Dim oSplt As C1.Win.C1TrueDBGrid.Split = tdbPanes.Splits(e.Split)
            'determine if this is the pane title row
            bTitleRow = (tdbPanes.Columns("Row Type").CellText(e.Row) = ROW_TYPE_PANE_TITLE)
            ' Any Row Type other than the two title constants is drawn as a rule row.
            bAreaTitleRow = (tdbPanes.Columns("Row Type").CellText(e.Row) = ROW_TYPE_AREA_TITLE)

            'get the highlight colors
            For i = 0 To tdbPanes.SelectedRows.Count - 1
                If tdbPanes.SelectedRows(i) = e.Row Then
                    'get highlight background and forecolor
                    oBrush = New SolidBrush(oSplt.SelectedStyle.BackColor)
                    oTextBrush = New SolidBrush(oSplt.SelectedStyle.ForeColor)
                    'get the font for the selected items in this column
                    oFont = oSplt.SelectedStyle.Font
                    'exit for
                    Exit For
                End If
            Next i

            'is this row highlighted?
            If oBrush Is Nothing Then
                'no, so get the base background and forecolors
                oBrush = New SolidBrush(oSplt.Style.BackColor)
                oTextBrush = New SolidBrush(oSplt.Style.ForeColor)
                oFont = oSplt.Style.Font
            End If

            'get the value to draw and the indent
            If bTitleRow Then
                'set the width and get the text
                sText = tdbPanes.Columns("Pane").CellText(e.Row)
                nIndent = 0
            ElseIf bAreaTitleRow Then
                'set the text and width
                sText = tdbPanes.Columns("Area").CellText(e.Row)
                nIndent = e.CellRect.Height
            Else
                'pass the raw text and indent
                sText = e.Text
                nIndent = e.CellRect.Height * 2
            End If

            'is this the color column?
            Select Case e.Column.Name

                Case "Priority"
                    'color the back ground
                    e.Graphics.FillRectangle(oBrush, e.CellRect.Left + nIndent, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                    'write the value
                    If Not bTitleRow And Not bAreaTitleRow Then
                        e.Graphics.DrawString(sText, oFont, oTextBrush, e.CellRect.Left + nIndent, e.CellRect.Y)
                    Else
                        ' Title text is drawn at an absolute x of nIndent rather than relative to
                        ' the cell. Titles then line up from the grid's left edge whatever column
                        ' they fall in.
                        e.Graphics.DrawString(sText, oFont, oTextBrush, nIndent, e.CellRect.Y)
                    End If
                    'draw the line
                    e.Graphics.DrawLine(oPen, e.CellRect.Left + nIndent, e.CellRect.Bottom - 1, e.CellRect.Right + nIndent, e.CellRect.Bottom - 1)

                Case "Criteria Rule"

                    e.Graphics.FillRectangle(oBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                    If bTitleRow = True Or bAreaTitleRow Then
                        'write the value
                        e.Graphics.DrawString(sText, oFont, oTextBrush, nIndent, e.CellRect.Y)
                    Else
                        'write the value
                        e.Graphics.DrawString(sText, oFont, oTextBrush, e.CellRect.Left, e.CellRect.Y)
                        'draw the line
                        e.Graphics.DrawLine(oPen, e.CellRect.Left, e.CellRect.Top, e.CellRect.Left, e.CellRect.Bottom - 1)
                    End If
                    'draw the line
                    e.Graphics.DrawLine(oPen, e.CellRect.Left, e.CellRect.Bottom - 1, e.CellRect.Right, e.CellRect.Bottom - 1)

                Case Else
                    'draw the next line if not color column or indented
                    If (bTitleRow = True Or bAreaTitleRow) Then
                        e.Graphics.FillRectangle(oBrush, e.CellRect)
                    Else
                        'draw the back color
                        If e.Column.Name = "Symbol" Then
                            e.Graphics.FillRectangle(oBrush, e.CellRect.Left, e.CellRect.Top, e.CellRect.Width, e.CellRect.Height)
                            'write the value
                            e.Graphics.DrawString(sText, oFont, oTextBrush, e.CellRect.Left, e.CellRect.Top)
                        Else
                            'draw the actual color
                            Dim oColorBrush As SolidBrush
                            ' A rule row's Color cell must hold an integer OLE colour. The text is
                            ' converted with CInt and then FromOle.
                            oColorBrush = New SolidBrush(ColorTranslator.FromOle(CInt(e.Text)))
                            'fill the rectangle with color
                            e.Graphics.FillRectangle(oColorBrush, e.CellRect)
                            'dispose of the color object
                            oColorBrush.Dispose()
                        End If
                        'draw the line
                        e.Graphics.DrawLine(oPen, e.CellRect.Left, e.CellRect.Top, e.CellRect.Left, e.CellRect.Bottom - 1)
                    End If
                    'draw the line
                    e.Graphics.DrawLine(oPen, e.CellRect.Left, e.CellRect.Bottom - 1, e.CellRect.Right, e.CellRect.Bottom - 1)


            End Select
            'dispose of the color brushes
            oTextBrush.Dispose()
            oBrush.Dispose()
            oPen.Dispose()
            ' Marks the cell as fully drawn so the grid does not paint its default content over
            ' it.
            e.Handled = True

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try


    End Sub

#Region "Criteria Library Menu Events"
    ''' <summary>
    ''' Also runs from the "Open Criteria Library..." menu item. While the dialog is open, each
    ''' insert raises InsertButtonClick and reaches InsertLibraryRule.
    ''' </summary>
    Private Sub ctlLibrary_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlLibrary.Click
        Const sPROC_NAME As String = "ctlLibrary_Click"
        'opens the criteria library
        Dim sLastError As String = String.Empty
        Try

            'open up the designer object
            Dim frmLibrary As New VTVBA80.frmCriteriaLibrary()

            'handle the insert event
            AddHandler frmLibrary.InsertButtonClick, New VTVBA80.frmCriteriaLibrary.InsertButtonClickEventHandler(AddressOf InsertLibraryRuleClick)

            'initialize
            frmLibrary.Initialize(False)
            'wait for the form to close and dispose of the object
            frmLibrary.ShowDialog()
            frmLibrary.Dispose()

            'remove the event handlers
            RemoveHandler frmLibrary.InsertButtonClick, AddressOf InsertLibraryRuleClick

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try
    End Sub
    ''' <summary>
    ''' The menu is rebuilt on every dropdown and cleared afterwards, so it lists the library as it
    ''' is at that moment.
    ''' </summary>
    Private Sub ctlLibrary_DropdownClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ctlLibrary.DropdownClick
        Const sPROC_NAME As String = "ctlLibrary_DropdownClick"
        'fills the context menu
        Dim oLibrary As VTVBA80.CNamedFormulaMgr
        Dim i As Integer
        Dim nTotal As Integer
        Dim oItem As MenuItem
        Dim sLastError As String = String.Empty
        Try

            'initialize variables
            oLibrary = VTVBA80.CNamedFormulaMgr.GetInstance
            oLibrary.Initialize()

            'get the library
            Dim colLibrary As SortedList = oLibrary.TechnicalFormulaCollection
            If Not colLibrary Is Nothing Then
                For i = 0 To colLibrary.Count - 1
                    'fill in the underlying contextmenu
                    oItem = mnuLibrary.MenuItems.Add(CType(colLibrary.GetByIndex(i), VTVBA80.CNamedFormula).FormulaName)
                    'add the event
                    AddHandler oItem.Click, AddressOf ClickLibraryItem
                Next i
            End If

            'add the separator (if necessary)
            If mnuLibrary.MenuItems.Count > 0 Then
                mnuLibrary.MenuItems.Add("-")
            End If

            'add the library menu item
            oItem = mnuLibrary.MenuItems.Add("Open Criteria Library...")
            AddHandler oItem.Click, AddressOf ctlLibrary_Click

            'perform the dropdown
            ctlLibrary.ShowContextMenu()

            'remove the event handlers
            nTotal = mnuLibrary.MenuItems.Count - 3
            For i = 0 To nTotal
                'remove the event
                oItem = mnuLibrary.MenuItems(i)
                RemoveHandler oItem.Click, AddressOf ClickLibraryItem
            Next i
            ' The last item is always the library opener added above.
            RemoveHandler mnuLibrary.MenuItems(mnuLibrary.MenuItems.Count - 1).Click, AddressOf ctlLibrary_Click

            'clear the menu
            mnuLibrary.MenuItems.Clear()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try

    End Sub
    Private Sub ClickLibraryItem(ByVal sender As Object, ByVal e As EventArgs)
        Const sPROC_NAME As String = "ClickLibraryItem"
        'handles the selection of an item in the menu
        Dim oItem As MenuItem
        Dim sLastError As String = String.Empty
        Try

            'insert the library rule into the grid
            oItem = CType(sender, MenuItem)
            InsertLibraryRule(oItem.Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try


    End Sub
    Private Sub InsertLibraryRuleClick(ByVal sender As Object, ByVal e As VTVBA80.NamedFormulaEventArgs)
        Const sPROC_NAME As String = "InsertLibraryRuleClick"
        'insert the new function into the grid
        Dim sLastError As String = String.Empty
        Try

            'add/edit rule with selected rule from library
            InsertLibraryRule(e.NamedFormula.FormulaName)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                        ex.StackTrace _
                        + vbNewLine + vbNewLine + _
                        "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                        sLastError, True)
        End Try

    End Sub
    ''' <summary>
    ''' "()" is appended so the formula name is inserted as a call. Row -1 is passed when no row is
    ''' selected.
    ''' </summary>
    Private Sub InsertLibraryRule(ByVal sRule As String)
        'insert the rule into the grid
        Dim nRow As Integer

        If tdbPanes.SelectedRows.Count > 0 Then
            nRow = tdbPanes.SelectedRows(0)
        Else
            nRow = -1
        End If

        'add/edit rule with selected rule from library
        AddEditRule(nRow, True, sRule & "()")

    End Sub
#End Region

#End Region

#Region "Methods"
    Private Sub InitTradesTab(ByVal oIni As VCheck.CIni)
        'get current template iterators and put them in Checkboxes
        chkPlotVotedSignals.Checked = moTemplate.PlotVotedSignals
        chkShowAllReinforcedSignals.Checked = moTemplate.ShowReinforcedSignals
        chkShowEntryDelays.Checked = moTemplate.ShowEntryDelays
        chkShowExitDelays.Checked = moTemplate.ShowExitDelays
        chkShowExitCodes.Checked = moTemplate.ShowExitCodes
        chkShowStops.Checked = moTemplate.ShowStops

        'we will use grid for color selection
        VTUtility80.CGrid.InitGrid(tdbStops)


        'Set up the list of all available stops
        If Not mdtStops Is Nothing Then
            mdtStops.Dispose()
        End If
        mdtStops = New DataTable

        'add columns to the stops data table
        mdtStops.Columns.Add("Stop", Type.GetType("System.String"))
        mdtStops.Columns.Add("ProgID", Type.GetType("System.String"))

        'Fill Data Table from ALL stops list to use to initialize the grid
        'NOTE: This is NOT a SQL statement but our private collection
        Dim i As Integer
        Dim sStop As String
        Dim sProgID As String
        mdtStops.BeginLoadData()
        ' mcolAllStops must be set before this call. Its key is the stop name and its value is the
        ' ProgID, so rows follow the list's key order.
        For i = 0 To mcolAllStops.Count - 1
            sProgID = CStr(mcolAllStops.GetByIndex(i))
            sStop = CStr(mcolAllStops.GetKey(i))
            mdtStops.Rows.Add(New String() {sStop, sProgID})
        Next
        mdtStops.EndLoadData()

        ' The grid's columns come from the table (the form's layout has none of its own), so they
        ' are locked once it is bound.
        tdbStops.DataSource = mdtStops
        tdbStops.Splits(0).DisplayColumns("Stop").Locked = True
        tdbStops.Splits(0).DisplayColumns("ProgID").Locked = True

        'Enable controls based on enabled flag
        StopsGridEnabled(moTemplate.ShowStops)

        'only enabled if we have a selected row in the stops grid
        cmdEditStop.Enabled = (moTemplate.ShowStops And tdbStops.SelectedRows.Count = 1)
        cmdEditFulcrum.Enabled = moTemplate.ShowStops
        lblPlotFulcrums.Enabled = moTemplate.ShowStops
        lblPlotFulcrums.Visible = goSecurity.AuthorizedFulcrumBlock
        cmdEditFulcrum.Visible = goSecurity.AuthorizedFulcrumBlock

        ' With the fulcrum controls hidden, the grid grows down to the button's bottom. For
        ' example, a grid bottom of 200 and a button bottom of 230 add 30.
        If Not goSecurity.AuthorizedFulcrumBlock Then
            'We need to change the tlbStops.Height so that the grid lines up with the edit button
            tdbStops.Height += cmdEditFulcrum.Bottom - tdbStops.Bottom
        End If

    End Sub

    Friend Sub UpdateTradesTab()
        ' Skipped during initialisation so that setting the checkboxes does not write back into
        ' the template.
        If mbInit Then Exit Sub
        VTBase80.modMain.goMouse.Busy()

        moTemplate.PlotVotedSignals = chkPlotVotedSignals.Checked


        moTemplate.ShowReinforcedSignals = chkShowAllReinforcedSignals.Checked
        moTemplate.ShowEntryDelays = chkShowEntryDelays.Checked
        moTemplate.ShowExitDelays = chkShowExitDelays.Checked
        moTemplate.ShowExitCodes = chkShowExitCodes.Checked
        moTemplate.ShowStops = chkShowStops.Checked

        'Enable controls based on enabled flag
        StopsGridEnabled(moTemplate.ShowStops)

        'only enabled if we have a selected row in the stops grid
        cmdEditStop.Enabled = moTemplate.ShowStops And tdbStops.SelectedRows.Count = 1
        cmdEditFulcrum.Enabled = moTemplate.ShowStops
        lblPlotFulcrums.Enabled = moTemplate.ShowStops
        ' The chart is redrawn only when the template reports a change.
        If moTemplate.Dirty Then
            moTemplate.Refresh()
        End If
        VTBase80.modMain.goMouse.Done()
    End Sub

    ''' <summary>
    ''' Edits the line styles of the selected stop. It needs stops shown and exactly one stop
    ''' selected.
    ''' </summary>
    Private Sub EditStop()
        'If stop is showing on chart edit what it looks like
        If Not moTemplate.ShowStops Then Exit Sub
        If tdbStops.SelectedRows.Count <> 1 Then Exit Sub

        'get ProgID (stop is key of the collection)
        Dim nBookmark As Integer
        Dim sProgID As String

        'Get the value of stop and ProgID in the current bookmark
        nBookmark = tdbStops.SelectedRows(0)
        sProgID = tdbStops.Columns("ProgID").CellText(nBookmark)

        Dim oStop As VTBase80.CPlottableBase

        'Create the plottable object
        oStop = VTVotingEngine80.CVotingEngineLib.CreatePlottableObject(sProgID)

        'If Plottable doesn't include lines, exit - nothing to format
        If oStop.NumLines = 0 Then
            MsgBox(VCheck.modLocalize.TL("%1 stop doesn't plot, so no line's styles can be edited.", oStop.Name), Microsoft.VisualBasic.MsgBoxStyle.Information, VCheck.modLocalize.TL("Edit Stop"))
            Exit Sub
        End If

        'Load line values from template into stop object
        moTemplate.LoadPlottable(oStop)

        'Show dialog and Pass in plot information
        Dim oDialog As New VTUtility80.frmPlottable
        oDialog.Initialize(oStop, False, True)
        oDialog.ShowDialog()
        oDialog.Dispose()

        'Save plottable values to template
        moTemplate.SavePlottable(oStop, False, True)
        moTemplate.Refresh()

        'terminate
        oStop.Dispose()

    End Sub

    ''' <summary>
    ''' Edits fulcrum plot settings through the same load, dialog and save sequence as EditStop. It
    ''' is saved whatever the dialog result.
    ''' </summary>
    Private Sub EditFulcrum()
        'If stop is showing on chart edit what it looks like
        If Not moTemplate.ShowStops Then Exit Sub
        Dim typFulcrumPlotInfo() As VTBase80.CPlottableBase.TypeFulcrumPlotInfo
        'Load line values from template into stop object
        moTemplate.LoadFulcrumPlotInfo(typFulcrumPlotInfo)

        'Show dialog and Pass in Fulcrum plot information
        Dim oDialog As New VTUtility80.frmPlottable
        oDialog.InitializeFulcrum(typFulcrumPlotInfo)
        oDialog.ShowDialog()
        oDialog.Dispose()

        'Save plottable values to template
        moTemplate.SaveFulcrumPlotInfo(typFulcrumPlotInfo)
        moTemplate.Refresh()

    End Sub

    Private Sub StopsGridEnabled(ByVal bEnabled As Boolean)
        'Enable or disable the data grid showing stops
        Const strTEXT_COL As String = "Stop"

        tdbStops.Enabled = bEnabled
        If bEnabled Then
            'Add the dropdown to the stop column
            VTUtility80.CGrid.EnableColumn(tdbStops, strTEXT_COL, False)
        Else

            'Remove all multiselected items
            moGridStops.ClearRowSelections()
            moGridStops.UpdateRowSelections(False)

            'Remove the dropdown from the stops grid
            VTUtility80.CGrid.DisableColumn(tdbStops, strTEXT_COL)

        End If

    End Sub

    Private Sub TradesCheckbox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkPlotVotedSignals.CheckedChanged, chkShowAllReinforcedSignals.CheckedChanged, chkShowEntryDelays.CheckedChanged, chkShowExitDelays.CheckedChanged, chkShowExitCodes.CheckedChanged, chkShowStops.CheckedChanged
        Const sPROC_NAME As String = "TradesCheckbox_CheckedChanged"
        'updates when clicked
        Dim sLastError As String = String.Empty
        Try

            UpdateTradesTab()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sLastError)

            'Unhandled error - trap it but let the user know there was a problem
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, _
                    ex.StackTrace _
                    + vbNewLine + vbNewLine + _
                    "NATIVE EXCEPTION INFO/STACK:" + vbNewLine + _
                    sLastError, True)
        End Try

    End Sub

    Private Sub TranslateForm_TradesTab()
        'translate the trades tab

        'trades tab
        tabTrades.Text = VCheck.modLocalize.TL("Trades")
        chkPlotVotedSignals.Text = VCheck.modLocalize.TL("Plot Voted Signals in Chart")
        chkShowAllReinforcedSignals.Text = VCheck.modLocalize.TL("Show All Reinforced Signals")
        chkShowEntryDelays.Text = VCheck.modLocalize.TL("Show Entry Delays")
        chkShowExitDelays.Text = VCheck.modLocalize.TL("Show Exit Delays")
        chkShowExitCodes.Text = VCheck.modLocalize.TL("Show Exit Codes")
        chkShowStops.Text = VCheck.modLocalize.TL("Plot Stops on Chart")
        cmdEditStop.Text = VCheck.modLocalize.TL("&Edit")

        'tool tips
        ToolTip1.SetToolTip(tabTrades, VCheck.modLocalize.TL("Trade information displayed in the chart."))
        ToolTip1.SetToolTip(chkPlotVotedSignals, VCheck.modLocalize.TL("Plot the signals from the voteline in the chart."))
        ToolTip1.SetToolTip(chkShowAllReinforcedSignals, VCheck.modLocalize.TL("Display all reinforced signals."))
        ToolTip1.SetToolTip(chkShowEntryDelays, VCheck.modLocalize.TL("Show entry delays in the voteline."))
        ToolTip1.SetToolTip(chkShowExitDelays, VCheck.modLocalize.TL("Show exit delays in the voteline."))
        ToolTip1.SetToolTip(chkShowExitCodes, VCheck.modLocalize.TL("Show exit codes in the voteline."))
        ToolTip1.SetToolTip(chkShowStops, VCheck.modLocalize.TL("Plot stops on the chart. "))
    End Sub

#End Region

End Class
