' Dialog that offers to download OmniData history, as the full set or a sample. Initialize sets
' the prompt, stores each package's byte size in the matching control's Tag, and picks default
' choices. Checkbox handlers switch on their group's radio button. Every change then passes
' through UpdateDownloadSize, which reads the Tags back and shows the total in MB.
Option Explicit On

Imports VTBase80

Friend Class frmDownloadInstallData
    Inherits VTBase80.frmBase

    Public Sub Initialize(ByVal bUsingOmniDataFeed As Boolean, ByVal bOutdated As Boolean, _
                          ByVal nFullStocksInstallSize As Long, ByVal nSmallStocksInstallSize As Long, _
                          ByVal nFundsInstallSize As Long, ByVal nFullStocksFundsInstallSize As Long, _
                          ByVal nOptionableInstallSize As Long)

        If bOutdated Then
            Me.lblMessage.Text = TL("We've detected that your OmniData history is outdated. Do you want to download and install the latest version now?")
        Else
            Me.lblMessage.Text = TL("We've detected that you don't have OmniData history installed. Do you want to download and install it now?")
        End If


        ' The options checkboxes stay locked unless the options module is authorized, so the user
        ' can never add options data without it.
        Me.chkOptionsFull.Enabled = goSecurity.AuthorizedOptionsModule()
        Me.chkOptionsSmall.Enabled = goSecurity.AuthorizedOptionsModule()

        ' optYesFull's Tag holds the combined stocks-plus-funds size. UpdateDownloadSize uses that
        ' figure when both boxes are ticked, instead of adding the two separate sizes.
        Me.optYesFull.Tag = nFullStocksFundsInstallSize
        Me.chkStocksIndexesFull.Tag = nFullStocksInstallSize
        Me.chkMutualFundsFull.Tag = nFundsInstallSize
        Me.chkOptionsFull.Tag = nOptionableInstallSize
        Me.chkStocksIndexesSmall.Tag = nSmallStocksInstallSize
        Me.chkOptionsSmall.Tag = nOptionableInstallSize

        ' Setting Checked here fires the CheckedChanged handlers, which re-sync the radio buttons
        ' and recompute the size as defaults are chosen.
        If goSecurity.OTXpress Then
            Me.optYes2Years.Checked = True
            Me.chkOptionsSmall.Checked = goSecurity.AuthorizedOptionsModule()
        Else
            Me.optYesFull.Checked = True
            Me.chkStocksIndexesFull.Checked = True
            Me.chkOptionsFull.Checked = goSecurity.AuthorizedOptionsModule()
        End If

        ' Runs once more after all defaults are set, so the label matches the final state.
        Me.UpdateDownloadSize()
    End Sub

    Private Sub optBoxes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles optYes2Years.CheckedChanged, optYesFull.CheckedChanged
        Dim strNative As String = String.Empty

        Try
            Me.UpdateDownloadSize()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                strNative, True)

        End Try
    End Sub

    Private Sub chkFullCheckBoxes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStocksIndexesFull.CheckedChanged, chkOptionsFull.CheckedChanged, chkMutualFundsFull.CheckedChanged
        Dim strNative As String = String.Empty

        Try
            ' Ticking any Full box selects the Full radio button, so the box's choice takes effect
            ' in the size sum.
            Me.optYesFull.Checked = True
            Me.UpdateDownloadSize()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                strNative, True)

        End Try
    End Sub

    Private Sub chkSmallCheckBoxes_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkStocksIndexesSmall.CheckedChanged, chkOptionsSmall.CheckedChanged
        Dim strNative As String = String.Empty

        Try
            ' Sample boxes likewise force the sample radio button on.
            Me.optYes2Years.Checked = True
            Me.UpdateDownloadSize()

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, strNative)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & _
                "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & _
                strNative, True)

        End Try
    End Sub

    Private Sub UpdateDownloadSize()
        Dim nTotalSize As Long

        If Me.optNo.Checked Then
            nTotalSize = 0
        ElseIf Me.optYesFull.Checked Then
            ' Worked example: with stocks and funds both ticked, a 524288000 combined Tag plus a
            ' 104857600 options Tag gives 629145600 bytes, shown as 600 MB. If neither stocks nor
            ' funds is ticked, the total starts at 0.
            If (Me.chkStocksIndexesFull.Checked And Me.chkMutualFundsFull.Checked) Then
                nTotalSize = CLng(Me.optYesFull.Tag)
            ElseIf Me.chkStocksIndexesFull.Checked Then
                nTotalSize = CLng(Me.chkStocksIndexesFull.Tag)
            ElseIf Me.chkMutualFundsFull.Checked Then
                nTotalSize = CLng(Me.chkMutualFundsFull.Tag)
            End If

            If Me.chkOptionsFull.Checked Then nTotalSize = nTotalSize + CLng(Me.chkOptionsFull.Tag)
        Else
            ' This branch covers the sample choice and also the case where no radio button is
            ' selected.
            If Me.chkStocksIndexesSmall.Checked Then nTotalSize = CLng(Me.chkStocksIndexesSmall.Tag)
            If Me.chkOptionsSmall.Checked Then nTotalSize = nTotalSize + CLng(Me.chkOptionsSmall.Tag)
        End If

        ' Integer division truncates, so 1572863 bytes shows as 1 MB.
        Me.lblDownloadSize.Text = CStr(nTotalSize \ 1048576L) & " MB"
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.cmdCancel.Text = TL("&Cancel")
        Me.cmdOK.Text = TL("&OK")
        Me.optNo.Text = TL("No, I'll Download it Manually/Install from CD")
        Me.optYesFull.Text = TL("Yes, install Full History for: (check all that apply)")
        ' A doubled ampersand shows a literal "&". A single one, as in "&OK", marks the access
        ' key.
        Me.chkStocksIndexesFull.Text = TL("US Stocks && Indexes")
        Me.chkMutualFundsFull.Text = TL("US Mutual Funds")
        Me.chkOptionsFull.Text = TL("US Options Modeling Data")
        Me.optYes2Years.Text = TL("Yes, install Sample History for: (check all that apply)")
        Me.chkStocksIndexesSmall.Text = TL("US Stocks && Indexes")
        Me.chkOptionsSmall.Text = TL("US Options Modeling Data")
    End Sub

End Class
