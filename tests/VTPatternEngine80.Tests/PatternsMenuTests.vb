' Orders the test collections and runs the one test that drives the running program. CProgramFirst
' puts any collection whose display name contains "Program" first, and the assembly attribute
' turns off parallel collections so that order holds. PatternsMenuTests receives the shared
' ProgramFixture, runs its UI work on the program's thread through P.UI, and answers the dialogs
' opened by Edit > Patterns with a 50 ms timer that handles each form once. It then checks the
' profile and the log file.
Imports VTPatternEngine80

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
<Assembly: TestCollectionOrderer("VTPatternEngine80.Tests.CProgramFirst", "VTPatternEngine80.Tests")>

''' <summary>
''' The running program's test comes first: the engine tests after it make pattern engines of their
''' own, which replace the program's in the engine's globals.
''' </summary>
Public Class CProgramFirst
    Implements Xunit.ITestCollectionOrderer

    Public Function OrderTestCollections(ByVal testCollections As IEnumerable(Of Xunit.Abstractions.ITestCollection)) As IEnumerable(Of Xunit.Abstractions.ITestCollection) Implements Xunit.ITestCollectionOrderer.OrderTestCollections
        ' OrderBy is a stable sort, so collections keep their relative order within each of the
        ' two groups.
        Return testCollections.OrderBy(Function(o) If(o.DisplayName.Contains("Program"), 0, 1))
    End Function
End Class

''' <summary>Edit > Patterns in the running program, whose licence is refused.</summary>
<Collection("Program")>
Public Class PatternsMenuTests
    Private ReadOnly P As ProgramFixture

    Public Sub New(ByVal oFixture As ProgramFixture)
        P = oFixture
    End Sub

    ''' Edit > Patterns opens the dialog of a user without the pattern modules, listing only the
    ''' program's own finders. Gaps is turned on, its bullish line edited (Edit), the tags shown for
    ''' all patterns and the right edge set; Close saves them in the profile, and the version-3
    ''' finders stay off.
    <Fact>
    Public Sub EditPatternsOpensTheUnlicensedDialogAndSavesIntoTheProfile()
        ' The profile file this test creates and later reads back.
        Dim sProfile As String = P.ProfilePath("Patterns")
        Dim asForms As New List(Of String)
        Dim asListed As New List(Of String)
        Dim oError As Exception = Nothing

        ' A new profile is made first, so the dialog's Close saves into the file the asserts open.
        P.UI(Sub() P.Core.mnuFileNewClick(sProfile))
        P.UI(Sub()
                 ' The timer is made inside the UI call so its ticks run on the thread whose
                 ' message loop the menu's modal dialog uses.
                 Dim oTimer As New Timer With {.Interval = 50}
                 Dim oDone As New HashSet(Of Form)
                 AddHandler oTimer.Tick, Sub()
                                             ' Unlike the licensed dialog's test, this does not
                                             ' also require Visible; taking the last modal form
                                             ' still handles frmPlottable before its owner.
                                             Dim oForm As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal)
                                             If oForm Is Nothing OrElse Not oDone.Add(oForm) Then Exit Sub
                                             asForms.Add(oForm.Name)
                                             Try
                                                 If oForm.Name = "frmPatternsNoPRCM" Then
                                                     Dim lstPatterns As CheckedListBox = CType(Find(oForm, "lstPatterns"), CheckedListBox)
                                                     asListed.AddRange(lstPatterns.Items.Cast(Of String))
                                                     lstPatterns.SelectedIndex = lstPatterns.Items.IndexOf("Gaps")
                                                     ' Checking Gaps is what later appears as Enabled =
                                                     ' True under Patterns_Gaps.
                                                     lstPatterns.SetItemChecked(lstPatterns.SelectedIndex, True)
                                                     CType(Find(oForm, "optTagVisibilityAll"), RadioButton).Checked = True
                                                     Find(oForm, "txtRightEdge").Text = "7"
                                                     ' The Edit click is posted, so this tick returns
                                                     ' before frmPlottable blocks, and a later tick can
                                                     ' handle it.
                                                     oForm.BeginInvoke(New MethodInvoker(Sub() CType(Find(oForm, "cmdEditPattern"), Button).PerformClick()))
                                                 ElseIf oForm.Name = "frmPlottable" Then
                                                     Find(oForm, "cmdColor1").BackColor = Drawing.Color.Blue
                                                     CType(Find(oForm, "cboStyle1"), ComboBox).SelectedIndex = CInt(enuLineStyle.enuLineStyleDot)
                                                     CType(Find(oForm, "cmdOK"), Button).PerformClick()
                                                     ' The owner is taken as the first form recorded, the
                                                     ' patterns dialog.
                                                     Dim oOwner As Form = oDone.First()
                                                     ' Closing the owner after OK is what saves both the
                                                     ' edited line and the dialog's settings into the
                                                     ' profile.
                                                     oOwner.BeginInvoke(New MethodInvoker(Sub() CType(Find(oOwner, "cmdClose"), Button).PerformClick()))
                                                 End If
                                             Catch ex As Exception
                                                 oError = ex
                                                 oForm.Close()
                                             End Try
                                         End Sub
                 oTimer.Start()
                 ' The menu click returns only after the modal dialog has closed, so the timer is
                 ' disposed once all the forms are done.
                 P.Field(Of ToolStripMenuItem)("mnuEditPatterns").PerformClick()
                 oTimer.Dispose()
             End Sub)
        If oError IsNot Nothing Then Throw New Exception("In the dialog: " & oError.Message, oError)

        Assert.Equal(New String() {"frmPatternsNoPRCM", "frmPlottable"}, asForms.ToArray())
        ' Sorting makes the check independent of the list's order; exactly these eight finders
        ' must be listed.
        Assert.Equal(New String() {"Candlesticks", "Consolidations", "Fibonacci", "Gaps", "Saucers", "Support and Resistance", "Trendlines", "Volume"}, asListed.OrderBy(Function(s) s).ToArray())
        Dim oIni As New CIni(sProfile, "Ini")
        Assert.True(oIni.LoadData("Patterns_Gaps", "Enabled", False))
        Assert.False(oIni.LoadData("Patterns_Gaps 3", "Enabled", False))
        Assert.Equal(7, oIni.LoadData("Patterns", "RightEdge", 0))
        Assert.Equal(CInt(CPatternPlotManager.enuPatternVisibility.enuPatternVisibilityAll), oIni.LoadData("Patterns", "AssistantVisibility", -1))
        Assert.Equal(Drawing.ColorTranslator.ToWin32(Drawing.Color.Blue), oIni.LoadData("Patterns_Gap", "LineColor1", 0))
        Assert.Equal(CInt(enuLineStyle.enuLineStyleDot), oIni.LoadData("Patterns_Gap", "LineStyle1", 0))
        oIni.Dispose()
        ' The log line shows that the caller saw both the finder settings and the display settings
        ' as changed.
        Assert.Contains("Pattern settings edited: patterns changed True, display changed True", IO.File.ReadAllText(IO.Path.Combine(P.AppDir, "VelmeVik.Log")))
    End Sub

    Private Shared Function Find(ByVal oForm As Form, ByVal sName As String) As Control
        ' Single throws unless exactly one control of that name exists anywhere in the form's
        ' control tree.
        Return oForm.Controls.Find(sName, True).Single()
    End Function
End Class
