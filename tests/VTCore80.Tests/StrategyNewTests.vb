' Points the program's app path at a temp folder holding two templates and one existing strategy,
' then drives the new strategy dialog through four names it must refuse and one it accepts. The
' order of the refusals matters: the driver records one message per failed OK, and the assertions
' read the messages by position.
Imports VTCore80

''' <summary>
''' A new strategy (the strategy selector's New): the dialog offers the strategy templates of the
''' program's folder, checks the name and hands back the template and the name.
''' </summary>
Public Class StrategyNewTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    ''' <summary>
    ''' Kept so that Dispose can restore gsAppPath, a shared global that the constructor points at
    ''' the temp folder.
    ''' </summary>
    Private ReadOnly msOldAppPath As String = VCheck.modGlobals.gsAppPath

    Public Sub New()
        VCheck.modGlobals.gsAppPath = moSettings.Folder
        Dim sTemplates As String = IO.Path.Combine(moSettings.Folder, "Strategies", "Template")
        IO.Directory.CreateDirectory(sTemplates)
        IO.File.WriteAllText(IO.Path.Combine(sTemplates, "Breakout.ots"), "")
        IO.File.WriteAllText(IO.Path.Combine(sTemplates, "Classic OT.ots"), "")
        ' An existing strategy file beside the Template folder, so the name "Existing" is refused
        ' as a duplicate; the files are left empty.
        IO.File.WriteAllText(IO.Path.Combine(moSettings.Folder, "Strategies", "Existing.ots"), "")
    End Sub

    <Fact>
    Public Sub OffersTheTemplatesAndChecksTheName()
        Dim frm As New frmStrategyNew
        Dim asTemplates() As String = Nothing, sSelected As String = ""
        Dim oDriver As New CDialogDriver(
            Sub()
                asTemplates = frm.cmbStrategyBase.Items.Cast(Of String)().OrderBy(Function(s) s).ToArray()
                sSelected = frm.cmbStrategyBase.Text
                ' A blank name, a name with a slash, the existing name and a lower-cased reserved
                ' name each fail OK in turn. The last message quotes the name as "All Strategies",
                ' so the reserved check ignores case.
                frm.txtStrategyName.Text = "  "
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub() frm.txtStrategyName.Text = "Up/Down",
            Sub() frm.cmdOK.PerformClick(),
            Sub() frm.txtStrategyName.Text = "Existing",
            Sub() frm.cmdOK.PerformClick(),
            Sub() frm.txtStrategyName.Text = "all strategies",
            Sub() frm.cmdOK.PerformClick(),
            Sub()
                frm.cmbStrategyBase.SelectedItem = "Breakout"
                frm.txtStrategyName.Text = "My Breakout"
            End Sub,
            Sub() frm.cmdOK.PerformClick())
        Dim sTemplate As String = "", sName As String = ""
        Dim bCreated As Boolean
        oDriver.Run(frm, Sub() bCreated = frm.GetNewStrategy(sTemplate, sName))

        Assert.Equal(New String() {"Breakout", "Classic OT"}, asTemplates)
        Assert.Equal("Classic OT", sSelected)
        Assert.True(oDriver.Messages.Count = 4, String.Join(" // ", oDriver.Messages))
        Assert.Contains("Enter a name for the new strategy.", oDriver.Messages(0))
        Assert.Contains("'Up/Down' is an invalid filename!", oDriver.Messages(1))
        Assert.Contains("The strategy 'Existing' already exists!", oDriver.Messages(2))
        Assert.Contains("The name 'All Strategies' is reserved", oDriver.Messages(3))
        Assert.True(bCreated)
        Assert.Equal("My Breakout", sName)
        ' sTemplate may come back with backslashes, so they are turned into the platform's
        ' separator and both paths are made full before comparing.
        Assert.Equal(IO.Path.GetFullPath(IO.Path.Combine(moSettings.Folder, "Strategies", "Template", "Breakout.ots")), IO.Path.GetFullPath(sTemplate.Replace("\", IO.Path.DirectorySeparatorChar)))
    End Sub

    <Fact>
    Public Sub CancelCreatesNone()
        Dim frm As New frmStrategyNew
        Dim oDriver As New CDialogDriver(
            Sub() frm.txtStrategyName.Text = "Unused",
            Sub() frm.cmdCancel.PerformClick())
        Dim sTemplate As String = "", sName As String = ""
        Dim bCreated As Boolean = True
        oDriver.Run(frm, Sub() bCreated = frm.GetNewStrategy(sTemplate, sName))
        Assert.False(bCreated)
        ' Cancel leaves the name empty even though text was typed first.
        Assert.Equal("", sName)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        VCheck.modGlobals.gsAppPath = msOldAppPath
        moSettings.Dispose()
    End Sub
End Class
