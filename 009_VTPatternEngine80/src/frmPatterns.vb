' Adds to the base settings dialog a frame of four options for which patterns are drawn and a
' frame with a text box for how many of the last bars are analysed. Initialize passes the shared
' settings to the base dialog and then checks the option that matches the visibility value.
' GetDisplaySettings reads the shared settings back from the base and turns the checked option
' into a visibility value. The constructor builds both frames, so Initialize and
' GetDisplaySettings can only work with controls that already exist.
Imports VTBase80

''' <summary>
''' The pattern settings dialog of a user with the pattern recognition module (Patterns) but not
''' CPRM3: the dialog without it, and besides which patterns are drawn (all, right edge, most
''' recent, none) and how many of the last bars are analysed.
''' </summary>
Friend Class frmPatterns
    Inherits frmPatternsNoPRCM

    ''' <summary>
    ''' The four options share one frame, so checking one clears the others and at most one is read
    ''' back as checked.
    ''' </summary>
    Friend ReadOnly optPatternVisibilityAll As New RadioButton
    Friend ReadOnly optPatternVisibilityRightEdge As New RadioButton
    Friend ReadOnly optPatternVisibilityMostRecent As New RadioButton
    Friend ReadOnly optPatternVisibilityNone As New RadioButton
    Friend ReadOnly txtBarsToRun As New TextBox

    Public Sub New()
        MyBase.New()
        optPatternVisibilityAll.Name = "optPatternVisibilityAll" : optPatternVisibilityAll.Text = "&All"
        optPatternVisibilityRightEdge.Name = "optPatternVisibilityRightEdge" : optPatternVisibilityRightEdge.Text = "&Right Edge Only"
        optPatternVisibilityMostRecent.Name = "optPatternVisibilityMostRecent" : optPatternVisibilityMostRecent.Text = "&Most Recent"
        optPatternVisibilityNone.Name = "optPatternVisibilityNone" : optPatternVisibilityNone.Text = "&None"
        AddFrame("fraPatterns", "Patterns to Display", optPatternVisibilityAll, optPatternVisibilityRightEdge, optPatternVisibilityMostRecent, optPatternVisibilityNone)
        txtBarsToRun.Name = "txtBarsToRun"
        ' Typing is held to four characters, so a typed count is at most 9999; Initialize sets
        ' Text from code, and this limit does not apply to that.
        txtBarsToRun.MaxLength = 4
        AddFrame("fraAnalyzeSettings", "Number of Bars to Analyze", txtBarsToRun)
        ' The Close button stays last.
        moLayout.Controls.SetChildIndex(cmdClose, moLayout.Controls.Count - 1)
    End Sub

    Friend Overloads Sub Initialize(ByVal sSettingsPath As String, ByVal atPatterns() As CPatternSettings, ByVal nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, _
                                    ByVal nPatternVisibility As CPatternPlotManager.enuPatternVisibility, ByVal nBarsToRun As Integer, ByVal nRightEdge As Integer, ByVal nPivotTerm As enuTerm, _
                                    ByVal bDisplayForming As Boolean, ByVal nAssistantTextColor As Integer, ByVal bFibonacciST As Boolean, ByVal bFibonacciMT As Boolean, ByVal bFibonacciLT As Boolean)
        ' The bars to analyse are not passed to the base dialog; this class shows them in
        ' txtBarsToRun and reads them back on its own.
        MyBase.Initialize(sSettingsPath, atPatterns, nAssistantVisibility, nPatternVisibility, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor, bFibonacciST, bFibonacciMT, bFibonacciLT)
        Select Case nPatternVisibility
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll : optPatternVisibilityAll.Checked = True
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent : optPatternVisibilityMostRecent.Checked = True
            Case CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone : optPatternVisibilityNone.Checked = True
            ' Any value not matched above, the right-edge value included, checks Right Edge Only.
            Case Else : optPatternVisibilityRightEdge.Checked = True
        End Select
        txtBarsToRun.Text = nBarsToRun.ToString
    End Sub

    ''' <summary>As the dialog without the module, and the pattern visibility and bars to analyse (kept as they were unless a whole number of at least 1).</summary>
    Friend Overloads Sub GetDisplaySettings(ByRef nAssistantVisibility As CPatternPlotManager.enuPatternVisibility, ByRef nPatternVisibility As CPatternPlotManager.enuPatternVisibility, _
                                            ByRef nBarsToRun As Integer, ByRef nRightEdge As Integer, ByRef nPivotTerm As enuTerm, ByRef bDisplayForming As Boolean, ByRef nAssistantTextColor As Integer, _
                                            ByRef bFibonacciST As Boolean, ByRef bFibonacciMT As Boolean, ByRef bFibonacciLT As Boolean)
        MyBase.GetDisplaySettings(nAssistantVisibility, nRightEdge, nPivotTerm, bDisplayForming, nAssistantTextColor, bFibonacciST, bFibonacciMT, bFibonacciLT)
        ' The cases are tried in order and the first checked option wins; if none is checked, the
        ' result is right edge, matching the fallback in Initialize.
        Select Case True
            Case optPatternVisibilityAll.Checked : nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll
            Case optPatternVisibilityMostRecent.Checked : nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityMostRecent
            Case optPatternVisibilityNone.Checked : nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityNone
            Case Else : nPatternVisibility = CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityRightEdge
        End Select
        ' If the text is empty, not a number or below 1 (for example "0" or "-3"), the caller's
        ' value is left as it was; a decimal text is rounded by CInt first, so "0.6" gives 1 and
        ' "2.5" gives 2.
        If IsNumeric(txtBarsToRun.Text) AndAlso CInt(txtBarsToRun.Text) >= 1 Then nBarsToRun = CInt(txtBarsToRun.Text)
    End Sub

End Class
