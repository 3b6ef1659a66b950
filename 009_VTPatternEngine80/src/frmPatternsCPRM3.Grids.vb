Option Strict Off
Option Explicit On

Imports VTPatterns80
Imports VTBase80
Imports C1.Win.C1TrueDBGrid
Imports VTUtility80

Partial Friend Class frmPatternsCPRM3
	Inherits VTBase80.frmBase
#Region "Pattern Enabling Codes"
    'Parameters: sPattern - name of the pattern
    '            sSubpattern - name of the subpattern
    '            nTerm - VT PK sTerm (short, medium, or long)
    'Returns:    True if the pattern is enabled.
    'Purpose:    Determine if a subpattern is enabled in the chart.

    Private Function IsPatternEnabled(ByVal sPattern As String, ByVal sSubPattern As String, ByVal nTerm As VTBase80.enuTerm) As Boolean
        Dim objPattern As CSubPatternSettings
        Dim objSubPattern As CPatternSettings
        Dim i As Integer
        For Each objSubPattern In matPatterns
            If objSubPattern.Pattern.UniqueID = sPattern Then
                For Each objPattern In objSubPattern.colSubPatterns.Values
                    If objPattern.Name = sSubPattern Then
                        If objPattern.Enabled = True Then
                            If objSubPattern.Pattern.UsesTerm Then
                                Select Case nTerm
                                    Case enuTerm.enuTermShort
                                        IsPatternEnabled = (objPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0
                                    Case enuTerm.enuTermMedium
                                        IsPatternEnabled = (objPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0
                                    Case enuTerm.enuTermLong
                                        IsPatternEnabled = (objPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0
                                    Case Else
                                        ' Continue For applies to the inner loop, so an
                                        ' unrecognised term moves on to the next subpattern. If no
                                        ' later subpattern matches, the function returns False.
                                        Continue For
                                End Select
                            Else
                                ' A pattern that does not use terms counts as enabled for every
                                ' term, provided the subpattern itself is enabled.
                                IsPatternEnabled = True
                            End If
                        Else
                            IsPatternEnabled = False
                        End If
                        ' The first subpattern whose name matches decides the result; later
                        ' entries with the same name are never examined.
                        Exit Function
                    End If
                Next objPattern
            End If
        Next objSubPattern
        ' An unknown pattern or subpattern name is treated as disabled.
        Return False
    End Function
#End Region

#Region "Display Pattern Statistics"
    'Parameters: none
    'Returns:    none
    'Purpose:    Display the pattern statistics in the header area of the form.

    Private Sub DisplayPatternStatistics()
        ' Without this authorization, the header labels keep whatever text they already have.
        If Not goSecurity.AuthorizedCPRM4 Then
            Exit Sub
        End If
        Dim nNumPatterns, nNumPatternTypes As Integer
        Dim objSettings As CPatternSettings
        Dim objSubSettings As CSubPatternSettings
        For Each objSettings In matPatterns
            If objSettings.bCPRM3 = True Then
                If objSettings.bEnabled = True Then
                    For Each objSubSettings In objSettings.colSubPatterns.Values
                        If objSubSettings.Enabled = True Then
                            If objSettings.Pattern.UsesTerm Then
                                If (objSubSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0 Then
                                    ' Each enabled term counts as its own pattern type, so a
                                    ' subpattern enabled for short and long adds 2.
                                    nNumPatternTypes += 1
                                    ' Stats slot 1 holds short-term results, 2 medium and 3 long.
                                    ' A subpattern with no stats entry still counts as a type but
                                    ' adds nothing to the found total.
                                    If mcolPatternStatResults.ContainsKey(objSubSettings.Name) Then nNumPatterns += mcolPatternStatResults.Item(objSubSettings.Name)(1).mtStats.mnNumPatterns '[MD-00784] 01/27/2010
                                End If
                                If (objSubSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0 Then
                                    nNumPatternTypes += 1
                                    If mcolPatternStatResults.ContainsKey(objSubSettings.Name) Then nNumPatterns += mcolPatternStatResults.Item(objSubSettings.Name)(2).mtStats.mnNumPatterns '[MD-00784] 01/27/2010
                                End If
                                If (objSubSettings.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0 Then
                                    nNumPatternTypes += 1
                                    If mcolPatternStatResults.ContainsKey(objSubSettings.Name) Then nNumPatterns += mcolPatternStatResults.Item(objSubSettings.Name)(3).mtStats.mnNumPatterns '[MD-00784] 01/27/2010
                                End If
                            Else
                                nNumPatternTypes += 1
                                ' Patterns without terms use slot 0, the combined figures.
                                If mcolPatternStatResults.ContainsKey(objSubSettings.Name) Then nNumPatterns += mcolPatternStatResults.Item(objSubSettings.Name)(0).mtStats.mnNumPatterns '[MD-00784] 01/27/2010
                            End If
                        End If
                    Next objSubSettings
                End If
            End If
        Next objSettings
        lblNumPatterns.Text = TL("Patterns Types: " & nNumPatternTypes.ToString)
        lblPatternsFound.Text = TL("Patterns Found: " & nNumPatterns.ToString)
    End Sub
#End Region

#Region "Translation"
    'Parameters: None
    'Returns:    None
    'Purpose:    Translate the form into another language.
    Protected Overrides Sub TranslateForm()
        Text = TL("Edit Pattern Settings")
        cmdReport.Text = TL("&Report")
        cmdApply.Text = TL("&Apply")
        cmdRestore.Text = TL("Restore")
        cmdEnableAll.Text = TL("Enable All")
        cmdEditPattern.Text = TL("&Edit")
        cmdClose.Text = TL("&Close")
        fraPatterns.Text = TL("Patterns to Display")
        optPatternVisibilityAll.Text = TL("&All")
        optPatternVisibilityRightEdge.Text = TL("&Right Edge Only")
        optPatternVisibilityMostRecent.Text = TL("&Most Recent")
        optPatternVisibilityNone.Text = TL("&None")
        fraTags.Text = TL("Tags to Display")
        optTagVisibilityAll.Text = TL("&All")
        optTagVisibilityRightEdge.Text = TL("&Right Edge Only")
        optTagVisibilityMostRecent.Text = TL("&Most Recent")
        optTagVisibilityNone.Text = TL("&None")
        fraAssistantDisplay.Text = TL("Assistant Display Settings")
        lblAssistantText.Text = TL("Assistant Text Color:")
        cmdChangeTextColor.Text = TL("&Change..")
        fraAnalyzeSettings.Text = TL("Analyze Settings")
        lblNumBarsToAnalyze.Text = TL("Number of Bars to Analyze:")
        lblAnalyzeBars.Text = TL("bars")
        ' "&&" shows a single ampersand in a Windows Forms caption, while a single "&" marks the
        ' following letter as the access key.
        fraRightEdge.Text = TL("Focus List && Charts Display Tolerance (Right Edge Only)")
        lblRightEdge.Text = TL("Display Patterns&&Tags Found Within Last:")
        chkDisplayForming.Text = TL("&Display Forming Patterns")
        lblDisplayBars.Text = TL("bars")
        fraFibonacci.Text = TL("Fibonacci Indicators to Display")
        chkFibST.Text = TL("S&hort")
        chkFibMT.Text = TL("M&edium")
        chkFibLT.Text = TL("L&ong")

        'UI Tooltips
        ToolTip1.SetToolTip(cmdEditPattern, TL("Edit the line styles of the selected pattern"))
        ToolTip1.SetToolTip(cmdApply, TL("Apply the filter to disable subpatterns."))
        ToolTip1.SetToolTip(cmdReport, TL("Show the full pattern report."))
        ToolTip1.SetToolTip(cmdRestore, TL("Restore enabled patterns."))
        ToolTip1.SetToolTip(cmdEnableAll, TL("Enable all subpatterns."))
        ToolTip1.SetToolTip(cmdClose, TL("Close the form"))
        ToolTip1.SetToolTip(chkPivotsST, TL("Display short term pivots in all charts."))
        ToolTip1.SetToolTip(chkPivotsMT, TL("Display medium term pivots in all charts."))
        ToolTip1.SetToolTip(chkPivotsLT, TL("Display long term pivots in all charts."))
        ToolTip1.SetToolTip(optPatternVisibilityAll, TL("Display all enabled patterns in the chart"))
        ToolTip1.SetToolTip(optPatternVisibilityRightEdge, TL("Display all patterns within the right edge of the chart."))
        ToolTip1.SetToolTip(optPatternVisibilityMostRecent, TL("Display the most recent occurrence of the pattern."))
        ToolTip1.SetToolTip(optPatternVisibilityNone, TL("Display the pattern only, when the mouse hovers over an a tag."))
        ToolTip1.SetToolTip(optTagVisibilityAll, TL("Display all tags for the enabled patterns in the chart"))
        ToolTip1.SetToolTip(optTagVisibilityRightEdge, TL("Display all tags within the right edge of the chart."))
        ToolTip1.SetToolTip(optTagVisibilityMostRecent, TL("Display the tag of the most recent occurrence of the pattern."))
        ToolTip1.SetToolTip(optTagVisibilityNone, TL("Don't display tags"))
        ToolTip1.SetToolTip(lblAssistantTextColor, TL("Color of assistant text."))
        ToolTip1.SetToolTip(txtRightEdge, TL("Enter the number of bars, which define the 'right edge'."))
        ToolTip1.SetToolTip(chkDisplayForming, TL("Check to display forming patterns."))
        ToolTip1.SetToolTip(chkFibST, TL("Turn on\off Fibonacci short term indicator."))
        ToolTip1.SetToolTip(chkFibMT, TL("Turn on\off Fibonacci medium term indicator."))
        ToolTip1.SetToolTip(chkFibLT, TL("Turn on\off Fibonacci long term indicator."))
    End Sub
#End Region

#Region "Initialize Grids"
    'Parameters: oIni      - Reference to the user's ini file.
    'Returns:    none
    'Purpose:    Initialize GridColoring and the column widths based on settings
    '            from the user's ini file.
    '[MD-00875] - Error: Failed to load tab structure from the license.
    Private Sub InitPatternsGrid(ByVal oIni As VCheck.CIni)
        ' The column names used below must match the names given to the DataTable columns in the
        ' Display...DataInGrid methods. Renaming a column there breaks these lookups.
        CGrid.InitGrid(tdbPatterns)
        moGridPatterns = New CGrid(tdbPatterns, CGrid.enuMultiSelect.enuMultiSelectSimple, False)
        ' The identifying columns are locked so that only the check columns can be edited, and
        ' UpdatePatternsTab copies those back.
        tdbPatterns.Splits(0).DisplayColumns("Pattern").Locked = True
        tdbPatterns.Splits(0).DisplayColumns("ProgID").Locked = True
        tdbPatterns.Splits(0).DisplayColumns("Index").Locked = True
        tdbPatterns.Splits(0).DisplayColumns("FL").Visible = False
        tdbPatterns.Splits(0).DisplayColumns("ProgID").Visible = False
        ' ProgID and Index stay in the data but are hidden. Index is needed to map rows back to
        ' matPatterns.
        tdbPatterns.Splits(0).DisplayColumns("Index").Visible = False
        CGrid.LoadGrid(oIni, tdbPatterns, New Integer() {50, 120, 50, 50, 1, 1})

        CGrid.InitGrid(tdbSubPatterns)
        moGridSubPatterns = New CGrid(tdbSubPatterns, CGrid.enuMultiSelect.enuMultiSelectExtended, False)
        tdbSubPatterns.Splits(0).DisplayColumns("Pattern").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("ProgID").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("Index").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("Code").Locked = True
        tdbSubPatterns.Splits(0).DisplayColumns("ProgID").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Index").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("SubIndex").Visible = False
        tdbSubPatterns.Splits(0).DisplayColumns("Code").Visible = False
        ' Widths are applied in column order, one for each of the ten columns added in
        ' DisplaySubPatternsDataInGrid.
        CGrid.LoadGrid(oIni, tdbSubPatterns, New Integer() {50, 25, 140, 50, 50, 50, 1, 1, 1, 1})


        CGrid.InitGrid(tdbStatistics)
        tdbStatistics.Splits(0).DisplayColumns("Description").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Term").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("#").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("HR").Locked = True '[MD-00784] Percent problems on Pattern Report
        tdbStatistics.Splits(0).DisplayColumns("PPT").Locked = True '[MD-00784] Percent problems on Pattern Report
        tdbStatistics.Splits(0).DisplayColumns("APR").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("ADD").Locked = True
        tdbStatistics.Splits(0).DisplayColumns("Description").Visible = False
        ' Seven widths, one for each column of the statistics table, in the order the columns are
        ' added.
        CGrid.LoadGrid(oIni, tdbStatistics, New Integer() {50, 50, 40, 50, 50, 50, 50})
    End Sub
#End Region

#Region "Display Patterns Data In Grid"
    'Parameters: none
    'Returns:    none
    'Purpose:    Dislay the pattern data in tdbPatterns.
    Private Sub DisplayPatternsDataInGrid()
        Dim i As Integer
        Dim objOldDataTable As System.Data.DataTable = mdtPatterns
        Dim objOldDataView As System.Data.DataView = mdvPatterns
        Dim nCurrentRowIndex As Integer = -1

        'Preserve any selected row in the original datatable
        If mdtPatterns IsNot Nothing Then
            nCurrentRowIndex = tdbPatterns.Row
        End If

        'Create a new datatable
        mdtPatterns = New System.Data.DataTable()
        mdvPatterns = New System.Data.DataView(mdtPatterns)

        'Add all the columns to the column collection
        mdtPatterns.Columns.Add("Enabled", Type.GetType("System.Boolean"))
        mdtPatterns.Columns.Add("Pattern", Type.GetType("System.String"))
        mdtPatterns.Columns.Add("FL", Type.GetType("System.Boolean"))
        mdtPatterns.Columns.Add("ProgID", Type.GetType("System.String"))
        mdtPatterns.Columns.Add("Index", Type.GetType("System.Int32"))

        'Add all the rows to the data collection.
        mdtPatterns.BeginLoadData()
        For i = 0 To matPatterns.Length - 1
            If matPatterns(i).bCPRM3 = True Then
                ' i is stored as Index so rows can be mapped back to matPatterns after sorting and
                ' after skipping patterns that are not bCPRM3.
                mdtPatterns.Rows.Add(matPatterns(i).bEnabled, matPatterns(i).oPlotInfo.Plottable.Name, matPatterns(i).bDisplayInFL, matPatterns(i).oPlotInfo.ProgID, i) '[MD-00719] - Duplicate Triangles  20090928	- changes to support new Show/Hide menu
            End If
        Next i
        mdtPatterns.EndLoadData()

        'Sort the data
        mdvPatterns.Sort = "Pattern ASC"

        'Display the data in tdbPatterns.
        tdbPatterns.SetDataBinding(mdvPatterns, "", True)

        'Clean up the resources
        If objOldDataTable IsNot Nothing Then
            ' The old table and view are disposed only after the grid is bound to the new view, so
            ' the grid is never left pointing at a disposed source.
            objOldDataTable.Dispose()
        End If
        If objOldDataView IsNot Nothing Then
            objOldDataView.Dispose()
        End If

        'If we preserved the row, go back to it now.
        If nCurrentRowIndex >= 0 Then
            ' This restores the same position, not the same pattern. With rows sorted by name,
            ' that is the same pattern as long as the set of bCPRM3 patterns has not changed.
            tdbPatterns.Row = nCurrentRowIndex
        End If
        ' Editing works on one pattern, so the button is enabled only when exactly one row is
        ' selected.
        cmdEditPattern.Enabled = (tdbPatterns.SelectedRows.Count = 1)
    End Sub
#End Region

#Region "Display SubPatterns Data In Grid"
    'Parameters: none
    'Returns:    none
    'Purpose:    Display the subpatterns contained by the selected pattern.
    Private Sub DisplaySubPatternsDataInGrid(ByVal nIndex As Integer)
        Dim bUsesTerm As Boolean
        Dim objOldDataTable As System.Data.DataTable = mdtSubPatterns
        Dim objOldDataView As System.Data.DataView = mdvSubPatterns
        Dim nCurrentRowIndex As Integer = -1

        '[MD-00719] - Duplicate Triangles  20090928 - changes to support new Show/Hide menu
        'If the same subpattern is being displayed
        'we don't need to update its contents
        If mdtSubPatterns IsNot Nothing _
        AndAlso mdtSubPatterns.Rows.Count > 0 _
        AndAlso CInt(mdtSubPatterns.Rows(0).Item("Index")) = nIndex Then
            ' Only the first row's Index is compared. An empty table is therefore always rebuilt,
            ' and changes made to matPatterns while the same pattern stays shown are not reloaded
            ' here.
            Exit Sub
        End If

        'Preserve any selected row in the original datatable
        If mdtSubPatterns IsNot Nothing Then
            nCurrentRowIndex = tdbSubPatterns.Row
        End If

        'Create a new datatable
        mdtSubPatterns = New System.Data.DataTable()
        mdvSubPatterns = New System.Data.DataView(mdtSubPatterns)

        'Add all the columns to the column collection
        mdtSubPatterns.Columns.Add("Enabled", Type.GetType("System.Boolean"))
        mdtSubPatterns.Columns.Add("Pattern", Type.GetType("System.String"))
        mdtSubPatterns.Columns.Add("FL", Type.GetType("System.Boolean"))
        mdtSubPatterns.Columns.Add("Short", Type.GetType("System.Boolean"))
        mdtSubPatterns.Columns.Add("Medium", Type.GetType("System.Boolean"))
        mdtSubPatterns.Columns.Add("Long", Type.GetType("System.Boolean"))
        mdtSubPatterns.Columns.Add("ProgID", Type.GetType("System.String"))
        mdtSubPatterns.Columns.Add("Index", Type.GetType("System.Int32"))
        mdtSubPatterns.Columns.Add("SubIndex", Type.GetType("System.Int32"))
        mdtSubPatterns.Columns.Add("Code", Type.GetType("System.String"))

        'If only a pattern was selected, display its subpatterns.
        If nIndex >= 0 Then
            bUsesTerm = matPatterns(nIndex).Pattern.UsesTerm
        End If
        tdbSubPatterns.Splits(0).DisplayColumns("Short").Visible = bUsesTerm
        tdbSubPatterns.Splits(0).DisplayColumns("Medium").Visible = bUsesTerm
        tdbSubPatterns.Splits(0).DisplayColumns("Long").Visible = bUsesTerm
        chkShort.Visible = bUsesTerm
        chkMedium.Visible = bUsesTerm
        chkLong.Visible = bUsesTerm
        ' A negative index leaves the table empty and hides the term columns and checkboxes.
        If nIndex >= 0 Then
            Dim nSubIndex As Integer
            Dim objSubPattern As CSubPatternSettings
            mdtSubPatterns.BeginLoadData()

            For Each objSubPattern In matPatterns(nIndex).colSubPatterns.Values
                If matPatterns(nIndex).Pattern.SubPatternVisible(objSubPattern.PatternCode) = True Then
                    ' When the pattern does not use terms, each term cell is written as 1.
                    ' UpdateSubPatterns then stores all three terms (1 + 2 + 4 = 7) for such
                    ' subpatterns.
                    mdtSubPatterns.Rows.Add(objSubPattern.Enabled, objSubPattern.Name, objSubPattern.DisplayInFL, IIf(bUsesTerm = True And (objSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) = 0, 0, 1), IIf(bUsesTerm = True And (objSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) = 0, 0, 1), IIf(bUsesTerm = True And (objSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) = 0, 0, 1), matPatterns(nIndex).oPlotInfo.ProgID, nIndex, nSubIndex, objSubPattern.PatternCode)
                    ' nSubIndex counts only visible subpatterns, so SubIndex equals the row's
                    ' position in mdtSubPatterns in insertion order. UpdateCheckboxInRow relies on
                    ' this to address table rows directly.
                    nSubIndex += 1
                End If
            Next objSubPattern
            mdtSubPatterns.EndLoadData()
        End If

        'Sort the data
        mdvSubPatterns.Sort = "Pattern ASC"

        'Display the data in tdbSubPatterns.
        tdbSubPatterns.SetDataBinding(mdvSubPatterns, "", True)

        'Clean up the resources
        If objOldDataTable IsNot Nothing Then
            objOldDataTable.Dispose()
        End If
        If objOldDataView IsNot Nothing Then
            objOldDataView.Dispose()
        End If

        'If we preserved the row, go back to it now.
        If nCurrentRowIndex >= 0 AndAlso nCurrentRowIndex < tdbSubPatterns.RowCount Then
            ' The bound check is needed because the newly shown pattern may have fewer subpatterns
            ' than the row position kept from the previous table.
            tdbSubPatterns.Row = nCurrentRowIndex
        End If
    End Sub
#End Region

#Region "Display Pattern Statistics Data In Grid"
    'Parameters: none
    'Returns:    none
    'Purpose:    Display the pattern statistics associated with the selected pattern.
    Private Sub DisplayPatternStatsDataInGrid(ByVal sDescription As String)
        Dim objOldDataTable As System.Data.DataTable = mdtStatistics
        Dim objOldDataView As System.Data.DataView = mdvStatistics
        Dim nCurrentRowIndex As Integer = -1

        '[MD-00719] - Duplicate Triangles  20090928 - changes to support new Show/Hide menu
        'If the same subpattern is being displayed
        'we don't need to update its contents
        If mdtStatistics IsNot Nothing _
        AndAlso mdtStatistics.Rows.Count > 0 _
        AndAlso CStr(mdtStatistics.Rows(0).Item("Description")) = sDescription Then
            ' The first row's Description identifies what is shown, so an empty result table is
            ' rebuilt on every call.
            Exit Sub
        End If

        'Preserve any selected row in the original datatable
        If mdtStatistics IsNot Nothing Then
            nCurrentRowIndex = tdbStatistics.Row
        End If

        'Create a new datatable
        mdtStatistics = New System.Data.DataTable()
        mdvStatistics = New System.Data.DataView(mdtStatistics)

        'Add all the columns to the column collection
        mdtStatistics.Columns.Add("Term", Type.GetType("System.String"))
        mdtStatistics.Columns.Add("#", Type.GetType("System.Int32"))
        mdtStatistics.Columns.Add("PPT", Type.GetType("System.Double"))
        mdtStatistics.Columns.Add("HR", Type.GetType("System.Double"))
        mdtStatistics.Columns.Add("APR", Type.GetType("System.Double"))
        mdtStatistics.Columns.Add("ADD", Type.GetType("System.Double"))
        mdtStatistics.Columns.Add("Description", Type.GetType("System.String"))

        If sDescription.Length = 0 OrElse Not mcolPatternStatResults.ContainsKey(sDescription) Then
            mdtStatistics.Rows.Clear()
        Else
            Dim objTypeStats() As TypePatternStatResults = mcolPatternStatResults.Item(sDescription)
            mdtStatistics.BeginLoadData()
            ' The "All" row is shown only when the term checkboxes are visible, and
            ' DisplaySubPatternsDataInGrid sets that visibility. That method must run first for
            ' the current pattern.
            If chkLong.Visible Then
                ' Figures are rounded to two places for display, e.g. 61.2849 becomes 61.28.
                mdtStatistics.Rows.Add("All", objTypeStats(0).mtStats.mnNumPatterns, Math.Round(objTypeStats(0).mtStats.mfPPT, 2), Math.Round(objTypeStats(0).mtStats.mfHR, 2), Math.Round(objTypeStats(0).mtStats.mfAPR, 2), Math.Round(objTypeStats(0).mtStats.mfWDD, 2), sDescription)
            End If
            ' Slot 0 holds the combined figures and slots 1, 2 and 3 hold short, medium and long.
            ' An array with a single entry yields at most the "All" row, and term rows with zero
            ' occurrences are left out.
            If objTypeStats.Length > 1 Then
                If objTypeStats(1).mtStats.mnNumPatterns > 0 Then
                    mdtStatistics.Rows.Add("Short", objTypeStats(1).mtStats.mnNumPatterns, Math.Round(objTypeStats(1).mtStats.mfPPT, 2), Math.Round(objTypeStats(1).mtStats.mfHR, 2), Math.Round(objTypeStats(1).mtStats.mfAPR, 2), Math.Round(objTypeStats(1).mtStats.mfWDD, 2), sDescription)
                End If
                If objTypeStats(2).mtStats.mnNumPatterns > 0 Then
                    mdtStatistics.Rows.Add("Medium", objTypeStats(2).mtStats.mnNumPatterns, Math.Round(objTypeStats(2).mtStats.mfPPT, 2), Math.Round(objTypeStats(2).mtStats.mfHR, 2), Math.Round(objTypeStats(2).mtStats.mfAPR, 2), Math.Round(objTypeStats(2).mtStats.mfWDD, 2), sDescription)
                End If
                If objTypeStats(3).mtStats.mnNumPatterns > 0 Then
                    mdtStatistics.Rows.Add("Long", objTypeStats(3).mtStats.mnNumPatterns, Math.Round(objTypeStats(3).mtStats.mfPPT, 2), Math.Round(objTypeStats(3).mtStats.mfHR, 2), Math.Round(objTypeStats(3).mtStats.mfAPR, 2), Math.Round(objTypeStats(3).mtStats.mfWDD, 2), sDescription)
                End If
            End If
            mdtStatistics.EndLoadData()
        End If

        'Bind it to the grid
        tdbStatistics.SetDataBinding(mdtStatistics, "", True)

        'Clean up the resources
        If objOldDataTable IsNot Nothing Then
            objOldDataTable.Dispose()
        End If
        If objOldDataView IsNot Nothing Then
            objOldDataView.Dispose()
        End If
    End Sub
#End Region

#Region "Update Patterns Tab"
    'Parameters: none
    'Returns:    none
    'Purpose:    Update the enabled settings associated with the patterns tab based
    '            on the contents of mdtPatterns.   This table should be considered
    '            the master.
    Private Sub UpdatePatternsTab()
        Dim i, nRow As Integer
        Dim nIndex As Integer

        ' Busy must be paired with the Done call at the end of this method.
        goMouse.Busy()


        'Update the matPatterns array
        For i = 0 To mdtPatterns.Rows.Count - 1
            ' The view is sorted by name, so each row carries its position in matPatterns in the
            ' Index column, and write-back goes through that rather than through row order.
            nIndex = mdtPatterns.Rows.Item(i)("Index")

            matPatterns(nIndex).bEnabled = mdtPatterns.Rows.Item(i)("Enabled")
            '[MD-00719] - Duplicate Triangles  20090928  changes to support new Show/Hide menu
            matPatterns(nIndex).bDisplayInFL = mdtPatterns.Rows.Item(i)("FL")
        Next i
        ' The selection may have changed along with the check boxes, so the Edit button state is
        ' refreshed here too.
        cmdEditPattern.Enabled = (tdbPatterns.SelectedRows.Count = 1)
        'Update the labels at the top of the form.
        DisplayPatternStatistics()

        goMouse.Done()
    End Sub
#End Region

#Region "Update Subtypes Tab"
    'Parameters: none
    'Returns:    none
    'Purpose:    Update the enabled settings associated with the subpatterns tab based
    '            on the contents of mdtSubPatterns.  This table should be considered
    '            the master.
    Private Sub UpdateSubPatterns()

        Dim i, nRow As Integer
        Dim nIndex As Integer
        Dim sCode As String
        Dim nTerm As CPatternPlotManager.enuPatternTerm

        goMouse.Busy()


        'Update the matPatterns array
        For i = 0 To mdtSubPatterns.Rows.Count - 1
            nIndex = mdtSubPatterns.Rows(i)("Index")
            sCode = mdtSubPatterns.Rows(i)("Code")
            ' colSubPatterns is looked up by the subpattern code held in the hidden Code column,
            ' not by name or row position.
            matPatterns(nIndex).colSubPatterns(sCode).Enabled = mdtSubPatterns.Rows(i)("Enabled")
            '[MD-00719] - Duplicate Triangles  20090928	- changes to support new Show/Hide menu
            matPatterns(nIndex).colSubPatterns(sCode).DisplayInFL = mdtSubPatterns.Rows(i)("FL")
            ' The sum assumes the short, medium and long term flags are 1, 2 and 4. For example,
            ' Short and Long checked give 1 + 4 = 5.
            nTerm = TIIf(CBool(mdtSubPatterns.Rows(i)("Short")), 1, 0) + TIIf(CBool(mdtSubPatterns.Rows(i)("Medium")), 2, 0) + TIIf(CBool(mdtSubPatterns.Rows(i)("Long")), 4, 0)
            matPatterns(nIndex).colSubPatterns(sCode).PatternTerm = nTerm
        Next i
        goMouse.Done()
    End Sub
#End Region

#Region "Update Checkbox In Row"
    'Parameters: sField - the field to update.
    '            bChecked - set the selected field to this checked value.
    'Returns:    none
    'Purpose:    Set the selected field to a value of bChecked for all rows.
    Private Sub UpdateCheckboxInRow(ByVal sField As String, ByVal bChecked As Boolean)
        Dim i As Integer
        Dim nRow As Integer

        'Update all of the selected rows
        If mdtSubPatterns Is Nothing Then Exit Sub
        For i = 0 To tdbSubPatterns.SelectedRows.Count - 1
            ' Selected rows are positions in the name-sorted grid, not in the table, so the table
            ' row is found through the SubIndex cell rather than by the selected position.
            nRow = tdbSubPatterns.Columns("SubIndex").CellValue(tdbSubPatterns.SelectedRows(i))
            mdtSubPatterns.Rows(nRow).Item(sField) = bChecked
        Next i

        'Accept the changes and ripple them through the data collection
        mdtSubPatterns.AcceptChanges()

        'Now update the data collection and pattern statics
        UpdateSubPatterns()
        ' The header counts depend on the enabled flags and terms just written, so they are
        ' recalculated after the write-back.
        DisplayPatternStatistics()
    End Sub
#End Region

#Region "Utility Functions"
    'Parameters: nTerm - a VT PK sTerm 
    'Returns:    Stringified version of the VT PK sTerm.
    'Purpose:    Convert the VT PK sTerm into a string.

    Private Function TermToString(ByVal nTerm As CPatternPlotManager.enuPatternTerm) As String
        TermToString = ""
        ' Flags are appended in S, M, L order. For example, short and long give "SL", and no flags
        ' give "(none)".
        If (nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) = CPatternPlotManager.enuPatternTerm.enuPatternTermShort Then
            TermToString = TermToString & "S"
        End If
        If (nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) = CPatternPlotManager.enuPatternTerm.enuPatternTermMedium Then
            TermToString = TermToString & "M"
        End If
        If (nTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) = CPatternPlotManager.enuPatternTerm.enuPatternTermLong Then
            TermToString = TermToString & "L"
        End If
        If TermToString.Length = 0 Then
            TermToString = "(none)"
        End If
    End Function

    'Parameters: sTerm - VT PK sTerm string. A malformed string returns the SML sTerm.
    'Returns:    VT PK sTerm.
    'Purpose:    Convert from a VT PK sTerm string into the VT PK sTerm enumeration.

    Private Function StringToTerm(ByVal sTerm As String) As CPatternPlotManager.enuPatternTerm
        Dim nOriginal As CPatternPlotManager.enuPatternTerm
        ' Each term value from Off to SML is rendered and compared case-insensitively, so "sl"
        ' matches the same value as "SL".
        For nOriginal = CPatternPlotManager.enuPatternTerm.enuPatternTermOff To CPatternPlotManager.enuPatternTerm.enuPatternTermSML
            If StrComp(TermToString(nOriginal), sTerm, CompareMethod.Text) = 0 Then
                StringToTerm = nOriginal
                Exit Function
            End If
        Next
        ' Any string with no match falls back to SML. This includes letters in another order such
        ' as "LS", which TermToString never produces.
        StringToTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML
    End Function
#End Region

End Class
