' Drives three small forms, About, the release update question and the lab mode start, each
' through CDialogDriver with its own steps. Each test then checks what the form showed and what it
' returned or reports through GetValues. Two of the tests build a new form and a new driver for a
' second run.
Imports VTCore80

''' <summary>
''' The small dialogs the program opens: Help > About, the release update question and the lab
''' mode start.
''' </summary>
Public Class SmallDialogsTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings

    <Fact>
    Public Sub AboutShowsTheEditionAndTheLicence()
        Dim frm As New frmAbout
        Dim sEdition As String = "", sLicence As String = "", sCustomer As String = ""
        Dim oDriver As New CDialogDriver(
            Sub()
                sEdition = frm.lblEdition.Text
                sLicence = frm.lblLicensedTo.Text
                sCustomer = frm.lblCustNum.Text
            End Sub,
            Sub() frm.cmdOK.PerformClick())
        ' Display is expected to dispose the form on close, which the IsDisposed assertion checks,
        ' so the labels are read in a step while the form is still open.
        oDriver.Run(frm, Sub() frm.Display("Professional"))
        Assert.Equal("Professional", sEdition)
        Assert.StartsWith("This product is licensed to:", sLicence)
        Assert.StartsWith("Customer Number:", sCustomer)
        Assert.True(frm.IsDisposed)
    End Sub

    ''' <summary>
    ''' Update Now answers True; Remind me again answers False with the days of the choice.
    ''' </summary>
    <Fact>
    Public Sub UpdateReleaseGivesTheChoice()
        Dim frm As New frmUpdateRelease
        Dim nDays As Integer = -1
        Dim sShown As String = ""
        Dim bUpdate As Boolean = True
        Dim oDriver As New CDialogDriver(
            Sub()
                sShown = frm.Text & " " & frm.lblReleaseInfo.Text
                ' Index 2 of the reminder list is expected to mean 14 days, which UpdateRelease
                ' hands back through nDays when Remind me again is clicked.
                frm.cmbRemindMeLater.SelectedIndex = 2
            End Sub,
            Sub() frm.cmdRemindMeLater.PerformClick())
        oDriver.Run(frm, Sub() bUpdate = frm.UpdateRelease("8.1", False, nDays))
        Assert.Contains("Update to 8.1?", sShown)
        Assert.Contains("A new release is available", sShown)
        Assert.False(bUpdate)
        Assert.Equal(14, nDays)

        frm = New frmUpdateRelease
        oDriver = New CDialogDriver(Sub() frm.cmdUpdate.PerformClick())
        ' The second run passes True and a different release text; only the answer of the Update
        ' button is checked.
        oDriver.Run(frm, Sub() bUpdate = frm.UpdateRelease("8.1 RC", True, nDays))
        Assert.True(bUpdate)
    End Sub

    <Fact>
    Public Sub LabModeBeginOffersToContinue()
        Dim frm As New frmLabModeBegin
        ' With True, the continue option is expected to be checked and its label to carry the
        ' given text. The first run then switches to New, so GetValues reports neither cancel nor
        ' continue.
        frm.Initialize(True, "Continue the session of 3 Jan 2020")
        Dim bContinueShown As Boolean
        Dim oDriver As New CDialogDriver(
            Sub() bContinueShown = frm.optContinue.Checked AndAlso frm.lblContinue.Text.Contains("3 Jan 2020"),
            Sub() frm.optNew.Checked = True,
            Sub() frm.cmdOK.PerformClick())
        oDriver.Run(frm, Sub() frm.ShowVB6())
        Dim bCancel, bContinue As Boolean
        frm.GetValues(bCancel, bContinue)
        Assert.True(bContinueShown)
        Assert.False(bCancel)
        Assert.False(bContinue)

        frm = New frmLabModeBegin
        ' With False, the continue option is expected to be disabled, and Cancel then makes
        ' GetValues report bCancel.
        frm.Initialize(False, "")
        oDriver = New CDialogDriver(Sub() frm.cmdCancel.PerformClick())
        oDriver.Run(frm, Sub() frm.ShowVB6())
        frm.GetValues(bCancel, bContinue)
        Assert.True(bCancel)
        Assert.False(frm.optContinue.Enabled)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
