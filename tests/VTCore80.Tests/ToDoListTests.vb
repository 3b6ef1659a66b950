' Tests drive frmToDoList through its end-of-day and real-time entry points. CDialogDriver is
' given the steps to perform on the shown dialog, and its Messages are read afterwards. The
' constructor points the global app path at a CProgramSettings folder, creates a Strategies
' subfolder and a profile ini that stores LenBT = 200. Every test starts from that stored back
' test length. Dispose disposes the ini, restores the app path and disposes the settings. ShowEOD
' fills the many ByRef flags and hands back only the download and dirty flags the tests check.
Imports VTCore80

''' <summary>
''' Edit > To-Do List (end of day): the dialog shows the profile's test settings, refuses a bad
''' back test length with its message, saves through the strategy manager (018) on OK, and hands
''' back the task an action button asks for.
''' </summary>
Public Class ToDoListTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    Private ReadOnly msProfile As String
    ''' <summary>
    ''' Captured at construction, before the constructor overwrites the global, so Dispose can put
    ''' the previous app path back for other tests.
    ''' </summary>
    Private ReadOnly msOldAppPath As String = VCheck.modGlobals.gsAppPath

    Public Sub New()
        VCheck.modGlobals.gsAppPath = moSettings.Folder
        IO.Directory.CreateDirectory(IO.Path.Combine(moSettings.Folder, "Strategies"))
        msProfile = IO.Path.Combine(moSettings.Folder, "Profile.otd")
        ' The shared profile ini is replaced for each test, so the dialog reads and writes this
        ' test's file.
        VTUtility80.modUtilityMain.goProfileIni = New VCheck.CIni(msProfile, "Ini")
        ' Seeds the value the first test expects to see in txtBackTest before anything is typed.
        VTUtility80.modUtilityMain.goProfileIni.SaveData("Time Periods", "LenBT", 200)
    End Sub

    Private Shared Function Find(Of T As Control)(ByVal oForm As Form, ByVal sName As String) As T
        ' Controls.Find with True also searches nested containers such as tab pages; First throws
        ' when no control has the name.
        Return CType(oForm.Controls.Find(sName, True).First(), T)
    End Function

    ''' <summary>
    ''' Only bDownloadData and bDirtySettings reach the caller; the other flags and dSignals are
    ''' locals discarded on return.
    ''' </summary>
    Private Shared Sub ShowEOD(ByVal frm As frmToDoList, ByVal sProfile As String, ByVal nTab As Integer, ByRef bDownloadData As Boolean, ByRef bDirtySettings As Boolean)
        Dim bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDoTests, bDoSignals, bDoAll, bTrain, bDisplay As Boolean
        Dim dSignals As Date = Today
        frm.ShowEOD(sProfile, "Profile", New VTVotingEngine80.CStrategyManager, Nothing, 500, nTab, Today, Today, Today, Today, False, Today,
                    bDownloadData, bUpdateCOT, bUpdatePortfolio, bConfirmOrders, bDoTests, bDoSignals, bDoAll, bTrain, dSignals, bDisplay, bDirtySettings)
    End Sub

    <Fact>
    Public Sub ShowsChecksAndSavesTheTestSettings()
        Dim frm As New frmToDoList
        Dim sShown As String = "", bOpenAfterBadValue As Boolean
        ' Steps in order: read the shown value and type 0, press OK (refused with a message),
        ' confirm the form is still open and type 120, then press OK again, which is accepted.
        Dim oDriver As New CDialogDriver(
            Sub()
                sShown = Find(Of TextBox)(frm, "txtBackTest").Text
                Find(Of TextBox)(frm, "txtBackTest").Text = "0"
            End Sub,
            Sub() Find(Of Button)(frm, "cmdOK").PerformClick(),
            Sub()
                bOpenAfterBadValue = frm.Visible
                Find(Of TextBox)(frm, "txtBackTest").Text = "120"
            End Sub,
            Sub() Find(Of Button)(frm, "cmdOK").PerformClick())
        Dim bDownload, bDirty As Boolean
        oDriver.Run(frm, Sub() ShowEOD(frm, msProfile, 2, bDownload, bDirty))

        Assert.Equal("200", sShown)
        Assert.True(bOpenAfterBadValue)
        ' Exactly one message proves the second OK raised none; the joined text shows every
        ' message if the count is wrong.
        Assert.True(oDriver.Messages.Count = 1, String.Join(" // ", oDriver.Messages))
        Assert.Contains("Please enter the number of back test bars (1 or more).", oDriver.Messages(0))
        ' OK saved a changed setting, so dirty is set, while no action button was pressed, so
        ' download stays False.
        Assert.True(bDirty)
        Assert.False(bDownload)
        ' The accepted 120 was written back to the profile ini under the same section and key that
        ' were seeded.
        Assert.Equal(120, CInt(VTUtility80.modUtilityMain.goProfileIni.LoadData("Time Periods", "LenBT", 0)))
    End Sub

    <Fact>
    Public Sub AnActionButtonHandsBackItsTask()
        Dim frm As New frmToDoList
        ' A single step is enough, because pressing an action button closes the dialog.
        Dim oDriver As New CDialogDriver(Sub() Find(Of Button)(frm, "cmdDownload").PerformClick())
        Dim bDownload, bDirty As Boolean
        oDriver.Run(frm, Sub() ShowEOD(frm, msProfile, 0, bDownload, bDirty))
        Assert.True(bDownload)
        Assert.False(bDirty)
    End Sub

    ''' <summary>The real-time list has its Actions tab, where its Train button stands.</summary>
    <Fact>
    Public Sub TheRealTimeListHasItsActions()
        Dim frm As New frmToDoList
        Dim bActions As Boolean
        Dim oDriver As New CDialogDriver(
            Sub()
                ' Length = 1 means exactly one control of that name exists anywhere in the form's
                ' tree.
                bActions = frm.Controls.Find("tabRTActions", True).Length = 1
                Find(Of Button)(frm, "cmdOK").PerformClick()
            End Sub)
        Dim bRunSignals, bTrain, bDirty As Boolean
        oDriver.Run(frm, Sub() frm.ShowRT(msProfile, "Profile", 1, New VTVotingEngine80.CStrategyManager, "Strategies", 500, "", "", Nothing, bRunSignals, bTrain, bDirty))
        Assert.True(bActions)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        VTUtility80.modUtilityMain.goProfileIni.Dispose()
        VCheck.modGlobals.gsAppPath = msOldAppPath
        moSettings.Dispose()
    End Sub
End Class
