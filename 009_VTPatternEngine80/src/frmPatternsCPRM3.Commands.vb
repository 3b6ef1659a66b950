' Button, checkbox and grid handlers for a pattern-settings form. Enable All, Apply and Restore
' change the Enabled, DisplayInFL and PatternTerm values of the sub-patterns held in matPatterns.
' Apply decides what to keep from the per-term statistics in mcolPatternStatResults, and Restore
' copies values back from matPatternsCopy. Each of the three then runs the same refresh: remember
' the selected rows, rebuild the pattern grid, call moGridPatterns_SelectionChanged to rebuild the
' sub-pattern grid, select the remembered rows again and redisplay the statistics. Report builds a
' DataSet from the same statistics. Closing checks the right-edge tolerance before the grid
' layouts and form position are saved.
Option Explicit On
Option Strict Off

Imports VTBase80.modMain
Imports VTBase80.modApplication
Imports VCheck.modLocalize
Imports VTBase80.modIni
Imports VTBase80.modOTDatabase
Imports VTBase80.modOTError
Imports VTUtility80.CArrayUtilities
Imports VTReportingEngine80
Imports System.ComponentModel
Partial Friend Class frmPatternsCPRM3
  Inherits VTBase80.frmBase
  ''' <summary>
  ''' Declared WithEvents so that moGridPatterns_SelectionChanged handles its SelectionChanged
  ''' event; the refresh code uses its SelectRow to select the remembered pattern row again.
  ''' </summary>
  Private WithEvents moGridPatterns As VTUtility80.CGrid
  ''' <summary>
  ''' Used only through SelectRow here, to select the remembered sub-pattern row again once the
  ''' sub-pattern grid has been rebuilt.
  ''' </summary>
  Private WithEvents moGridSubPatterns As VTUtility80.CGrid


#Region "Pattern Filtering"
  ''' <summary>
  ''' Turns on every sub-pattern of each pattern flagged bCPRM3, shows it in FL and sets its term to
  ''' enuPatternTermSML, whatever statistics it has; the pattern-level bEnabled is left as it is.
  ''' </summary>
  Private Sub cmdEnableAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEnableAll.Click
    Const sPROC_NAME As String = "cmdEnableAll_Click"

    Dim nShift As Integer
    Dim sHoldSTACK As String = String.Empty
    Try

      Dim lHoldPos As Integer = -1
      Dim lHoldKeyPos As Integer = -1
      Dim oSubPattern As CSubPatternSettings

      For nShift = 0 To matPatterns.Length - 1
        If matPatterns(nShift).bCPRM3 Then
          For Each oSubPattern In matPatterns(nShift).colSubPatterns.Values()
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).Enabled = True
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = True
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermSML
          Next oSubPattern
        End If
      Next nShift

      ' Grid row positions are captured before DisplayPatternsDataInGrid rebuilds the rows; -1
      ' stands for no selection, and the re-select step is then skipped.
      If tdbPatterns.SelectedRows.Count > 0 Then
        lHoldPos = tdbPatterns.SelectedRows(0)
      End If
      If tdbSubPatterns.SelectedRows.Count > 0 Then
        lHoldKeyPos = tdbSubPatterns.SelectedRows(0)
      End If

      DisplayPatternsDataInGrid()
      ' Called directly so that the sub-pattern grid and the Edit button match the rebuilt pattern
      ' grid before the old rows are selected again.
      moGridPatterns_SelectionChanged()


      ' The pattern row is selected before the sub-pattern row, so the sub-pattern position is
      ' applied last, to the sub-pattern grid as it is displayed at that point.
      If lHoldPos >= 0 Then
        moGridPatterns.SelectRow(lHoldPos)
      End If
      If lHoldKeyPos >= 0 Then
        moGridSubPatterns.SelectRow(lHoldKeyPos)
      End If

      ' Statistics are redisplayed last, after both grids hold the changed settings.
      DisplayPatternStatistics()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' Checks the five threshold boxes first and returns on the first invalid one without changing
  ''' anything; an empty box applies no threshold. Each enabled sub-pattern that has statistics is
  ''' then tested term by term against the thresholds. Unlike Enable All and Restore, it goes over
  ''' every pattern in matPatterns and does not check bCPRM3.
  ''' </summary>
  Private Sub cmdApply_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdApply.Click
    Const sPROC_NAME As String = "cmdApply_Click"
    Dim bFilteredOut As Boolean
    Dim tStatResults() As TypePatternStatResults
    Dim eTerm As CPatternPlotManager.enuPatternTerm

    Dim nShift As Integer
    Dim sHoldSTACK As String = String.Empty
    Try
      Dim nNumTerms As Integer
      Dim lHoldPos As Integer = -1
      Dim lHoldKeyPos As Integer = -1

      Dim oPattern As CPatternSettings
      Dim oSubPattern As CSubPatternSettings

      If txtMinNum.Text.Length > 0 Then
        ' IsNumeric allows decimals, and CInt rounds them, so "2.6" is accepted and acts as a
        ' minimum of 3.
        If Not IsNumeric(txtMinNum.Text) OrElse CInt(txtMinNum.Text) < 0 Then
          MsgBox(TL("The 'Min #' needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid Min # value"))
          Return
        End If
      End If

      If txtMinPPT.Text.Length > 0 Then
        ' Min PPT and Min APR may be negative; the only check is that they are numeric.
        If Not IsNumeric(txtMinPPT.Text) Then
          MsgBox(TL("The 'Min PPT' needs to be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid 'Min PPT' value"))
          Return
        End If
      End If

      If txtMinHR.Text.Length > 0 Then
        If Not IsNumeric(txtMinHR.Text) OrElse CSng(txtMinHR.Text) < 0 Then
          MsgBox(TL("The 'Min HR' needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid 'Min HR' value"))
          Return
        End If
      End If

      If txtMinAPR.Text.Length > 0 Then
        If Not IsNumeric(txtMinAPR.Text) Then
          MsgBox(TL("The 'Min APR' needs to be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid 'Min APR' value"))
          Return
        End If
      End If

      If txtMaxADD.Text.Length > 0 Then
        ' The Max ADD threshold is later compared with the mfWDD statistic.
        If Not IsNumeric(txtMaxADD.Text) OrElse CSng(txtMaxADD.Text) < 0 Then
          MsgBox(TL("The 'Max ADD needs to be a non-negative numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid 'Max ADD' value"))
          Return
        End If
      End If

      ' Patterns that are not enabled, and sub-patterns that are not enabled, are skipped and keep
      ' their current settings.
      For Each oPattern In matPatterns
        With oPattern
          If .bEnabled Then
            'Loop through each of the SubPatterns for this pattern
            For Each oSubPattern In .colSubPatterns.Values
              If oSubPattern.Enabled Then
                'Check to see if the pattern is in the filtered results
                If mcolPatternStatResults.ContainsKey(oSubPattern.Name) Then
                  tStatResults = mcolPatternStatResults.Item(oSubPattern.Name)

                  ' eTerm starts Off and gains the flag of each term that passes the filter and
                  ' was already set in the sub-pattern's PatternTerm.
                  eTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermOff
                  'Loop through each of the term Results to see if that term has reached the minimum
                  For nNumTerms = 0 To tStatResults.Length - 1
                    'See if current pattern pass the filter
                    bFilteredOut = False
                    ' The thresholds are skipped, and the term counts as passing, only when Filter
                    ' All is unchecked and the term has no patterns. With Filter All checked, a
                    ' term with 0 patterns is tested like any other; for example it fails a Min #
                    ' of 1.
                    If Not (Not chkFilterAll.Checked And tStatResults(nNumTerms).mtStats.mnNumPatterns = 0) Then
                      If txtMinNum.Text.ToString.Length > 0 Then
                        ' The thresholds are tested in order, and each later test runs only while
                        ' the term is still passing. For example, with Min # = 5 and mnNumPatterns
                        ' = 3 the term fails, and PPT, HR, APR and ADD are not evaluated.
                        bFilteredOut = (tStatResults(nNumTerms).mtStats.mnNumPatterns < CInt(txtMinNum.Text.ToString))
                      End If

                      If bFilteredOut = False AndAlso txtMinPPT.Text.ToString.Length > 0 Then
                        bFilteredOut = tStatResults(nNumTerms).mtStats.mfPPT < CSng(txtMinPPT.Text.ToString)
                      End If

                      If bFilteredOut = False AndAlso txtMinHR.Text.ToString.Length > 0 Then
                        bFilteredOut = tStatResults(nNumTerms).mtStats.mfHR < CSng(txtMinHR.Text.ToString)
                      End If

                      If bFilteredOut = False AndAlso txtMinAPR.Text.ToString.Length > 0 Then
                        bFilteredOut = tStatResults(nNumTerms).mtStats.mfAPR < CSng(txtMinAPR.Text.ToString)
                      End If

                      If bFilteredOut = False AndAlso txtMaxADD.Text.ToString.Length > 0 Then
                        ' This is a maximum, so a term fails when mfWDD is above the limit: with
                        ' Max ADD = 10, an mfWDD of 12.5 fails.
                        bFilteredOut = tStatResults(nNumTerms).mtStats.mfWDD > CSng(txtMaxADD.Text.ToString)
                      End If
                    End If

                    ' Index 0 is tested for every sub-pattern but never adds a flag; indexes 1, 2
                    ' and 3 map to Short, Medium and Long. A sub-pattern that does not use terms
                    ' leaves the loop after index 0, so only that first result decides. A flag is
                    ' added only when it is already set in PatternTerm, so this filter can remove
                    ' terms but cannot add them. For example, Short and Long set, with Short
                    ' passing and Long failing, leaves just Short.
                    If oPattern.Pattern.UsesTerm Then
                      If oPattern.colSubPatterns.Item(oSubPattern.PatternCode).Enabled AndAlso Not bFilteredOut Then
                        'Adjust Filter based on term
                        If nNumTerms = 1 Then 'User is looking at Short Term
                          If (oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermShort) <> 0 Then
                            eTerm = eTerm + CPatternPlotManager.enuPatternTerm.enuPatternTermShort
                          End If
                        ElseIf nNumTerms = 2 Then 'User is looking at Medium Term
                          If (oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermMedium) <> 0 Then
                            eTerm = eTerm + CPatternPlotManager.enuPatternTerm.enuPatternTermMedium
                          End If
                        ElseIf nNumTerms = 3 Then 'User is looking at Long Term
                          If (oSubPattern.PatternTerm And CPatternPlotManager.enuPatternTerm.enuPatternTermLong) <> 0 Then
                            eTerm = eTerm + CPatternPlotManager.enuPatternTerm.enuPatternTermLong
                          End If
                        End If
                      End If
                    Else
                      Exit For
                    End If
                  Next nNumTerms

                  ' Term-based sub-patterns get the narrowed term set, which can end up Off. Other
                  ' sub-patterns are enabled or disabled from the index-0 result. A sub-pattern
                  ' disabled here fails the Enabled check on later Apply runs, so only Enable All
                  ' or Restore turns it back on.
                  If oPattern.Pattern.UsesTerm Then
                    oPattern.colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = eTerm
                  Else
                    oPattern.colSubPatterns.Item(oSubPattern.PatternCode).Enabled = Not bFilteredOut
                    oPattern.colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = Not bFilteredOut
                  End If
                Else
                  'Turn off this version of the alert
                  If oPattern.Pattern.UsesTerm Then
                    ' With no statistics entry, a checked Filter All turns term-based sub-patterns
                    ' Off and disables the others. When it is unchecked, term-based ones keep
                    ' their terms and the others stay enabled.
                    If chkFilterAll.Checked = True Then
                      oPattern.colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = CPatternPlotManager.enuPatternTerm.enuPatternTermOff
                    End If
                  Else
                    oPattern.colSubPatterns.Item(oSubPattern.PatternCode).Enabled = Not chkFilterAll.Checked
                    oPattern.colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = Not chkFilterAll.Checked
                  End If
                End If
              End If
            Next oSubPattern
          End If
        End With
      Next oPattern


      ' Same refresh order as Enable All: remember the rows, rebuild both grids, select the rows
      ' again, then redisplay the statistics.
      If tdbPatterns.SelectedRows.Count > 0 Then
        lHoldPos = tdbPatterns.SelectedRows(0)
      End If
      If tdbSubPatterns.SelectedRows.Count > 0 Then
        lHoldKeyPos = tdbSubPatterns.SelectedRows(0)
      End If

      DisplayPatternsDataInGrid()

      moGridPatterns_SelectionChanged()


      If lHoldPos >= 0 Then
        moGridPatterns.SelectRow(lHoldPos)
      End If
      If lHoldKeyPos >= 0 Then
        moGridSubPatterns.SelectRow(lHoldKeyPos)
      End If

      DisplayPatternStatistics()


    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' For each bCPRM3 pattern, copies the pattern's bEnabled and bDisplayInFL, and each
  ''' sub-pattern's Enabled, DisplayInFL and PatternTerm, back from matPatternsCopy. It relies on
  ''' matPatternsCopy having the same index positions as matPatterns and the same PatternCode keys
  ''' in each colSubPatterns.
  ''' </summary>
  Private Sub cmdRestore_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRestore.Click
    Const sPROC_NAME As String = "cmdRestore_Click"
    Dim oSubPattern As CSubPatternSettings

    Dim nShift As Integer
    Dim sHoldSTACK As String = String.Empty

    Try

      Dim lHoldPos As Integer = -1
      Dim lHoldKeyPos As Integer = -1

      For nShift = 0 To matPatterns.Length - 1
        If matPatterns(nShift).bCPRM3 Then
          matPatterns(nShift).bEnabled = matPatternsCopy(nShift).bEnabled
          matPatterns(nShift).bDisplayInFL = matPatternsCopy(nShift).bDisplayInFL
          For Each oSubPattern In matPatterns(nShift).colSubPatterns.Values()
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).Enabled = matPatternsCopy(nShift).colSubPatterns.Item(oSubPattern.PatternCode).Enabled
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL = matPatternsCopy(nShift).colSubPatterns.Item(oSubPattern.PatternCode).DisplayInFL
            matPatterns(nShift).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm = matPatternsCopy(nShift).colSubPatterns.Item(oSubPattern.PatternCode).PatternTerm
          Next oSubPattern
        End If
      Next nShift

      ' Same refresh as the other filter commands, so the user keeps the selected rows after the
      ' restore.
      If tdbPatterns.SelectedRows.Count > 0 Then
        lHoldPos = tdbPatterns.SelectedRows(0)
      End If
      If tdbSubPatterns.SelectedRows.Count > 0 Then
        lHoldKeyPos = tdbSubPatterns.SelectedRows(0)
      End If

      ' Redisplay grid with copy of patterns
      DisplayPatternsDataInGrid()
      moGridPatterns_SelectionChanged()

      If lHoldPos >= 0 Then
        moGridPatterns.SelectRow(lHoldPos)
      End If
      If lHoldKeyPos >= 0 Then
        moGridSubPatterns.SelectRow(lHoldKeyPos)
      End If

      DisplayPatternStatistics()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub
#End Region


#Region "Generate Report"
  ''' <summary>
  ''' Builds a one-table DataSet with seven text-named columns and adds a row for each term with at
  ''' least one pattern, from enabled patterns only. It then passes the DataSet to CPatternReport
  ''' and generates the report. The four statistics are rounded to 2 decimal places; an mfHR of
  ''' 0.4567 is reported as 0.46.
  ''' </summary>
  Private Sub cmdReport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdReport.Click
    Const sPROC_NAME As String = "cmdReport_Click"
    Dim tStatResults() As TypePatternStatResults
    Dim nTerm As Integer
    Dim sTerm As String
    Dim sHoldSTACK As String = String.Empty

    Try
      Dim oReport As CPatternReport
      oReport = New CPatternReport
      Dim sTable As String = "Table"
      Dim dsReport As New DataSet
      dsReport.Tables.Add(sTable)

      dsReport.Tables(sTable).Columns.Add("Pattern")
      dsReport.Tables(sTable).Columns.Add("Term")
      dsReport.Tables(sTable).Columns.Add("Number of Patterns")
      dsReport.Tables(sTable).Columns.Add("Average Profit")
      dsReport.Tables(sTable).Columns.Add("Hit Rate")
      dsReport.Tables(sTable).Columns.Add("Average APR")
      dsReport.Tables(sTable).Columns.Add("Average WDD")
      ' The busy cursor covers the row building and the report generation, and goMouse.Done ends
      ' it.
      goMouse.Busy()

      For Each oPattern As CPatternSettings In matPatterns
        With oPattern
          If .bEnabled Then
            For Each oSubPattern As CSubPatternSettings In .colSubPatterns.Values
              'Check to see if the pattern is in the filtered results
              If mcolPatternStatResults.ContainsKey(oSubPattern.Name) Then
                'Loop through each of the term Results to see if that term has reached the minimum
                tStatResults = mcolPatternStatResults.Item(oSubPattern.Name)
                For nTerm = 0 To tStatResults.Length - 1 Step 1
                  If tStatResults(nTerm).mtStats.mnNumPatterns > 0 Then
                    ' Shifting the index by one maps result 0 to "All" and results 1 to 3 to
                    ' Short, Medium and Long, the same order Apply uses.
                    Select Case nTerm - 1
                      Case -1
                        sTerm = "All"
                      Case 0
                        sTerm = "Short"
                      Case 1
                        sTerm = "Medium"
                      Case 2
                        sTerm = "Long"
                    End Select
                    With tStatResults(nTerm)
                      ' The first column joins the pattern name and the sub-pattern name with " -
                      ' ".
                      dsReport.Tables(sTable).Rows.Add(New Object() {((oPattern.Pattern.Name) & " - " & oSubPattern.Name), sTerm, .mtStats.mnNumPatterns, Math.Round(.mtStats.mfPPT, 2), Math.Round(.mtStats.mfHR, 2), Math.Round(.mtStats.mfAPR, 2), Math.Round(.mtStats.mfWDD, 2)})
                    End With
                    'Don't want to repeat all patterns if the pattern does not use the term (i.e. CMA's)
                    If nTerm = 0 AndAlso oPattern.Pattern.UsesTerm = False Then
                      Exit For
                    End If
                  End If
                Next nTerm
              End If
            Next oSubPattern
          End If
        End With
      Next oPattern
      oReport.Initialize(dsReport)
      oReport.GenerateReport(False)
      ' The DataSet is disposed only after GenerateReport has returned.
      dsReport.Dispose()

      goMouse.Done()
    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub
#End Region

#Region "Set Copied Pattern Text Color"
  ''' <summary>
  ''' Opens the color dialog set to the swatch's current color; the chosen text color is stored as
  ''' the label's BackColor, and Cancel leaves it unchanged.
  ''' </summary>
  Private Sub cmdChangeTextColor_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdChangeTextColor.Click
    Const sPROC_NAME As String = "cmdChangeTextColor_Click"

    Dim sHoldSTACK As String = String.Empty
    Try

      dlgColor.Color = lblAssistantTextColor.BackColor
      Dim result As DialogResult = dlgColor.ShowDialog(Me)
      If result = DialogResult.OK Then
        lblAssistantTextColor.BackColor = dlgColor.Color
      End If

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub
#End Region

#Region "Pivots"
  ''' <summary>
  ''' The three pivot checkboxes act like radio buttons that also allow none to be checked: checking
  ''' one clears the other two, and unchecking changes nothing. The cleared boxes fire their own
  ''' handlers with Checked False, which do nothing, so the changes do not cascade.
  ''' </summary>
  Private Sub chkPivotsST_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPivotsST.CheckedChanged
    Const sPROC_NAME As String = "chkPivotsST_CheckedChanged"

    Dim sHoldSTACK As String = String.Empty
    Try

      If chkPivotsST.Checked = True Then
        chkPivotsMT.Checked = False
        chkPivotsLT.Checked = False
      End If

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' Same exclusive rule as chkPivotsST, applied to the MT box.
  ''' </summary>
  Private Sub chkPivotsMT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPivotsMT.CheckedChanged
    Const sPROC_NAME As String = "chkPivotsMT_CheckedChanged"

    Dim sHoldSTACK As String = String.Empty
    Try

      If chkPivotsMT.Checked = True Then
        chkPivotsST.Checked = False
        chkPivotsLT.Checked = False
      End If

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' Same exclusive rule as chkPivotsST, applied to the LT box.
  ''' </summary>
  Private Sub chkPivotsLT_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkPivotsLT.CheckedChanged
    Const sPROC_NAME As String = "chkPivotsLT_CheckedChanged"

    Dim sHoldSTACK As String = String.Empty
    Try

      If chkPivotsLT.Checked = True Then
        chkPivotsST.Checked = False
        chkPivotsMT.Checked = False
      End If


    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub
#End Region

  Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
    Const sPROC_NAME As String = "cmdClose_Click"

    Dim sHoldSTACK As String = String.Empty
    Try

      ' Closing raises frmPatterns_Closing, which can cancel the close if the right-edge tolerance
      ' is invalid.
      Me.Close()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' Blocks the close until the right-edge tolerance is an integer of at least 1; only then are the
  ''' layouts of both grids and the form's position and size written to the settings file at
  ''' msSettingsPath.
  ''' </summary>
  Private Sub frmPatterns_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
    Const sPROC_NAME As String = "frmPatterns_Closing"

    Dim sHoldSTACK As String = String.Empty

    Try
      Dim oIni As VCheck.CIni

      If Not IsNumeric(txtRightEdge.Text) Then
        MsgBox(TL("The right edge tolerance needs to be a numeric value!"), MsgBoxStyle.Exclamation, TL("Invalid right edge tolerance value"))
        ' Setting Cancel keeps the form open, so the user can correct the value.
        e.Cancel = True
        Exit Sub
      End If

      ' CInt rounds before this test, so "0.4" becomes 0 and is rejected, while "0.6" becomes 1
      ' and is accepted.
      If CInt(txtRightEdge.Text) < 1 Then
        MsgBox(TL("The right edge tolerance needs to be a positive value!"), MsgBoxStyle.Exclamation, TL("Invalid right edge tolerance value"))
        e.Cancel = True
        Exit Sub
      End If

      'Need to save grid settings
      oIni = New VCheck.CIni(msSettingsPath, "Ini")

      VTUtility80.CGrid.SaveGrid(oIni, tdbPatterns)
      VTUtility80.CGrid.SaveGrid(oIni, tdbSubPatterns)

      'save the form position and size
      oIni.SaveFormPosition(Me)
      ' The INI object is disposed after both grids and the form position have been saved.
      oIni.Dispose()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  Private Sub tdbPatterns_AfterUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles tdbPatterns.AfterUpdate
    Const sPROC_NAME As String = "tdbPatterns_AfterUpdate"
    Dim sHoldSTACK As String = String.Empty
    Try

      ' After an edit is committed in the pattern grid, UpdatePatternsTab applies it.
      UpdatePatternsTab()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  Private Sub tdbSubPatterns_AfterUpdate(ByVal sender As Object, ByVal e As EventArgs) Handles tdbSubPatterns.AfterUpdate
    Const sPROC_NAME As String = "tdbSubPatterns_AfterUpdate"

    Dim sHoldSTACK As String = String.Empty
    Try

      ' After an edit is committed in the sub-pattern grid, UpdateSubPatterns applies it.
      UpdateSubPatterns()

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub

  ''' <summary>
  ''' Runs when the pattern selection changes and is also called directly by the filter commands.
  ''' Edit is enabled only when exactly one row is selected. With zero or several rows selected, -1
  ''' is passed to DisplaySubPatternsDataInGrid. The statistics grid is refreshed with an empty
  ''' argument only when goSecurity.AuthorizedCPRM4 returns True.
  ''' </summary>
  Private Sub moGridPatterns_SelectionChanged() Handles moGridPatterns.SelectionChanged
    Const sPROC_NAME As String = "moGridPatterns_SelectionChanged"

    Dim nIndex As Integer
    Dim sHoldSTACK As String = String.Empty
    Try

      cmdEditPattern.Enabled = (tdbPatterns.SelectedRows.Count = 1)

      If tdbPatterns.SelectedRows.Count = 1 Then
        ' View.Item(n) - is the view in SORT order NOT NATURAL order
        ' m_view.Table - is the view in NATURAL order
        nIndex = CInt(mdvPatterns(tdbPatterns.SelectedRows(0)).Item("Index"))
      Else
        nIndex = -1
      End If

      DisplaySubPatternsDataInGrid(nIndex)

      If goSecurity.AuthorizedCPRM4() Then
        DisplayPatternStatsDataInGrid("")
      End If

    Catch ex As Exception When FilterNativeException(IntPtr.Zero, sHoldSTACK)
      ' Each handler's Catch logs only exceptions for which FilterNativeException returns True.
      ' The sHoldSTACK text passed to it is appended to the managed stack trace under a
      ' native-stack heading.
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sHoldSTACK, True)
    End Try
  End Sub


End Class
