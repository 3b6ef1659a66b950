' Gives the pattern-settings form its visibility and setup logic. Initialize loads the caller's
' settings into the controls, and GetDisplaySettings reads the controls back into ByRef
' parameters, so the two form a round trip. When goSecurity.AuthorizedCPRM4 is set, Initialize
' also copies the per-pattern settings and builds per-description statistics through
' CalculatePatternStatistics. Without that flag, it shrinks the form and hides the statistics and
' filter frames instead. The event handlers keep the five sub-pattern checkboxes in step with the
' selected row of mdtSubPatterns, and they call EnableRightEdge whenever a visibility option
' changes.
#Region " Option Statements "

Option Strict On
Option Explicit On

#End Region

Imports System.ComponentModel
Imports VTBase80.CPatternBase
Imports System.Math
Imports VTBase80
Imports VTDataStoreAPI80
Imports VTPatterns80
Imports C1.Win.C1TrueDBGrid
Imports VTUtility80
Imports System.Runtime.InteropServices
Imports VTReportingEngine80

Partial Friend Class frmPatternsCPRM3
    Inherits frmBase

#Region " Event Procedures "

    ''' <summary>
    ''' Loads the five checkboxes from the mdtSubPatterns row behind the first selected grid row. It
    ''' also refreshes the statistics grid for that row's pattern when CPRM4 is authorized. Any
    ''' missing selection, empty SubIndex or out-of-range index exits quietly and leaves the
    ''' checkboxes as they were.
    ''' </summary>
    Private Sub moGridSubPatterns_SelectionChanged() Handles moGridSubPatterns.SelectionChanged

        Dim sNativeError As String = String.Empty
        Dim nRow As Integer
        Dim sSubIndex As String

        Try
            ' With no selection, SelectedRows.Item(0) would throw, so the method returns before
            ' touching the grid.
            If tdbSubPatterns.SelectedRows.Count < 1 Then Exit Sub

            nRow = tdbSubPatterns.SelectedRows.Item(0)
            ' The grid's row position is discarded in favour of the SubIndex cell value. That
            ' value indexes mdtSubPatterns directly, so the lookup does not depend on the order
            ' the grid shows rows in.
            sSubIndex = CStr(tdbSubPatterns.Columns.Item("SubIndex").CellValue(tdbSubPatterns.SelectedRows.Item(0)))
            If sSubIndex.Length = 0 Then Exit Sub
            nRow = CInt(sSubIndex)

            ' Example: with 5 rows in mdtSubPatterns, a SubIndex of 5 or -1 fails this check and
            ' nothing is loaded.
            If nRow < 0 OrElse nRow >= mdtSubPatterns.Rows.Count Then Exit Sub

            ' Setting Checked in code raises CheckedChanged but not Click. Because the checkbox
            ' handlers below listen to Click, loading a row here does not write the same values
            ' straight back into the table.
            chkEnabled.Checked = CBool(mdtSubPatterns.Rows.Item(nRow).Item("Enabled"))
            chkFL.Checked = CBool(mdtSubPatterns.Rows.Item(nRow).Item("FL"))
            chkShort.Checked = CBool(mdtSubPatterns.Rows.Item(nRow).Item("Short"))
            chkMedium.Checked = CBool(mdtSubPatterns.Rows.Item(nRow).Item("Medium"))
            chkLong.Checked = CBool(mdtSubPatterns.Rows.Item(nRow).Item("Long"))

            If goSecurity.AuthorizedCPRM4 Then
                Call DisplayPatternStatsDataInGrid(CStr(mdtSubPatterns.Rows.Item(nRow).Item("Pattern")))
            End If

        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            ' Only exceptions for which FilterNativeException returns True reach this handler; any
            ' others propagate to the caller. The sNativeError text is passed to the filter first
            ' and is then appended to the stack trace in the log entry.
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Every pattern and tag visibility option calls EnableRightEdge, whichever option changed.
    ''' Initialize sets these Checked properties too, so EnableRightEdge also runs during setup
    ''' whenever a value actually changes.
    ''' </summary>
    Private Sub optPatternVisibilityRightEdge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPatternVisibilityRightEdge.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optPatternVisibilityAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPatternVisibilityAll.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optPatternVisibilityMostRecent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPatternVisibilityMostRecent.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optPatternVisibilityNone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optPatternVisibilityNone.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' The tag group mirrors the pattern group: each of its four handlers does the same single
    ''' call, so they differ only in the control that raises them.
    ''' </summary>
    Private Sub optTagVisibilityAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTagVisibilityAll.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optTagVisibilityRightEdge_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTagVisibilityRightEdge.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optTagVisibilityMostRecent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTagVisibilityMostRecent.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub optTagVisibilityNone_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optTagVisibilityNone.CheckedChanged

        Dim sNativeError As String = String.Empty

        Try
            Call EnableRightEdge()
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the checkbox state into the "Enabled" column of the current row through
    ''' UpdateCheckboxInRow. The FL, Short, Medium and Long handlers below do the same for their own
    ''' columns. Click fires only on user interaction, not on the programmatic loads done by the
    ''' selection handler.
    ''' </summary>
    Private Sub chkEnabled_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkEnabled.Click

        Dim sNativeError As String = String.Empty

        Try
            Call UpdateCheckboxInRow("Enabled", chkEnabled.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub chkFL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFL.Click

        Dim sNativeError As String = String.Empty

        Try
            Call UpdateCheckboxInRow("FL", chkFL.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub chkShort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShort.Click

        Dim sNativeError As String = String.Empty

        Try
            Call UpdateCheckboxInRow("Short", chkShort.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub chkMedium_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMedium.Click

        Dim sNativeError As String = String.Empty

        Try
            Call UpdateCheckboxInRow("Medium", chkMedium.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

    Private Sub chkLong_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkLong.Click

        Dim sNativeError As String = String.Empty

        Try
            Call UpdateCheckboxInRow("Long", chkLong.Checked)
        Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeError)
            Call modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeError, True)
        End Try

    End Sub

#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Must be called before the form is shown. It stores the pattern array and settings path,
    ''' applies the CPRM4-only layout or statistics, and restores the saved position. It then fills
    ''' the patterns grid and sets every display control from the arguments. GetDisplaySettings
    ''' later reads the same controls back.
    ''' </summary>
    Friend Sub Initialize(ByVal sSettingsPath As String, _
                          ByVal atPatterns As CPatternSettings(), _
                          ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, _
                          ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility, _
                          ByVal nBarsToRun As Integer, _
                          ByVal nRightEdge As Integer, _
                          ByVal nPivotTerm As enuTerm, _
                          ByVal bDisplayForming As Boolean, _
                          ByVal nAssistantTextColor As Integer, _
                          ByVal bFibonacciST As Boolean, _
                          ByVal bFibonacciMT As Boolean, _
                          ByVal bFibonacciLT As Boolean, _
                          ByVal nMinPatterns As Integer, _
                            ByVal fMinPPT As Single, _
                            ByVal fMinHR As Single, _
                            ByVal fMinAPR As Single, _
                            ByVal fMaxADD As Single, _
                          ByVal bFilterAll As Boolean, _
                          ByVal nPeriodicity As enuPeriodicity, _
                            ByVal nCompression As Short)

        Dim oIni As New CIni(sSettingsPath, "Ini")
        Dim tSubPatternSettings As CSubPatternSettings
        Dim nPat As Integer

        ' matPatterns keeps the caller's array itself, not a copy. matPatternsCopy below is built
        ' as separate objects.
        matPatterns = atPatterns
        msSettingsPath = sSettingsPath

        Dim screenSize As Rectangle = System.Windows.Forms.Screen.GetBounds(Me)

        If goSecurity.AuthorizedCPRM4 Then

            ' Every slot gets a new CPatternSettings. Only entries whose bCPRM3 is True have their
            ' flags and sub-patterns copied, so the other slots keep default values.
            ReDim matPatternsCopy(matPatterns.Length - 1)

            For nPat = 0 To matPatterns.Length - 1
                matPatternsCopy(nPat) = New CPatternSettings
                If matPatterns(nPat).bCPRM3 = True Then
                    matPatternsCopy(nPat).bEnabled = matPatterns(nPat).bEnabled
                    matPatternsCopy(nPat).bDisplayInFL = matPatterns(nPat).bDisplayInFL
                    ' Each sub-pattern is re-created under its PatternCode key, and only Enabled,
                    ' DisplayInFL and PatternTerm are carried over. Any other field of
                    ' CSubPatternSettings keeps the default value of a new instance.
                    For Each tSubPatternSettings In matPatterns(nPat).colSubPatterns.Values
                        matPatternsCopy(nPat).colSubPatterns.Add(tSubPatternSettings.PatternCode, New CSubPatternSettings)
                        matPatternsCopy(nPat).colSubPatterns(tSubPatternSettings.PatternCode).Enabled = matPatterns(nPat).colSubPatterns(tSubPatternSettings.PatternCode).Enabled
                        matPatternsCopy(nPat).colSubPatterns(tSubPatternSettings.PatternCode).DisplayInFL = matPatterns(nPat).colSubPatterns(tSubPatternSettings.PatternCode).DisplayInFL
                        matPatternsCopy(nPat).colSubPatterns(tSubPatternSettings.PatternCode).PatternTerm = matPatterns(nPat).colSubPatterns(tSubPatternSettings.PatternCode).PatternTerm
                    Next
                End If
            Next

            ' Statistics are computed only after the copy exists, and they are displayed
            ' immediately afterwards.
            Call CalculatePatternStatistics(nPeriodicity, nCompression)
            Call DisplayPatternStatistics()
        Else
            'We need to do the following because in CPRM3 and earlier,
            'we start with a larger form. To handle that, we need to adjust the positions of the
            'controls back to where they were in earlier versions, so that they fit on this
            'form. We also want to make sure to hide any extraneous parts of this version
            'that should not be seen in prior versions. So here we are making sure that we 
            'hide any parts of this form having to do with CP 4.0 stuff, or at least
            'moving it down to the bottom of the form.
            Me.Height = Me.Height - (fraStats.Height - fraAnalyzeSettings.Height)
            ' Six frames move up by the height of the hidden statistics frame. Example: if
            ' fraStats is 200 high and fraAnalyzeSettings is 80 high, the form loses 120, and each
            ' of these frames rises by 200.
            fraPatterns.Top = fraPatterns.Top - fraStats.Height
            fraTags.Top = fraTags.Top - fraStats.Height
            fraRightEdge.Top = fraRightEdge.Top - fraStats.Height
            fraAssistantDisplay.Top = fraAssistantDisplay.Top - fraStats.Height
            fraPivots.Top = fraPivots.Top - fraStats.Height
            fraFibonacci.Top = fraFibonacci.Top - fraStats.Height

            fraStats.Visible = False
            fraFilter.Visible = False

            ' fraAnalyzeSettings is moved down below the patterns and pivots frames, with a
            ' 16-unit gap. Example: with heights of 150 and 60, it moves down by 226.
            fraAnalyzeSettings.Top = fraAnalyzeSettings.Top + (fraPatterns.Height + fraPivots.Height + 16)
            cmdEnableAll.Visible = False
        End If

        ' Runs after the layout changes, so Me.Size is the adjusted size. The screen's top-left
        ' corner is passed in as the position to use when none is saved.
        Call oIni.RestoreFormPosition(Me, New Point(screenSize.X, screenSize.Y), Me.Size)

        ' oIni is still needed by InitPatternsGrid, which is why it is disposed only after the
        ' grid has been filled.
        Call InitPatternsGrid(oIni)
        Call DisplayPatternsDataInGrid()
        Call oIni.Dispose()

        ' A visibility value outside these four cases leaves all tag options unchecked.
        ' GetDisplaySettings then reports RightEdge for that group.
        Select Case nAssistantVisibility
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
                optTagVisibilityAll.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
                optTagVisibilityRightEdge.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
                optTagVisibilityMostRecent.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
                optTagVisibilityNone.Checked = True

        End Select

        Select Case nPatternVisibility
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
                optPatternVisibilityAll.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
                optPatternVisibilityRightEdge.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
                optPatternVisibilityMostRecent.Checked = True

            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
                optPatternVisibilityNone.Checked = True

        End Select

        ' Only the box matching the term is checked. Any other term clears all three, and
        ' GetDisplaySettings maps that back to enuTermNone.
        Select Case nPivotTerm
            Case enuTerm.enuTermShort
                chkPivotsST.Checked = True
            Case enuTerm.enuTermMedium
                chkPivotsMT.Checked = True
            Case enuTerm.enuTermLong
                chkPivotsLT.Checked = True
            Case Else
                chkPivotsST.Checked = False
                chkPivotsMT.Checked = False
                chkPivotsLT.Checked = False
        End Select

        txtBarsToRun.Text = nBarsToRun.ToString
        txtRightEdge.Text = nRightEdge.ToString
        chkDisplayForming.Checked = bDisplayForming
        ' The stored colour is a Win32 colour integer. FromWin32 here and ToWin32 in
        ' GetDisplaySettings convert it both ways.
        lblAssistantTextColor.BackColor = ColorTranslator.FromWin32(nAssistantTextColor)
        chkFibST.Checked = bFibonacciST
        chkFibMT.Checked = bFibonacciMT
        chkFibLT.Checked = bFibonacciLT

        ' The filter text boxes are filled only for CPRM4. GetDisplaySettings reads them under the
        ' same condition, so unauthorized users never change these values.
        If goSecurity.AuthorizedCPRM4 Then

            txtMinNum.Text = nMinPatterns.ToString
            txtMinPPT.Text = fMinPPT.ToString
            txtMinHR.Text = fMinHR.ToString
            txtMinAPR.Text = fMinAPR.ToString
            txtMaxADD.Text = fMaxADD.ToString

            chkFilterAll.Checked = bFilterAll
        End If

    End Sub

    ''' <summary>
    ''' Overwrites each ByRef argument from the form's controls. Numeric fields whose text is not
    ''' numeric, or is out of range, leave the caller's existing value untouched, so callers should
    ''' pass in the current settings.
    ''' </summary>
    Friend Sub GetDisplaySettings(ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, _
                          ByRef nPatternVisibility As CPatternPlotManager.enuPatternVisibility, _
                          ByRef nBarsToRun As Integer, _
                          ByRef nRightEdge As Integer, _
                          ByRef nPivotTerm As enuTerm, _
                          ByRef bDisplayForming As Boolean, _
                          ByRef nAssistantTextColor As Integer, _
                          ByRef bFibonacciST As Boolean, _
                          ByRef bFibonacciMT As Boolean, _
                          ByRef bFibonacciLT As Boolean, _
                            ByRef nMinPatterns As Integer, _
                            ByRef fMinPPT As Single, _
                            ByRef fMinHR As Single, _
                            ByRef fMinAPR As Single, _
                            ByRef fMaxADD As Single, _
                          ByRef bFilterAll As Boolean)

        ' If more than one pivot box is checked, the first in ST, MT, LT order wins. Example: ST
        ' and LT both checked gives enuTermShort.
        Select Case True
            Case chkPivotsST.Checked = True
                nPivotTerm = enuTerm.enuTermShort
            Case chkPivotsMT.Checked = True
                nPivotTerm = enuTerm.enuTermMedium
            Case chkPivotsLT.Checked = True
                nPivotTerm = enuTerm.enuTermLong
            Case Else
                nPivotTerm = enuTerm.enuTermNone
        End Select

        Select Case True
            Case optTagVisibilityAll.Checked
                nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll

            Case optTagVisibilityRightEdge.Checked
                nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

            Case optTagVisibilityMostRecent.Checked
                nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent

            Case optTagVisibilityNone.Checked
                nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone

            ' Reached only when no option in the group is checked, for example after Initialize
            ' received an unmatched value.
            Case Else
                nAssistantVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

        End Select

        Select Case True
            Case optPatternVisibilityAll.Checked
                nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll

            Case optPatternVisibilityRightEdge.Checked
                nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

            Case optPatternVisibilityMostRecent.Checked
                nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent

            Case optPatternVisibilityNone.Checked
                nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone

            Case Else
                nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge

        End Select

        ' Any numeric text is accepted for bars to run, including zero and negative values. CInt
        ' rounds fractional text, for example "3.7" becomes 4.
        If IsNumeric(txtBarsToRun.Text) Then
            nBarsToRun = CInt(txtBarsToRun.Text)
        End If
        ' The right edge must be at least 1. Text of "0" keeps the caller's previous value.
        If IsNumeric(txtRightEdge.Text) AndAlso CInt(txtRightEdge.Text) >= 1 Then
            nRightEdge = CInt(txtRightEdge.Text)
        End If
        bDisplayForming = chkDisplayForming.Checked
        nAssistantTextColor = ColorTranslator.ToWin32(lblAssistantTextColor.BackColor)
        bFibonacciST = chkFibST.Checked
        bFibonacciMT = chkFibMT.Checked
        bFibonacciLT = chkFibLT.Checked

        If goSecurity.AuthorizedCPRM4 Then

            ' Limits applied here: the minimum count must be 0 or more, the minimum HR must be 0
            ' or more, and the maximum ADD must be strictly above 0. The PPT and APR minimums
            ' accept any number, including negatives.
            If IsNumeric(txtMinNum.Text) AndAlso CInt(txtMinNum.Text) >= 0 Then
                nMinPatterns = CInt(txtMinNum.Text)
            End If
            If IsNumeric(txtMinPPT.Text) Then
                fMinPPT = CSng(txtMinPPT.Text)
            End If
            If IsNumeric(txtMinHR.Text) AndAlso CSng(txtMinHR.Text) >= 0 Then
                fMinHR = CSng(txtMinHR.Text)
            End If
            If IsNumeric(txtMinAPR.Text) Then
                fMinAPR = CSng(txtMinAPR.Text)
            End If
            ' A value of exactly 0 is rejected for the maximum ADD, unlike the other limits, which
            ' accept 0.
            If IsNumeric(txtMaxADD.Text) AndAlso CSng(txtMaxADD.Text) > 0 Then
                fMaxADD = CSng(txtMaxADD.Text)
            End If
            bFilterAll = chkFilterAll.Checked
        End If

    End Sub
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Rebuilds mcolPatternStatResults from the pattern results for this periodicity and
    ''' compression. The first pass sums counts, winners, profit, bars in trade and WDD per
    ''' description and term. The second pass turns those sums into averages and rates.
    ''' </summary>
    Private Sub CalculatePatternStatistics(ByVal nPeriodicity As enuPeriodicity, _
                                             ByVal nCompression As Short)
        ' The collection is replaced on every call, so results never build up across calls. It is
        ' a SortedList, so descriptions come out in key order.
        mcolPatternStatResults = New SortedList(Of String, TypePatternStatResults())

        Dim lstPatStats As ArrayList = goPatternMgr.GetPatternsForStats(nPeriodicity, nCompression)
        Dim tPatStats As TypePatternStatResults()

        'Index of term... e.g., if nTerm = 1 (intermediate-term), The value is 2 = (1 (term) + 1)
        Dim nTermIdx As Integer
        Dim N As Integer
        Dim M As Integer

        Dim nMaxTerm As Integer

        ' A Nothing list skips the first pass and leaves the collection empty. The averaging loop
        ' then has nothing to do.
        If lstPatStats IsNot Nothing Then
            For N = 0 To lstPatStats.Count - 1
                Dim tPatStat As CPatternResult = DirectCast(lstPatStats(N), CPatternResult)
                If tPatStat.Results IsNot Nothing Then
                    For Each tPattern As TypePatternResult In tPatStat.Results
                        ' Only results that pass IsPatternEnabled and whose type is COMPLETE are
                        ' counted. Results that share a description are merged under one key, even
                        ' if they come from different patterns.
                        If IsPatternEnabled(tPattern.sPatternName, tPattern.sDescription, tPattern.nTerm) Then
                            If tPattern.nType = enuPatternType.COMPLETE Then

                                ' Four slots are used: index 0 holds the "All" totals and indices
                                ' 1 to 3 hold each term.
                                nMaxTerm = 3

                                If mcolPatternStatResults.ContainsKey(tPattern.sDescription) Then
                                    tPatStats = mcolPatternStatResults(tPattern.sDescription)
                                Else
                                    ' ReDim with 3 gives indices 0 to 3. Each slot's mnTerm is set
                                    ' to its index minus one, so slot 0 is tagged -1 and slot 2 is
                                    ' tagged 1.
                                    ReDim tPatStats(nMaxTerm)
                                    For M = 0 To nMaxTerm
                                        tPatStats(M).mnTerm = CType(M - 1, enuTerm)
                                    Next
                                    mcolPatternStatResults.Add(tPattern.sDescription, tPatStats)
                                End If

                                If nMaxTerm > 0 Then
                                    ' The term value is shifted by one to skip the "All" slot.
                                    ' Example: a term of 0 is added into slot 1.
                                    nTermIdx = tPattern.nTerm + 1
                                    tPatStats(nTermIdx).mtStats.mnNumPatterns = tPatStats(nTermIdx).mtStats.mnNumPatterns + 1
                                    ' mfHR first counts winning results, meaning profit above
                                    ' zero; it becomes a percentage in the second pass. mfPPT and
                                    ' mfAPR both start as the plain sum of profits.
                                    tPatStats(nTermIdx).mtStats.mfHR = tPatStats(nTermIdx).mtStats.mfHR + CInt(IIf(tPattern.fProfit > 0, 1, 0))
                                    tPatStats(nTermIdx).mtStats.mfPPT = tPatStats(nTermIdx).mtStats.mfPPT + tPattern.fProfit
                                    tPatStats(nTermIdx).mtStats.mnTotBIT = tPatStats(nTermIdx).mtStats.mnTotBIT + tPattern.nBarsInTrade
                                    tPatStats(nTermIdx).mtStats.mfAPR = tPatStats(nTermIdx).mtStats.mfAPR + tPattern.fProfit
                                    tPatStats(nTermIdx).mtStats.mfWDD = tPatStats(nTermIdx).mtStats.mfWDD + tPattern.fWDD
                                End If

                                'do the "All" term, too.
                                tPatStats(0).mtStats.mnNumPatterns = tPatStats(0).mtStats.mnNumPatterns + 1
                                tPatStats(0).mtStats.mfHR = tPatStats(0).mtStats.mfHR + CInt(IIf(tPattern.fProfit > 0, 1, 0))
                                tPatStats(0).mtStats.mfPPT = tPatStats(0).mtStats.mfPPT + tPattern.fProfit
                                tPatStats(0).mtStats.mnTotBIT = tPatStats(0).mtStats.mnTotBIT + tPattern.nBarsInTrade
                                tPatStats(0).mtStats.mfAPR = tPatStats(0).mtStats.mfAPR + tPattern.fProfit
                                tPatStats(0).mtStats.mfWDD = tPatStats(0).mtStats.mfWDD + tPattern.fWDD

                                ' The array is stored back under its description. The key always
                                ' exists at this point, because a missing key was added above.
                                If mcolPatternStatResults.ContainsKey(tPattern.sDescription) Then
                                    mcolPatternStatResults(tPattern.sDescription) = tPatStats
                                End If

                            End If
                        End If
                    Next
                End If
            Next
        End If

        Dim nNumPat As Integer
        ' Second pass: each slot's sums become rates. Slots with a count of zero keep all their
        ' fields at zero.
        For Each tPatStats In mcolPatternStatResults.Values
            nMaxTerm = tPatStats.Length - 1
            For M = 0 To nMaxTerm
                nNumPat = tPatStats(M).mtStats.mnNumPatterns
                If nNumPat > 0 Then
                    ' Example: 4 results with 3 winners gives 3 / 4 * 100 = 75.
                    tPatStats(M).mtStats.mfHR = (tPatStats(M).mtStats.mfHR / nNumPat) * 100

                    ' Example: profits of 2, -1, 3 and 0 sum to 4, so 4 / 4 gives an average of 1.
                    tPatStats(M).mtStats.mfPPT = tPatStats(M).mtStats.mfPPT / nNumPat

                    ' The summed profit is scaled to a yearly figure using the bars per year of
                    ' the default profile and the total bars in trade. Example: a sum of 4 with
                    ' 250 bars per year and 20 total bars gives 4 * 250 / 20 = 50. With zero total
                    ' bars, mfAPR stays as the raw profit sum.
                    If tPatStats(M).mtStats.mnTotBIT > 0.0 Then
                        tPatStats(M).mtStats.mfAPR = tPatStats(M).mtStats.mfAPR * CProfile.GetDefaultTP(nPeriodicity, nCompression).NumBarsPerYear / tPatStats(M).mtStats.mnTotBIT
                    End If

                    ' WDD becomes the mean per result. Example: 4 results whose WDD sums to 10
                    ' give 2.5.
                    tPatStats(M).mtStats.mfWDD = tPatStats(M).mtStats.mfWDD / nNumPat

                End If
            Next
        Next
    End Sub
#End Region

End Class
