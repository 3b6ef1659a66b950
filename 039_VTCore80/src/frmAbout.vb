' Shows a modal about box whose labels are filled with release, edition, licence and customer
' details read from the shared goGlobals and goSecurity objects, and disposes the form once the
' dialog closes. TranslateForm supplies the localized caption and button text through the base
' form.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices
Imports VTBase80
Imports VTEditor80
Imports VTPatternEngine80
Imports VTUIControls80
Imports VTUtility80
Imports VTVotingEngine80
<ComClass("A3437EA6-3A1A-4210-B3BE-1D2453D333A9", "EAF00D12-B1DD-47E3-AA5B-057AD3F77580")> Partial Public Class frmAbout
	Inherits VTBase80.frmBase
	''' <summary>
	''' Each instance can be shown only once, because the form is disposed as soon as ShowDialog
	''' returns.
	''' </summary>
	Public Sub Display(ByVal sEdition As String)
		Dim sNativeStack As String = String.Empty
		Try
			' The width shrinks by the picture's width before the picture is hidden, so the dialog
			' narrows by the space the picture took.
			Me.Width = Me.Width - picFenveLio.Width
			
			picFenveLio.Visible = False
			
			' Alpha and beta show BUILD_NUMBER minus BUILD_OFFSET, so 120 and 100 give "Alpha 20
			' (rev)". The other types use AppMinor followed by REVISION_LETTER, and an unmatched
			' type leaves the label's existing text.
			Select Case goGlobals.RELEASE_TYPE
				Case VTBase80.enuReleaseType.RTEnumAlpha
					lblReleaseNum.Text = "Alpha " & CStr(goGlobals.BUILD_NUMBER - goGlobals.BUILD_OFFSET) & " (" & goGlobals.REVISION & ")"
				Case VTBase80.enuReleaseType.RTEnumBeta
					lblReleaseNum.Text = "Beta " & CStr(goGlobals.BUILD_NUMBER - goGlobals.BUILD_OFFSET) & " (" & goGlobals.REVISION & ")"
				Case VTBase80.enuReleaseType.RTEnumAutoBuild
					lblReleaseNum.Text = "AUTOBUILD " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
				Case VTBase80.enuReleaseType.RTEnumReleaseCandidate
					lblReleaseNum.Text = "Pre-Release " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
				Case VTBase80.enuReleaseType.RTEnumRelease
					lblReleaseNum.Text = "Release " & AppMinor & goGlobals.REVISION_LETTER & " (" & goGlobals.REVISION & ")"
			End Select
			lblProductName.Text = "VelmeVik 8.0"
			lblEdition.Text = sEdition
			' The closing year is read from the clock each time the dialog opens.
			lblCopyright.Text = "Copyright" & Chr(169) & " 2002-" & Now.Year & "  Example Trading Software LLC" & vbNewLine & "All Rights Reserved." & vbNewLine & "Protected by" & vbNewLine & "U.S. Patent No. 7,769,665"
			
			
			' Trim strips surrounding spaces from the stored user and company names.
			lblLicensedTo.Text = "This product is licensed to:" & vbNewLine & Trim(goSecurity.UserName) & vbNewLine & Trim(goSecurity.Company)
			
			lblCustNum.Text = VCheck.modLocalize.TL("Customer Number:") & vbNewLine & goSecurity.CustomerNumber
			
			Me.ShowDialog()
			
			Me.Dispose()
		Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
		End Try
	End Sub
	
	''' <summary>
	''' Localizes the caption and the OK button; the ampersand marks the button's access key.
	''' </summary>
	Protected Overrides Sub TranslateForm()
        Me.Text = VCheck.modLocalize.TL("About VelmeVik")
        cmdOK.Text = VCheck.modLocalize.TL("&OK")
	End Sub
End Class
