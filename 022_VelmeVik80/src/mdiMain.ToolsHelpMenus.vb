' Handles the main window's File, Edit, Tools, Help and Test menu commands; each handler forwards
' its click to the method of the same name plus "Click" on goConverted. Each handler wraps that
' call in a Try whose Catch has a When filter: FilterNativeException runs before the stack unwinds
' and gets lsNativeErrorInfo, and the exception is caught only if the filter returns True,
' otherwise it keeps propagating. A caught exception goes to LogError with the stack trace and the
' native info text appended. The import and save-as handlers also set up the shared open and save
' dialogs first and pass the chosen file name on.
#Region "Compile options"

Option Strict Off
Option Explicit On

#End Region

#Region "Imports directives"

Imports System.Runtime.InteropServices

Imports VTBase80
Imports VTUtility80
Imports VTProcess80
Imports VTCore80
Imports System.Windows.Forms.ToolStripButton

#End Region 'Imports directives

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements IVTMDIMainUI,
        INSMouseForm,
        IVTEXE

#Region "Windows Form Designer generated code "

#End Region 'Windows Form Designer generated code 


#Region "Events - mnu'MenuItem'_Click"

    ''' <summary>
    ''' Builds the filter lists for both dialogs, shows the open dialog and hands the chosen name to
    ''' goConverted.mnuFileImportBrowseClick. It rewrites both dialogs' Filter, so the save dialog
    ''' keeps these rows until mnuFileSaveAs_Click replaces them.
    ''' </summary>
    Public Sub mnuFileImportBrowse_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuFileImportBrowse.Click
        ' Starts empty so the text appended to the log is never Nothing, even when the filter puts
        ' nothing in it.
        Dim lsNativeErrorInfo As String = String.Empty

        Try
            Dim lFileType As Short
            Dim sFileName As String
            ' Used only to ask for extra filter rows in the loop below.
            Dim oImport As CSymbolImport = New CSymbolImport

            ' DefaultExt is added when the user types a name without an extension, so a bare name
            ' becomes name.vtp.
            CommonDialog1Open.DefaultExt = "vtp"
            CommonDialog1Save.DefaultExt = "vtp"

            ' Two pairs joined by "|": a profiles entry whose pattern lists .otp and .mdb, then
            ' the VelmeVik Maps entry for .vtp. Each pair is display text and pattern, which is
            ' why the extensions are passed twice.
            Dim sFilter As String = TL("OmniTrader Profiles (*%1;*%2)|*%3;*%4", ".otp", ".mdb", ".otp", ".mdb") & "|" & _
                TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
            CommonDialog1Open.Filter = sFilter
            CommonDialog1Save.Filter = sFilter

            ' File types 0, 1 and 2 are each asked for a row, so at most three pairs follow the
            ' two fixed ones.
            For lFileType = 0 To 2
                Dim sFilterRow As String
                sFilterRow = oImport.FileFilterInfo(lFileType)
                ' An empty row is skipped. Appending it would add a bare "|" and leave the pairs
                ' unbalanced, which makes the Filter setter throw.
                If sFilterRow = "" Then
                    Continue For
                End If
                ' Each row is appended to both dialogs. It must be a whole "text|pattern" pair, or
                ' the pair count stops being even.
                CommonDialog1Open.Filter = CommonDialog1Open.Filter & "|" & sFilterRow
                CommonDialog1Save.Filter = CommonDialog1Save.Filter & "|" & sFilterRow
            Next

            ' FilterIndex counts from 1, so 2 selects the second pair built above, the
            ' VelmeVik Maps entry.
            CommonDialog1Open.FilterIndex = 2
            ' Browsing starts in the PROFILES folder under AppPath().
            CommonDialog1Open.InitialDirectory = AppPath() & "\PROFILES"
            ' Clearing the name means no earlier selection is shown preselected.
            CommonDialog1Open.FileName = ""
            CommonDialog1Open.Title = TL("Import symbols from Text files")
            ' With these checks the dialog will not return a name for a file or folder that does
            ' not exist.
            CommonDialog1Open.CheckFileExists = True
            CommonDialog1Open.CheckPathExists = True
            CommonDialog1Open.ShowReadOnly = False

            ' The DialogResult is not looked at. The next line reads FileName whether the user
            ' confirmed or cancelled.
            CommonDialog1Open.ShowDialog()
            ' After a cancel this is still the empty string set above. After OK it is the full
            ' path the user picked.
            sFileName = CommonDialog1Open.FileName


            ' The name, empty or not, goes to goConverted, and the import itself runs there.
            goConverted.mnuFileImportBrowseClick(sFileName)


        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)

            ' Inside a Catch, Err is filled from the caught exception, so Err.Number and
            ' Err.Description describe e. The fourth argument joins the managed stack trace and
            ' the native info under a fixed heading.
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Sets up the save dialog for .vtp maps only, shows it, and passes the name to
    ''' goConverted.mnuFileSaveAsClick.
    ''' </summary>
    Public Sub mnuFileSaveAs_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuFileSaveAs.Click
        Dim lsNativeErrorInfo As String = String.Empty

        Try
            ' Reset here because mnuFileImportBrowse_Click also writes to this dialog.
            CommonDialog1Save.DefaultExt = "vtp"
            ' Replacing Filter outright drops the import rows that the browse handler added, so
            ' only the .vtp entry is offered.
            CommonDialog1Save.Filter = TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
            'Saves to Profile directory
            CommonDialog1Save.InitialDirectory = AppPath() & "\PROFILES"
            ' Cleared so the name from an earlier save is not offered again.
            CommonDialog1Save.FileName = ""
            CommonDialog1Save.Title = TL("Save maps as")
            CommonDialog1Open.ShowReadOnly = False
            ' As in the import handler, the dialog result is ignored. A cancel leaves FileName as
            ' the empty string set above.
            CommonDialog1Save.ShowDialog()

            Dim sFileName As String = CommonDialog1Save.FileName
            ' The save itself happens in goConverted, given the name read here.
            goConverted.mnuFileSaveAsClick(sFileName)

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)

            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Opens symbol list editing through goConverted. The only code here is the Try with its
    ''' filtered Catch.
    ''' </summary>
    Public Sub mnuEditSymbolList_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuEditSymbolList.Click
        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuEditSymbolListClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the transform command. A failure is logged only when FilterNativeException accepts
    ''' it.
    ''' </summary>
    Public Sub mnuEditTransform_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuEditTransform.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuEditTransformClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the options command. This handler and the ones that follow use the same Try and
    ''' Catch pattern as the import handler.
    ''' </summary>
    Public Sub mnuToolsOptions_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsOptions.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsOptionsClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the request to import prior settings.
    ''' </summary>
    Public Sub mnuToolsImportPriorSettings_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsImportPriorSettings.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsImportPriorSettingsClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Private, unlike its neighbours. Its EventArgs parameter is already named e, so the exception
    ''' variable is named ex here.
    ''' </summary>
    Private Sub mnuToolsMoneyZone_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuToolsMoneyZone.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsMoneyZoneClick()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(ex, Err.Number, Err.Description, (ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards datafeed initialization. It has no local state, so several clicks simply make
    ''' several calls.
    ''' </summary>
    Public Sub mnuToolsInitializeDatafeed_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsInitializeDatafeed.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsInitializeDatafeedClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the disconnect command.
    ''' </summary>
    Public Sub mnuToolsDisconnect_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsDisconnect.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsDisconnectClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the command to enable the geometry server.
    ''' </summary>
    Public Sub mnuToolsEnableGeometryServer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsEnableGeometryServer.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsEnableGeometryServerClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the command to disable the geometry server. It pairs with the enable handler above.
    ''' </summary>
    Public Sub mnuToolsDisableGeometryServer_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuToolsDisableGeometryServer.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuToolsDisableGeometryServerClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

#Region "Events - mnuHelpContents_Click"

    ''' <summary>
    ''' Has no Handles clause, so it runs only for items whose Click is attached to it with
    ''' AddHandler. One handler can therefore serve several menu items, and each item's Tag tells
    ''' them apart.
    ''' </summary>
    Public Sub mnuHelpManual_Click(Sender As Object, eventArgs As EventArgs)

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            ' With Option Strict Off this is an implicit cast. A sender that is not a
            ' ToolStripItem throws InvalidCastException here, and that exception then goes through
            ' the filter like any other.
            Dim mnuMenuItem As ToolStripItem = Sender

            ' CStr of a Tag that is Nothing gives the empty string, so an item without a Tag still
            ' makes the call.
            goConverted.mnuHelpManualClick(CStr(mnuMenuItem.Tag))
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the help contents command.
    ''' </summary>
    Public Sub mnuHelpContents_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpContents.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpContentsClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

#End Region 'Events - mnuHelpContents_Click

    ''' <summary>
    ''' Forwards the indicators and systems help command.
    ''' </summary>
    Public Sub mnuHelpIndicatorsSystems_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpIndicatorsSystems.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpIndicatorsSystemsClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Has no Handles clause either, so it runs only once attached with AddHandler.
    ''' </summary>
    Public Sub mnuWhatsNew_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs)

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuWhatsNewClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the tutorials command.
    ''' </summary>
    Public Sub mnuHelpTutorials_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpTutorials.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpTutorialsClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the home page command.
    ''' </summary>
    Public Sub mnuHelpVelmeVikHome_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpVelmeVikHome.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpVelmeVikHomeClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the technical support command.
    ''' </summary>
    Public Sub mnuHelpTechnicalSupport_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpTechnicalSupport.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpTechnicalSupportClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the forum command.
    ''' </summary>
    Public Sub mnuHelpForum_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpForum.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpForumClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the registration command.
    ''' </summary>
    Public Sub mnuHelpRegistration_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpRegistration.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpRegistrationClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the About command.
    ''' </summary>
    Public Sub mnuHelpAbout_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuHelpAbout.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuHelpAboutClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' The Test menu handlers from here on each make one call to goConverted with no arguments.
    ''' This one runs the full run of all tests.
    ''' </summary>
    Public Sub mnuTestAllFullRun_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestAllFullRun.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestAllFullRunClick()
        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the short run of all tests.
    ''' </summary>
    Public Sub mnuTestAllShortRun_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestAllShortRun.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestAllShortRunClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the alert tests.
    ''' </summary>
    Public Sub mnuTestAlerts_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestAlerts.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestAlertsClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the chart book tests.
    ''' </summary>
    Public Sub mnuTestChartBook_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestChartBook.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestChartBookClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the charting tests.
    ''' </summary>
    Public Sub mnuTestCharting_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestCharting.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestChartingClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the data feed tests.
    ''' </summary>
    Public Sub mnuTestDataFeeds_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestDataFeeds.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestDataFeedsClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the sizing tests.
    ''' </summary>
    Public Sub mnuTestSizing_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestSizing.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestSizingClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the smoke test.
    ''' </summary>
    Public Sub mnuTestSmoke_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestSmoke.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestSmokeClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the full test.
    ''' </summary>
    Public Sub mnuTestFullTest_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestFullTest.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestFullTestClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

    ''' <summary>
    ''' Starts the TBOs tests, the last of the Test menu handlers, built like the others.
    ''' </summary>
    Public Sub mnuTestTBOs_Click(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles mnuTestTBOs.Click

        Dim lsNativeErrorInfo As String = String.Empty

        Try
            goConverted.mnuTestTBOsClick()

        Catch e As Exception When FilterNativeException(IntPtr.Zero, lsNativeErrorInfo)
            LogError(e, Err.Number, Err.Description, (e.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & lsNativeErrorInfo), True)

        End Try
    End Sub

#End Region 'Events - mnu'MenuItem'_Click

End Class 'mdiMain
