' Forwards every click on the main MDI window's test menus, and each tick of tmrEODUpdate, to a
' method of the same name on goConverted, which does the actual work. Each handler follows one
' pattern: declare an empty native-stack buffer, make one forwarding call inside Try, and catch
' only exceptions for which modOTError.FilterNativeException returns True, passing them to
' LogError with the managed and native stack text joined. mnuTestMeasurementSpecific_Click is the
' only handler that passes an argument, the clicked item's caption. No handler keeps state between
' calls, so any state the tests share sits behind goConverted.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Drawing
Imports System.Windows.Forms
Imports VTCore80
Imports VTBase80
Imports ActiveReports.Document
Imports ActiveReports.Design
Imports VTUtility80
Imports VTProcess80
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices

Partial Public Class mdiMain
    Inherits frmDirectX
    Implements IVTEXE
    Implements IVTMDIMainUI
	Implements INSMouseForm
#Region "Method: mnuTestProfiles_Click"
	''' <summary>
	''' Handles binds this method to the Click event of the mnuTestProfiles field of mdiMain, so
	''' renaming either side in only one place breaks the binding at compile time.
	''' </summary>
	Sub mnuTestProfiles_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestProfiles.Click
		' The buffer starts as String.Empty, not Nothing, so the log text built in the Catch block
		' always has a defined tail even if the filter writes nothing into it.
		Dim sNativeStack As String = String.Empty
		Try

            ' This is the only call inside the Try, so any exception it raises goes to the filter
            ' below.
            goConverted.mnuTestProfilesClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			' The When filter runs before the stack unwinds. If FilterNativeException returns
			' False, the exception is not caught here and passes on to whatever called the event.
			' If it returns True, Err has been filled from ex by the time the Catch block runs, so
			' Err.Number and Err.Description describe this same exception. For a managed trace "at
			' A" and a native stack "N", the logged text is "at A", a blank line, the header line,
			' then "N".
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub

    ''' <summary>
    ''' Forwards to goConverted with no arguments, so any locale it switches to is chosen there and
    ''' not by this handler.
    ''' </summary>
    Sub mnuTestLocaleSetToInternational_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestLocaleSetToInternational.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' If this call fails partway, nothing here restores the previous locale; the exception
            ' is only logged when the filter accepts it.
            goConverted.mnuTestLocaleSetToInternationalClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' This handler and mnuTestLocaleSetToInternational_Click reach different goConverted methods,
    ''' so using one does not require having used the other first.
    ''' </summary>
    Sub mnuTestLocaleResetToEnglish_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestLocaleResetToEnglish.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' Same guarded single-call pattern as the other handlers: one forwarding call, with
            ' any exception the filter accepts sent to LogError.
            goConverted.mnuTestLocaleResetToEnglishClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Opens no dialog of its own; whatever list editing happens is done by
    ''' goConverted.mnuTestEditListClick.
    ''' </summary>
    Sub mnuTestEditList_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestEditList.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' The method takes no sender or arguments, so goConverted cannot tell which control
            ' raised the click.
            goConverted.mnuTestEditListClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub
#End Region

#Region "Error handling Tests"
    ''' <summary>
    ''' The error-handling handlers come in Solved and Unsolved pairs, one pair per area. Each
    ''' handler reaches its own goConverted method, so changing one variant never affects its
    ''' partner.
    ''' </summary>
    Sub mnuTestErrorHandlingSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            ' Even when the test raises an error on purpose, it reaches LogError only if
            ' FilterNativeException returns True for it.
            goConverted.mnuTestErrorHandlingSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Unsolved variant is wrapped exactly like the Solved one. Any difference in how far an
    ''' error travels comes from goConverted and from the filter, not from this handler.
    ''' </summary>
    Sub mnuTestErrorHandlingUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The ExchangeMgr pair follows the same Solved and Unsolved split as the general pair above.
    ''' </summary>
    Sub mnuTestErrorHandlingExchangeMgrSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingExchangeMgrSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingExchangeMgrSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The method name uses "UnSolved", matching the control name
    ''' mnuTestErrorHandlingExchangeMgrUnSolved exactly.
    ''' </summary>
    Sub mnuTestErrorHandlingExchangeMgrUnSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingExchangeMgrUnSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingExchangeMgrUnSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Graphs pair forwards to the graph-specific goConverted methods with no arguments.
    ''' </summary>
    Sub mnuTestErrorHandlingGraphsSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingGraphsSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingGraphsSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' A failure is written to the log, then the click returns, and the window stays open.
    ''' </summary>
    Sub mnuTestErrorHandlingGraphsUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingGraphsUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingGraphsUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Indicator pair works the same way, each variant forwarding to its own goConverted
    ''' method.
    ''' </summary>
    Sub mnuTestErrorHandlingIndicatorSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingIndicatorSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingIndicatorSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' No result is returned or shown by this handler, so any outcome of the test must come from
    ''' goConverted or the log.
    ''' </summary>
    Sub mnuTestErrorHandlingIndicatorUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingIndicatorUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingIndicatorUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Measure pair: Solved forwards to goConverted.mnuTestErrorHandlingMeasureSolvedClick.
    ''' </summary>
    Sub mnuTestErrorHandlingMeasureSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingMeasureSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingMeasureSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unsolved forwards to goConverted.mnuTestErrorHandlingMeasureUnsolvedClick, with the same
    ''' filtered Catch.
    ''' </summary>
    Sub mnuTestErrorHandlingMeasureUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingMeasureUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingMeasureUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The LoadSave pair works the same way, so any file work and its failures belong to the
    ''' goConverted method.
    ''' </summary>
    Sub mnuTestErrorHandlingLoadSaveSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingLoadSaveSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingLoadSaveSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' If goConverted raises an exception that the filter rejects, it is not caught here.
    ''' </summary>
    Sub mnuTestErrorHandlingLoadSaveUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingLoadSaveUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingLoadSaveUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Controls pair: Solved forwards to the matching goConverted method.
    ''' </summary>
    Sub mnuTestErrorHandlingControlsSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingControlsSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingControlsSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' Unsolved variant of the Controls pair, wrapped the same way.
    ''' </summary>
    Sub mnuTestErrorHandlingControlsUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingControlsUnsolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingControlsUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The ReportingEngine pair is the last of the error-handling pairs.
    ''' </summary>
    Sub mnuTestErrorHandlingReportingEngineSolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingReportingEngineSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingReportingEngineSolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' The Handles clause names mnuTestErrorHandlingReportingEngineUnSolved while the method and
    ''' the goConverted call use "Unsolved". VB identifiers ignore case, so both spellings refer to
    ''' the same control and method.
    ''' </summary>
    Sub mnuTestErrorHandlingReportingEngineUnsolved_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestErrorHandlingReportingEngineUnSolved.Click
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.mnuTestErrorHandlingReportingEngineUnsolvedClick()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub
#End Region

#Region "Method: mnuTestExchangeInfo_Click"
	''' <summary>
	''' Forwards the exchange-info menu click. Any information shown comes from
	''' goConverted.mnuTestExchangeInfoClick.
	''' </summary>
	Sub mnuTestExchangeInfo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestExchangeInfo.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestExchangeInfoClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub
#End Region

#Region "Method: mnuTestFileMenus_Click"
	''' <summary>
	''' Runs the file-menu test through goConverted. The real file menus of mdiMain are not touched
	''' by this handler itself.
	''' </summary>
	Sub mnuTestFileMenus_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestFileMenus.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestFileMenusClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub
#End Region

#Region "Method: mnuTestGraphicalObjects_Click"
	''' <summary>
	''' Forwards the graphical-objects test click with the same single-call guard.
	''' </summary>
	Sub mnuTestGraphicalObjects_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestGraphicalObjects.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestGraphicalObjectsClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub
#End Region

#Region "Method: mnuTestIndicators_Click"
	''' <summary>
	''' Forwards the indicators test click. This handler is separate from the indicator
	''' error-handling pair above.
	''' </summary>
	Sub mnuTestIndicators_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestIndicators.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestIndicatorsClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub
#End Region

#Region "Method: mnuTestLinks_Click"
	''' <summary>
	''' Forwards the links test click to goConverted.mnuTestLinksClick.
	''' </summary>
	Sub mnuTestLinks_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestLinks.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestLinksClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub
#End Region

#Region "Method: mnuTestTransforms_Click"
	''' <summary>
	''' Forwards the transforms test click to goConverted.mnuTestTransformsClick.
	''' </summary>
	Sub mnuTestTransforms_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestTransforms.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestTransformsClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub
#End Region

#Region "Method: mnuTest<MEASURE>_Click - Runs All Tests - Condensed or Full."
	''' <summary>
	''' Short-run and full-run variants of the all-measurements test sit on separate menu items.
	''' Each reaches its own goConverted method, so how long a run takes is decided there.
	''' </summary>
	Sub mnuTestMeasurementsAllShortRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestMeasurementsAllShortRun.Click
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestMeasurementsAllShortRunClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub

	''' <summary>
	''' Full-run counterpart of mnuTestMeasurementsAllShortRun_Click, wrapped identically.
	''' </summary>
	Sub mnuTestMeasurementsAllFullRun_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestMeasurementsAllFullRun.Click
    Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestMeasurementsAllFullRunClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub

#End Region

#Region "Method: mnuTestMeasurementSpecific_Click"
	' Specific tests for one measure.
	'------------------------------------------------------
	Sub mnuTestMeasurementSpecific_Click(ByVal Sender As System.Object, ByVal eventArgs As System.EventArgs)
		' This method has no Handles clause, so it runs only for menu items whose Click event is
		' attached to it while the program runs. One method can therefore serve any number of
		' generated items.
		Dim sNativeStack As String = String.Empty
		Try


            ' DirectCast requires Sender to be a ToolStripItem or a type derived from it. Any
            ' other sender throws InvalidCastException, which goes through the same filtered Catch
            ' as a test failure.
            Dim oMenuItem As ToolStripItem = DirectCast(Sender, ToolStripItem)
            ' The item's Text is the only thing passed, so the caption picks the measure to test.
            ' Renaming a menu item changes which measure goConverted is asked to run.
            goConverted.mnuTestMeasurementSpecificClick(oMenuItem.Text)

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub
#End Region

#Region "Method: mnuTestUserInterfaceRandom_Click"
	' User Interface random clicking test.
	'------------------------------------------------------
	Sub mnuTestUserInterfaceRandom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestUserInterfaceRandom.Click
		' Forwards the random user-interface test. Random input during this run can trigger other
		' handlers in this class, and each of those logs its own errors.
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestUserInterfaceRandomClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub
#End Region

#Region "Method: mnuTestUserInterfaceSpecificRandom_Click"
	'Specific random testing of one procedure.
	'------------------------------------------------------
	Sub mnuTestUserInterfaceSpecificRandom_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestUserInterfaceSpecificRandom.Click
		' Forwards the single-procedure random test. Which procedure is used is decided inside
		' goConverted, since no argument is passed.
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestUserInterfaceSpecificRandomClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

	End Sub
#End Region

#Region "Method: mnuTestPageUpDown_Click"
	'Test procedure for the page up down function
	'-------------------------------------------------------------
	Sub mnuTestPageUpDown_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuTestPageUpDown.Click
		' Forwards the page up/down test click to goConverted.mnuTestPageUpDownClick.
		Dim sNativeStack As String = String.Empty
		Try

            goConverted.mnuTestPageUpDownClick()

		Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
		End Try

    End Sub
#End Region

#Region "Event Handler for EOD Update Timer.  "
    ''' <summary>
    ''' Runs on every tmrEODUpdate tick and forwards to goConverted.tmrEODUpdateTimer. Each tick is
    ''' guarded on its own, so an error in one tick is logged and does not reach later ticks through
    ''' this handler.
    ''' </summary>
    Private Sub tmrEODUpdate_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrEODUpdate.Tick
        Dim sNativeStack As String = String.Empty
        Try

            goConverted.tmrEODUpdateTimer()

        Catch ex As System.Exception When modOTError.FilterNativeException(IntPtr.Zero, sNativeStack)
            ' A fault that repeats on every tick is logged once per tick, because nothing here
            ' stops the timer.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & ControlChars.CrLf & ControlChars.CrLf & "NATIVE EXCEPTION INFO/STACK:" & ControlChars.CrLf & sNativeStack, True)
        End Try

    End Sub
#End Region

End Class
