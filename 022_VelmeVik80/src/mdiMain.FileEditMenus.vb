' Menu handlers for the main MDI window, most of which forward a click straight to a same-named
' method on goConverted. The File handlers first fill in one of the two common dialogs and then
' pass the chosen path on. CommonDialog1Open is shared by the delete, open and import handlers, so
' each of them resets its extension, filter, folder, file name and title before showing it. The
' recent-profile handler finds its entry by position between the two separator fields. The
' all-sessions toggle keeps the menu check, goGlobals and goDataServer in step. Every handler
' wraps its body in the same Try block, whose Catch When filter decides whether the error is
' logged here.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80
Imports VCheck.modLocalize
Imports VTCore80
Imports VTUtility80.modUtilityMain
Imports VTUtility80.modAppUtils
Imports VTProcess80.modMain
Imports VTUtility80.modUtility

Partial Public Class mdiMain
	Inherits frmDirectX
	Implements VTBase80.INSMouseForm, VTBase80.IVTMDIMainUI, VTBase80.IVTEXE

	''' <summary>
	''' Separators bracketing the recent-profile entries in the File menu; mnuFileOpenProfile_Click
	''' gets their indexes through GetMenuBounds to work out which stored file a clicked item stands
	''' for.
	''' </summary>
	Public WithEvents mnuFileOpenSeparatorPre As System.Windows.Forms.ToolStripSeparator
	Public WithEvents mnuFileOpenSeparatorPost As System.Windows.Forms.ToolStripSeparator
	''' <summary>
	''' Its DropDownItems are indexed by position in mnuFileOpenProfile_Click, so adding or removing
	''' items between the separators changes which stored entry each position reads.
	''' </summary>
	Public WithEvents mnuFile As System.Windows.Forms.ToolStripMenuItem

	''' <summary>
	''' Handlers of this shape hold no logic of their own: the menu action lives in the matching
	''' goConverted method, and this layer only adds error logging around it.
	''' </summary>
	Sub mnuEditTradePlans_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditTradePlans.Click
		' Handed to the exception filter and later placed in the log text after the
		' native-exception header.
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuEditTradePlansClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			' The When filter runs before the stack unwinds, so exceptions it rejects are not
			' caught here and travel on past the handler; in a Catch block Visual Basic also sets
			' the Err object from ex, which is where Err.Number and Err.Description come from.
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuEditPatterns_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditPatterns.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuEditPatternsClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuEditToDoList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditToDoList.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuEditToDoListClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Private Sub mnuEditEliteTrader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditEliteTrader.Click
		Dim nativeInfo As String = String.Empty
		Try
			' Private, with sender and e, but wired through Handles exactly like its Public
			' neighbours.
			goConverted.mnuEditEliteTraderClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuEditVotePCs_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditVotePCs.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuEditVotePCsClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuEditVBA_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuEditVBA.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuEditVBAClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Private Sub mnuEditSetups_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEditSetups.Click
		Dim nativeInfo As String = String.Empty
		Try
			' The only handler here that goes to goEasySetupManager instead of goConverted;
			' whatever Edit returns, the handler does nothing further.
			If goEasySetupManager.Edit() Then
			End If
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuExchangeEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuExchangeEdit.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuExchangeEditClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuFileImportData_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileImportData.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuFileImportDataClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuPrintReports_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPrintReports.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuPrintReportsClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	''' <summary>
	''' Public, unlike most neighbours, so it can also be called directly as a method of the form.
	''' </summary>
	Public Sub mnuTools_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTools.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuToolsClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuHelpDalrizaClub_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHelpDalrizaClub.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuHelpDalrizaClubClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuHolidayEdit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuHolidayEdit.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuHolidayEditClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuViewBrokerage_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewBrokerage.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuViewBrokerageClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Private Sub mnuViewQuickTrade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewQuickTrade.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuViewQuickTradeClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuViewPositions_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewPositions.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuViewPositionsClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuViewFulcrumManager_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuViewFulcrumManager.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuViewFulcrumManagerClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Private Sub mnuViewTradeThrottle_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewTradeThrottle.Click
		Dim nativeInfo As String = String.Empty
		Try
			goConverted.mnuViewTradeThrottleClick()
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Private Sub mnuViewAllSessions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewAllSessions.Click
		Dim nativeInfo As String = String.Empty
		Try
			' The check is flipped first so that the flag stored in goGlobals and the one sent to
			' goDataServer both read the new state; if UpdateAllSessions throws, the check mark
			' and goGlobals.AllSessions stay changed.
			mnuViewAllSessions.Checked = Not mnuViewAllSessions.Checked

			goGlobals.AllSessions = mnuViewAllSessions.Checked
			goDataServer.UpdateAllSessions(mnuViewAllSessions.Checked)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuFileDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileDelete.Click
		Dim nativeInfo As String = String.Empty
		Try
			Dim FileName As String

			' Uses the Open dialog with CheckFileExists and CheckPathExists, so only an existing
			' map can be picked for deletion.
			CommonDialog1Open.DefaultExt = "vtp"
			CommonDialog1Open.Filter = TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
			CommonDialog1Open.InitialDirectory = AppPath & "\PROFILES"
			' Cleared so a name left from an earlier use of the shared dialog is not offered
			' again; if the user cancels, FileName stays empty and that empty string is what
			' goConverted receives.
			CommonDialog1Open.FileName = ""
			CommonDialog1Open.Title = TL("Delete Map")
			CommonDialog1Open.CheckFileExists = True
			CommonDialog1Open.CheckPathExists = True
			CommonDialog1Open.ShowReadOnly = False
			CommonDialog1Open.ShowDialog()

			FileName = CommonDialog1Open.FileName
			goConverted.mnuFileDeleteClick(FileName)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuFileNew_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileNew.Click
		Dim nativeInfo As String = String.Empty
		Try
			Dim FileName As String

			' The Save dialog is set up without the existence checks used for Open, so the name of
			' a map that does not exist yet can be typed.
			CommonDialog1Save.DefaultExt = "vtp"
			CommonDialog1Save.Filter = TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
			CommonDialog1Save.InitialDirectory = AppPath & "\PROFILES"
			CommonDialog1Save.FileName = ""
			CommonDialog1Save.Title = TL("New Map")

			CommonDialog1Save.ShowDialog()
			FileName = CommonDialog1Save.FileName

			' As with delete, a cancelled dialog leaves FileName empty and it is passed on
			' unchanged.
			goConverted.mnuFileNewClick(FileName)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Sub mnuFileOpen_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuFileOpen.Click
		Dim nativeInfo As String = String.Empty
		Try
			Dim FileName As String

			' Same settings as the delete handler apart from the title, because both share
			' CommonDialog1Open and must overwrite whatever the last user left in it.
			CommonDialog1Open.DefaultExt = "vtp"
			CommonDialog1Open.Filter = TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
			CommonDialog1Open.InitialDirectory = AppPath & "\PROFILES"
			CommonDialog1Open.FileName = ""
			CommonDialog1Open.Title = TL("Open Map")
			CommonDialog1Open.CheckFileExists = True
			CommonDialog1Open.CheckPathExists = True
			CommonDialog1Open.ShowReadOnly = False

			CommonDialog1Open.ShowDialog()
			FileName = CommonDialog1Open.FileName

			goConverted.mnuFileOpenClick(FileName)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Public Sub mnuFileOpenProfile_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim bottom As Integer
		Dim top As Integer
		Dim nativeInfo As String = String.Empty
		Try
			Dim position As Integer
			Dim lastPosition As Integer
			Dim FileName As String

			' top and bottom come back as the DropDownItems indexes of the two separators, and the
			' loop below works only with those indexes.
			GetMenuBounds(mnuFile, mnuFileOpenSeparatorPre, mnuFileOpenSeparatorPost, top, bottom)

			'presets are after the seperator and before the files
			position = top + 1
			lastPosition = bottom - 1

			' Example: with top 3 and bottom 7, items 4, 5 and 6 are checked and map to keys "1",
			' "2" and "3"; if bottom is top + 1 there are no entries and the loop body never runs.
			For position = position To lastPosition
				' A reference comparison, so entries that show the same text still resolve to
				' their own positions.
				If mnuFile.DropDownItems.Item(position) Is eventSender Then
					'open the profile
					FileName = goGlobals.goIni.LoadData(INI_SECT_RECENTFILES, CStr(position - top), "")
					goConverted.mnuFileOpenProfileClick(FileName)
					' Stops at the first match, because each menu item appears only once.
					Exit For
				End If
			Next position
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Public Sub mnuFileImportList_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim nativeInfo As String = String.Empty
		Try
			Dim impObj As CSymbolImport
			Dim SymbolListName As String
			Dim menuitem As ToolStripMenuItem

			impObj = New CSymbolImport

			' The clicked item's visible text becomes the list name, so any change to the menu
			' text changes the name handed to goConverted; a sender that is not a
			' ToolStripMenuItem makes CType throw into the Catch filter.
			menuitem = CType(sender, ToolStripMenuItem)
			SymbolListName = menuitem.Text

			goConverted.mnuFileImportListClick(SymbolListName)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub

	Public Sub mnuFileImportFromOtherProducts_Click(ByVal sender As System.Object, ByVal eventArgs As System.EventArgs)
		Dim nativeInfo As String = String.Empty
		Try
			Dim inst As CSymbolImport
			Dim FileName As String
			Dim SymbolList As Boolean
			Dim isOmni6 As Boolean
			Dim ifilter As Short
			Dim sMuiltipleFilter As String

			Dim mnuItem As ToolStripItem
			Const PROFILE_FILTER_INDEX As Short = 1
			Const MAP_FILTER_INDEX As Short = 2

			inst = New CSymbolImport

			FileName = ""

			mnuItem = CType(sender, ToolStripItem)
			' The Tag carries the source directory; a Tag of Nothing leaves sDirectory as Nothing,
			' and the EndsWith call below then throws.
			Dim sDirectory As String = CType(mnuItem.Tag, String)
			' Just In Case
			If sDirectory.EndsWith("\") Then
				' Example: "D:\App\" becomes "D:\App", so appending "\PROFILES" later gives
				' "D:\App\PROFILES" with a single separator; only one trailing backslash is
				' removed.
				sDirectory = sDirectory.Remove(sDirectory.Length - 1)
			End If
			' InStr returns 0 when the text is absent and compares case-sensitively under the
			' default Option Compare Binary. Any directory without "VelmeVik" in it is treated
			' as the other product.
			isOmni6 = InStr(sDirectory, "VelmeVik") = 0

			' True only when the text begins with "Scans" at position 1, compared
			' case-sensitively; in that case no dialog opens and FileName stays empty for the
			' final call.
			SymbolList = InStr(1, sDirectory, "Scans") = 1
			If Not SymbolList Then
				' The default extension follows the same directory test as the preselected filter
				' and the title.
				CommonDialog1Open.DefaultExt = CStr(IIf(isOmni6, "otp", "vtp"))
				CommonDialog1Open.Filter = TL("OmniTrader Profiles (*%1;*%2)|*%1;*%2", ".otp", ".mdb", ".otp", ".mdb") & "|" & TL("VelmeVik Maps (*%1)|*%2", ".vtp", ".vtp")
				' Import types 0 to 2 may each append a filter, and empty results are skipped; the
				' two fixed entries stay at positions 1 and 2 either way, which the index
				' constants rely on. If all three are non-empty, the dialog lists five filters.
				For ifilter = 0 To 2
					sMuiltipleFilter = inst.FileFilterInfo(CType(ifilter, enuImportType))
					If sMuiltipleFilter <> "" Then
						CommonDialog1Open.Filter = CommonDialog1Open.Filter & "|" & sMuiltipleFilter
					End If
				Next ifilter
				' The filter matching the source product is preselected: profiles for the other
				' product, maps for a VelmeVik directory.
				CommonDialog1Open.FilterIndex = CInt(IIf(isOmni6, PROFILE_FILTER_INDEX, MAP_FILTER_INDEX))
				' Uses the trimmed directory, so a trailing backslash in the Tag does not double
				' the separator here.
				CommonDialog1Open.InitialDirectory = sDirectory & "\PROFILES"
				CommonDialog1Open.FileName = ""
				' The title follows isOmni6: the profile wording for the other product, the map
				' wording otherwise.
				CommonDialog1Open.Title = CStr(IIf(isOmni6, TL("Import symbols from Profile"), CStr(IIf(Not isOmni6, TL("Import symbols from Map"), TL("Import symbols from Text files")))))
				CommonDialog1Open.CheckFileExists = True
				CommonDialog1Open.CheckPathExists = True
				CommonDialog1Open.ShowReadOnly = False

				CommonDialog1Open.ShowDialog()
				FileName = CommonDialog1Open.FileName
			End If
			' Both branches end here; SymbolList tells goConverted whether FileName came from the
			' dialog or was left empty for a Scans directory.
			goConverted.mnuFileImportFromOtherProductsClick(SymbolList, FileName)
		Catch ex As Exception When modOTError.FilterNativeException(IntPtr.Zero, nativeInfo)
			modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeInfo, True)
		End Try
	End Sub
End Class
