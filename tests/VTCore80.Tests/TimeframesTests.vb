' Writes a profile ini with two time frames, weekly then daily, and drives frmTimeframes over it
' with CDialogDriver. The grid shows them sorted by periodicity, so row 0 is the daily one. Edits
' go through EditCell and are read back with CellText, and after the run the profile is reopened
' to see what OK or Cancel wrote. bDirty, passed by reference to ShowMe, tells whether the profile
' changed.
Imports Moq
Imports VTCore80

''' <summary>
''' Edit > Vote time frames (frmTimeframes on the profile's settings): the dialog lists the time
''' frames of the profile, checks the bars loaded of an edited row and writes the list on OK.
''' </summary>
Public Class TimeframesTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings
    Private ReadOnly msProfile As String

    Public Sub New()
        msProfile = IO.Path.Combine(moSettings.Folder, "Profile.otd")
        ' The file is closed again before any form opens, and each test reopens it with its own
        ' CIni to read the result.
        Dim oIni As New VCheck.CIni(msProfile, "Ini")
        oIni.SaveData("Timeframes", "NumTimeframes", 2)
        oIni.SaveData("Timeframes", "Periodicity_0", CInt(enuPeriodicity.Weekly))
        oIni.SaveData("Timeframes", "Compression_0", 1)
        oIni.SaveData("Timeframes", "BarsLoaded_0", 300)
        oIni.SaveData("Timeframes", "Periodicity_1", CInt(enuPeriodicity.Daily))
        oIni.SaveData("Timeframes", "Compression_1", 1)
        oIni.SaveData("Timeframes", "BarsLoaded_1", 500)
        oIni.Dispose()
        ' A bare mock: any trade period call answers its type's default.
        VTUtility80.modUtilityMain.goTradePeriodMgr = New Mock(Of VTUtility80.ITradePeriodMgr)().Object
    End Sub

    <Fact>
    Public Sub ListsChecksAndSavesTheTimeFrames()
        Dim frm As New frmTimeframes
        Dim asShown As New List(Of String)
        Dim sAfterBadValue As String = ""
        Dim oDriver As New CDialogDriver(
            Sub()
                For nRow As Integer = 0 To 1
                    asShown.Add(CDialogDriver.CellText(frm.tdbTimeframes, nRow, "Timeframe") & "=" & CDialogDriver.CellText(frm.tdbTimeframes, nRow, "BarsLoaded"))
                Next
            End Sub,
            Sub() CDialogDriver.EditCell(frm.tdbTimeframes, 0, "BarsLoaded", "3000"),
            Sub()
                ' The rejected 3000 must leave the cell at its old 500, which is read before the
                ' good value 800 is typed.
                sAfterBadValue = CDialogDriver.CellText(frm.tdbTimeframes, 0, "BarsLoaded")
                CDialogDriver.EditCell(frm.tdbTimeframes, 0, "BarsLoaded", "800")
            End Sub,
            Sub() frm.cmdOK.PerformClick())
        Dim bDirty As Boolean
        oDriver.Run(frm, Sub() frm.ShowMe(msProfile, bDirty))

        ' Sorted by periodicity: daily before weekly.
        Assert.Equal(2, asShown.Count)
        Assert.StartsWith(VTUtility80.CPeriod.GetDescription(enuPeriodicity.Daily, 1, VTUtility80.CPeriod.enuCPeriodDescription.Full) & "=500", asShown(0))
        Assert.True(oDriver.Messages.Count = 1, String.Join(" // ", oDriver.Messages))
        Assert.Contains("The max number of bars allowed for this timeframe is 2000", oDriver.Messages(0))
        Assert.Equal("500", sAfterBadValue)
        Assert.True(bDirty)

        Dim oIni As New VCheck.CIni(msProfile, "Ini")
        Try
            Assert.Equal(2, CInt(oIni.LoadData("Timeframes", "NumTimeframes", 0)))
            ' The saved order need not match the seeded one, so the index of the daily frame is
            ' looked up before its bars are read.
            Dim nDaily As Integer = If(CInt(oIni.LoadData("Timeframes", "Periodicity_0", 0)) = enuPeriodicity.Daily, 0, 1)
            Assert.Equal(800, CInt(oIni.LoadData("Timeframes", "BarsLoaded_" & nDaily, 0)))
        Finally
            oIni.Dispose()
        End Try
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub CancelKeepsTheSettings()
        Dim frm As New frmTimeframes
        Dim oDriver As New CDialogDriver(
            Sub() CDialogDriver.EditCell(frm.tdbTimeframes, 0, "BarsLoaded", "700"),
            Sub() frm.cmdCancel.PerformClick())
        Dim bDirty As Boolean = True
        oDriver.Run(frm, Sub() frm.ShowMe(msProfile, bDirty))
        Assert.False(bDirty)
        Dim oIni As New VCheck.CIni(msProfile, "Ini")
        Try
            ' Index 1 is the daily frame as seeded; after Cancel it still holds 500 rather than
            ' the 700 typed into row 0.
            Assert.Equal(500, CInt(oIni.LoadData("Timeframes", "BarsLoaded_1", 0)))
        Finally
            oIni.Dispose()
        End Try
        frm.Dispose()
    End Sub

    <Fact>
    Public Sub OKWithoutEditsLeavesTheProfileClean()
        Dim frm As New frmTimeframes
        Dim oDriver As New CDialogDriver(Sub() frm.cmdOK.PerformClick())
        Dim bDirty As Boolean
        oDriver.Run(frm, Sub() frm.ShowMe(msProfile, bDirty))
        ' OK with no edit is expected to leave bDirty False, so an unchanged list does not mark
        ' the profile.
        Assert.False(bDirty)
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
