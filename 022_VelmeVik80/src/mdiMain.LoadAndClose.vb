' Starts up and shuts down the main MDI window. Load turns away a second instance, then sets up
' the error log, the thread name, a COM launcher, the display-change hook, the remoting channel
' and the timeframe column arrays before calling LaunchVT. If the launch fails, the exit flag is
' set and tmrExit closes the form after Load returns. While goGlobals exists and gbExit is False,
' FormClosing cancels every close and sends the user through an optional confirmation into
' mnuFileExit_Click. Handlers log failures through a FilterNativeException exception filter.
Option Strict Off
Option Explicit On

Imports VTBase80
Imports VTUtility80
Imports VTProcess80
Imports VTCore80
Imports System.Runtime.InteropServices
Imports System.Runtime.Remoting
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Threading

Partial Public Class mdiMain
    Inherits frmDirectX

    Implements INSMouseForm
    Implements IVTMDIMainUI
    Implements IVTEXE

	Public WithEvents mnuEditNewLeadingIndicator As System.Windows.Forms.ToolStripMenuItem

    Private Sub mdiMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' FilterNativeException fills this string inside the Catch filter, before the stack
        ' unwinds, so the log entry can include native details.
        Dim sNativeExceptionInfo As String = String.Empty

        Try

            Dim oBaseLib As New CBaseLib
            Dim oLaunch As IVTLaunch

            ' The instance check comes before any setup, so a second copy shows its message and
            ' leaves without creating the log, the launcher or the remoting channel.
            If New CUtility().PrevInstance() Then
                MsgBox(TL("Another instance of %1 is still running! Please wait for it to exit, and then try again.", Application.ProductName), MsgBoxStyle.Critical, TL("Another copy of %1 is still running.", Application.ProductName))
                Me.Hide()
                Application.Exit()
                Exit Sub
            End If

            Me.Hide()

            ' Create our error log
            Call oBaseLib.InitError(My.Application.Info.DirectoryPath, "VelmeVik.Log", Nothing, Nothing)

            ' If there is no thread name
            If Thread.CurrentThread.Name Is Nothing OrElse Thread.CurrentThread.Name.Length = 0 Then
                ' Thread.Name can be assigned only once and throws if assigned again, so a name is
                ' set only when none exists.
                Thread.CurrentThread.Name = "Main Thread"
            End If

            ' The launcher is created late-bound from its ProgID, so an unregistered component
            ' surfaces here as an exception and is logged by the filter below.
            oLaunch = CType(CreateObject("VTVelmeVikDLL80.CVTLaunch"), IVTLaunch)
            oLaunch.PreInit(My.Application.Info.DirectoryPath, Command())

            mnuEditSetups.Visible = True

            AddHandler Microsoft.Win32.SystemEvents.DisplaySettingsChanged, AddressOf DisplaySettingsChanged

            ' Contains is a case-sensitive substring test on the raw command line, so "/AutoBuild"
            ' anywhere in it also exposes the walk-forward service.
            Call RegisterChannel(Command().Contains("/AutoBuild"))

            ' This runs before LaunchVT because SetEnabledTimeframes indexes these arrays and
            ' would fail while they are Nothing.
            Call AddTimeframeMenuItemToCollection()

            ' Launch VelmeVik
            If Not oLaunch.LaunchVT(Me) Then
                ' Close is not called from inside Load. gbExit is set first so that FormClosing
                ' lets the deferred close from tmrExit go through, and the close also proceeds
                ' when goGlobals is Nothing.
                goConverted = Nothing
                If Not goGlobals Is Nothing Then goGlobals.gbExit = True
                tmrExit.Enabled = True
            Else
                mnuEditBrokerSettings.Visible = goBrokerManager.HasAPIBroker() OrElse goBrokerManager.HasGXTrader()
                mnuHelpDalrizaOnTheWeb.Visible = Not goBrokerManager.HasGXTrader()
                mnuHelpGXTraderQuickStart.Visible = goBrokerManager.HasGXTrader()
                mnuPopupColumnSTS.Visible = False
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, True)
        End Try

    End Sub

	''' <summary>
	''' ReDim(6) gives slots 0 to 6, seven in all. Index i in the long and short arrays refers to
	''' the same timeframe column, and EnablePopupColumnsTimeframes depends on that pairing.
	''' </summary>
	Private Sub AddTimeframeMenuItemToCollection()
		ReDim moColumnLControls(6)
		ReDim moColumnSControls(6)

		moColumnLControls(0) = mnuPopupColumnsLTime1
		moColumnLControls(1) = mnuPopupColumnsLTime2
		moColumnLControls(2) = mnuPopupColumnsLTime3
		moColumnLControls(3) = mnuPopupColumnsLTime4
		moColumnLControls(4) = mnuPopupColumnsLTime5
		moColumnLControls(5) = mnuPopupColumnsLTime6
		moColumnLControls(6) = mnuPopupColumnsLTime7

		moColumnSControls(0) = mnuPopupColumnsSTime1
		moColumnSControls(1) = mnuPopupColumnsSTime2
		moColumnSControls(2) = mnuPopupColumnsSTime3
		moColumnSControls(3) = mnuPopupColumnsSTime4
		moColumnSControls(4) = mnuPopupColumnsSTime5
		moColumnSControls(5) = mnuPopupColumnsSTime6
		moColumnSControls(6) = mnuPopupColumnsSTime7
	End Sub

    Private Sub tmrExit_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrExit.Tick

        Dim sNativeExceptionInfo As String = String.Empty

        Try

            ' The timer is stopped before closing so the tick runs only once, even if Close throws
            ' or is cancelled.
            tmrExit.Enabled = False
            Me.Close()

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Sets up an HTTP channel on fixed port 2001 with binary formatters on both sides, and
    ''' publishes the services that remote clients reach by URI.
    ''' </summary>
    Public Shared Sub RegisterChannel(ByVal bAutoBuild As Boolean)
        ' This app acts as both a server and a client 
        ' 1) Clients can call methods/get data from this app
        '		2) Clients can submit real-time data to this app 

        Dim sNativeExceptionInfo As String = String.Empty
        Try

            Dim sinkProvider As New Runtime.Remoting.Channels.BinaryServerFormatterSinkProvider
            Dim cprovider As New runtime.remoting.channels.BinaryClientFormatterSinkProvider

            Dim chanprops As IDictionary = New Hashtable
            Dim nPort As Integer

            ' Failures here, such as the port being in use or the channel name already being
            ' registered, are logged. The method then returns normally, so startup continues
            ' without remoting.
            Try


                ' Full lets clients pass object references through the channel; the default Low
                ' level rejects them during deserialization.
                sinkProvider.TypeFilterLevel = Runtime.Serialization.Formatters.TypeFilterLevel.Full

                nPort = 2001

                chanprops("port") = nPort
                chanprops("name") = "VT80-Channel"


                goRemoteChannel = New Runtime.Remoting.Channels.Http.HttpChannel(chanprops, cprovider, sinkProvider)


                ' The False argument turns off channel security for this registration.
                Runtime.Remoting.Channels.ChannelServices.RegisterChannel(goRemoteChannel, False)


                ' Both services are Singleton, so a single server-side instance handles every
                ' client call. The walk-forward service exists only in auto-build runs.
                If bAutoBuild Then

                    Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType( _
                     GetType(CCtrlWalkForward), _
                     "CCtrlWalkForward", _
                     System.Runtime.Remoting.WellKnownObjectMode.Singleton)

                End If


                Runtime.Remoting.RemotingConfiguration.RegisterWellKnownServiceType( _
                   GetType(CCtrlSignalWatch), _
                   "CCtrlSignalWatch", _
                   System.Runtime.Remoting.WellKnownObjectMode.Singleton)

            Catch ex As Exception
                Call LogError(ex, Err.Number, Err.Description, True)
            End Try

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try

    End Sub

    ''' <summary>
    ''' goConverted is Nothing before a successful launch and after a failed one, so display changes
    ''' during those times are ignored.
    ''' </summary>
    Private Sub DisplaySettingsChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim sNativeExceptionInfo As String = String.Empty

        Try

            ' User moved app to another monitor
            If Not (goConverted Is Nothing) Then
                goConverted.DisplayChanged()
            End If

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, True)
        End Try

    End Sub

    Private Sub mdiMain_FormClosing(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Dim sNativeExceptionInfo As String = String.Empty

        Try

            ' With no globals there is nothing to save or confirm, so the close goes through
            ' uncancelled.
            If goGlobals Is Nothing Then Exit Sub

            ' Ignore while exiting
            If goGlobals.gbExit Then
                Exit Sub
            End If

            ' From here on the window close itself is always cancelled, and shutdown happens only
            ' through mnuFileExit_Click. Close reasons other than Task Manager and user closing
            ' skip the dialog and go straight there.
            eventArgs.Cancel = True

            If eventArgs.CloseReason = CloseReason.TaskManagerClosing Then

                Log("--- TaskManager exit ---")

                ' On a Task Manager close, logs are submitted and the exit path below still runs,
                ' without a confirmation dialog.
                goConverted.SubmitLogs()

            ElseIf eventArgs.CloseReason = CloseReason.UserClosing Then

                Dim bCloseVT, bDoNotAskAgain As Boolean
                ' When the ConfirmClose key is missing, the default of True means the dialog is
                ' shown.
                If goGlobals.goIni.LoadData(INI_SECT_OPTIONS, "ConfirmClose", True) = True Then
                    ' Display dialog to confirm close
                    Call InitCloseConfirm(bCloseVT, bDoNotAskAgain)
                    ' The "do not ask again" choice is saved even if the user then declines to
                    ' close.
                    If bDoNotAskAgain Then
                        ' Skip dialog in future
                        goGlobals.goIni.SaveData(INI_SECT_OPTIONS, "ConfirmClose", False)
                    End If
                    If bCloseVT = False Then
                        Exit Sub
                    End If
                End If
            End If

            ' They clicked ok or don't confirm closing
            Call mnuFileExit_Click(eventSender, New System.EventArgs())


            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, True)
        End Try

    End Sub

    ''' <summary>
    ''' Only a Yes result counts as closing. No, Cancel or dismissing the dialog gives False. If an
    ''' exception is caught, both ByRef values keep whatever the caller passed in.
    ''' </summary>
    Public Sub InitCloseConfirm(ByRef bCloseVT As Boolean, ByRef bDoNotAskAgain As Boolean)

        Dim sNativeExceptionInfo As String = String.Empty

        Try

            Dim dlg As frmConfirmClose = New frmConfirmClose

            Dim res As DialogResult = dlg.ShowDialog()
            bCloseVT = (res = DialogResult.Yes)

            bDoNotAskAgain = dlg.DoNotAskAgain

            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' explicitly.
            dlg.Dispose()
            dlg = Nothing
            Exit Sub

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, False)
        End Try
    End Sub

    ''' <summary>
    ''' Each caption goes through TL for localization, and the &amp; marks the keyboard mnemonic.
    ''' Menu items not listed here keep their designer text.
    ''' </summary>
    Protected Overrides Sub TranslateForm()
        mnuFile.Text = TL("&File")
        mnuFileNew.Text = TL("&New...")
        mnuFileOpen.Text = TL("&Open...")
        mnuFileMainImport.Text = TL("&Import Symbols")
        mnuFileImportBrowse.Text = TL("&browse...")
        mnuFileSaveAs.Text = TL("&Save As...")
        mnuFileDelete.Text = TL("&Delete")
        mnuFileExit.Text = TL("&Exit")

        mnuEdit.Text = TL("&Edit")
        mnuEditDataSettings.Text = TL("&Data Settings...")
        mnuEditSymbolList.Text = TL("&Symbol List...")
        mnuEditServerSettings.Text = TL("S&erver Settings...")
        mnuEditChartOptions.Text = TL("&Chart Options...")
        mnuEditMapOptions.Text = TL("&Map Options...")
        mnuEditLeadingIndicator.Text = TL("&Leading Indicator...")
        mnuEditTransform.Text = TL("&Transform...")

        mnuView.Text = TL("&View")
        mnuViewCharts.Text = TL("&Charts")
        mnuViewList.Text = TL("&List")
        mnuViewList2.Text = TL("&Second List")
        mnuViewPlaybackFeature.Text = TL("&Playback Feature")
        mnuViewBrokerage.Text = TL("&Brokerage")
        mnuViewPositions.Text = TL("P&ositions")
        mnuViewFulcrumManager.Text = TL("&Fulcrum Trading Manager")
        mnuViewTradeThrottle.Text = TL("&Trade Throttle")

        mnuTools.Text = TL("&Tools")
        mnuToolsInitializeDatafeed.Text = TL("&Connect to Datafeed")
        mnuToolsDisconnect.Text = TL("&Disconnect from Datafeed")
        mnuToolsEnableGeometryServer.Text = TL("Enable &Geometry Server")
        mnuToolsDisableGeometryServer.Text = TL("D&isable Geometry Server")
        mnuEditBackupGroupsLocation.Text = TL("&Backup Group Location")
        mnuEditRestoreGroupsLocation.Text = TL("Restore &Group Location")
        mnuEditResetGroupsLocation.Text = TL("&Reset Group Location")
        mnuViewReset.Text = TL("&Reset View")
        mnuViewCheckSpeed.Text = TL("&Check Video Card &Speed")
        mnuToolsOptions.Text = TL("&Options...")

        mnuWindowTileVerticle.Text = TL("Tile &Vertical")
        mnuWindowTileHorizontal.Text = TL("Tile &Horizontal")
        mnuWindowHideShowCharts.Text = TL("Hide/&Show Charts")
        mnuWindowCloseAllCharts.Text = TL("Close &All Charts")
        mnuWindow.Text = TL("&Window")

        mnuHelp.Text = TL("&Help")
        mnuHelpContents.Text = TL("&Contents...")
        mnuHelpIndicatorsSystems.Text = TL("&Indicators And Systems...")
        mnuHelpTutorials.Text = TL("&Tutorials")
        mnuHelpManuals.Text = TL("&Manuals")
        mnuHelpDalrizaOnTheWeb.Text = TL("&Dalriza On The Web")
        mnuHelpVelmeVikHome.Text = TL("&VelmeVik Home")
        mnuHelpGXTraderQuickStart.Text = TL("Quick Start")
        mnuHelpTechnicalSupport.Text = TL("&Technical Support")
        mnuHelpRegistration.Text = TL("&Registration...")
        mnuHelpAbout.Text = TL("&About")

        mnuPopupAddToWatchList.Text = TL("Add to &WatchList")
        mnuPopupReload.Text = TL("&Reload Data")
        mnuPopupReloadAllData.Text = TL("Reload &All Data")

        mnuPopupAlertsDelete.Text = TL("Delete")
        mnuPopupAlertsDeleteAll.Text = TL("Delete All Alerts")
        mnuPopupAlertsDeleteAllUnacknowledged.Text = TL("Delete All UnAcknowledged Alerts")
        mnuPopupAlertsDeleteAllAcknowledged.Text = TL("Delete All Acknowledged Alerts")
        mnuPopupAlertsDeleteAllWatchlistItems.Text = TL("Delete All WatchList items")

        mnuPopupChartBookAdd.Text = TL("&Add Layout")
        mnuPopupChartBookDelete.Text = TL("&Delete")
        mnuPopupChartBookRename.Text = TL("&Rename")
        mnuPopupChartBookCopyLayout.Text = TL("&Copy to New Layout")

        mnuPopupLeadingIndicatorEnable.Text = TL("&Enable Alert")
        mnuPopupLeadingIndicatorSilence.Text = TL("&Silence Alert")
        mnuPopupLeadingIndicatorProperties.Text = TL("&Alert Properties...")
        mnuPopupLeadingIndicatorAddClocks.Text = TL("&Add")
        mnuPopupLeadingIndicatorNewClock.Text = TL("&New")
        mnuPopupLeadingIndicatorRemoveClock.Text = TL("&Remove")

        mnuPopupPlaybackPlay.Text = TL("&Play")
        mnuPopupPlaybackPause.Text = TL("P&ause")
        mnuPopupPlaybackStop.Text = TL("&Stop")
        mnuPopupPlaybackProperties.Text = TL("P&roperties...")

        mnuPopupEditTransformMultiplier.Text = TL("&Edit Transform Multiplier")
    End Sub

    ''' <summary>
    ''' The work is handed to goConverted. Load makes this item visible only after a successful
    ''' launch with an API broker or GXTrader present.
    ''' </summary>
    Public Sub mnuEditBrokerSettings_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles mnuEditBrokerSettings.Click

        Dim sNativeExceptionInfo As String = String.Empty

        Try

            Call goConverted.mnuEditBrokerSettingsClick()

            Exit Sub
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeExceptionInfo)
            Call LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeExceptionInfo, True)
        End Try

    End Sub

End Class
