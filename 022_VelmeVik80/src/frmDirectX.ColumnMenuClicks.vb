' Routes clicks from the form's popup menus to matching methods on goConverted, one handler per
' menu item. The menus cover basket, group or symbol, chart book and column items. Each handler
' wraps a single delegated call in a Try. The Catch asks VTBase80.modOTError.FilterNativeException
' whether to handle the exception. An accepted exception is logged through LogError, with the
' managed stack trace and any native information text. The LTime and STime items pass the clicked
' item's Text to goConverted. Every other handler passes nothing. Handlers share no state: each
' declares its own local string for the native information.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Partial Public Class frmDirectX
    Inherits VTBase80.frmBase
    Implements VTBase80.IVTMDIMainUIPopup


    ' ***************************
    ' Popup menu
    ' ***************************

    Private Sub mnuPopupCloseBasket_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupCloseBasket.Click
        ' The string starts as String.Empty, so the concatenation in the Catch always has a value.
        ' If the filter call fills it in, that text is what gets logged. Otherwise the log entry
        ' ends with the header followed by nothing.
        Dim strNativeErrorInfoStack As String = String.Empty
        ' A When filter is evaluated before the runtime unwinds the stack, so
        ' FilterNativeException runs while the faulting frames still exist. If it returns anything
        ' but True, the exception is not caught here and continues up to whatever raised the Click
        ' event.
        Try

            ' This forwards to mnuPopupCloseBasketPositionsClick, whose name differs from this
            ' handler's. When tracing what the menu does, search for that name rather than the
            ' menu item's. Sender and e are ignored.
            goConverted.mnuPopupCloseBasketPositionsClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            ' Visual Basic sets the Err object from ex on entry to a Catch block, so Err.Number
            ' and Err.Description describe the same exception as ex. The fourth argument joins the
            ' stack trace, a line break plus one blank line, the header line "NATIVE EXCEPTION
            ' INFO/STACK:" and then the native text.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' This handler is Public, unlike the column handlers below, so other code can call it
    ''' directly. Both arguments are ignored, so any values work. The only effect is the single
    ''' goConverted call.
    ''' </summary>
    Public Sub mnuRemoveGroupOrSymbol_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuRemoveGroupOrSymbol.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuRemoveGroupOrSymbolClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            ' Nothing is rethrown, so once the filter accepts an exception the click ends after
            ' logging and no exception reaches the event's caller.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try

    End Sub

    ''' <summary>
    ''' This handler and the four chart-book handlers below (Delete, CopyLayout, Rename, Print) each
    ''' forward to the goConverted method named after their menu item. None of them passes
    ''' arguments, and all use the same filtered logging.
    ''' </summary>
    Public Sub mnuPopupChartBookAdd_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupChartBookAdd.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' No checks or state changes happen in this handler before the call. Anything the add
            ' operation requires is up to goConverted.mnuPopupChartBookAddClick.
            goConverted.mnuPopupChartBookAddClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try

    End Sub


    Public Sub mnuPopupChartBookDelete_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupChartBookDelete.Click
        ' A new string is declared on each click, so native information captured for one failed
        ' click never carries into another click's log entry.
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupChartBookDeleteClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try

    End Sub

    Public Sub mnuPopupChartBookCopyLayout_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupChartBookCopyLayout.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupChartBookCopyLayoutClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            ' This log format is repeated verbatim in every handler in the class. Changing it in
            ' one place makes that entry differ from the rest unless all are changed together.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Public Sub mnuPopupChartBookRename_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupChartBookRename.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' No text is passed, unlike the LTime and STime handlers below, so the clicked item's
            ' caption plays no part in renaming here.
            goConverted.mnuPopupChartBookRenameClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub


    Public Sub mnuPopupChartBookPrint_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles mnuPopupChartBookPrint.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        ' The Try covers only this one call. An exception raised anywhere inside the printing call
        ' reaches the same filter as any other.
        Try

            goConverted.mnuPopupChartBookPrintClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    ' ********************************
    ' Column popup menu
    ' ********************************
    Private Sub mnuPopupColumnsRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsRemove.Click
        ' The column popup handlers from here on are Private. They are reached only through their
        ' Handles clauses or from code inside frmDirectX.
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' The delegated method gets no information about which column or row was under the
            ' menu. Whatever it acts on must come from state it already holds.
            goConverted.mnuPopupColumnsRemoveClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsAbove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsAbove.Click
        Dim strNativeErrorInfoStack As String = String.Empty

        Try

            ' Above, Below and Body each call a parameterless goConverted method with a matching
            ' name. The clicked menu item is not passed on, so these three differ only in which
            ' method they call.
            goConverted.mnuPopupColumnsAboveClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub


    Private Sub mnuPopupColumnsBelow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsBelow.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsBelowClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsBody_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsBody.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' The event argument e is ignored here, as in every handler in this file.
            goConverted.mnuPopupColumnsBodyClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLastPrice_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLastPrice.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' Like the other parameterless column handlers, this one returns as soon as the
            ' goConverted call returns or an accepted exception has been logged.
            goConverted.mnuPopupColumnsLastPriceClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLeadingComp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLeadingComp.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' LeadingComp forwards to mnuPopupColumnsCompClick, a name that drops "Leading". Keep
            ' this pairing in mind when renaming either side.
            goConverted.mnuPopupColumnsCompClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime1.Click
        Dim strNativeErrorInfoStack As String = String.Empty

        Try

            ' Sender is the clicked ToolStripMenuItem, and its Text is the caption shown in the
            ' menu. A sender of another type makes CType throw InvalidCastException, and a Nothing
            ' sender makes the Text access throw NullReferenceException. Both are raised inside
            ' the Try and go through the filter.
            goConverted.mnuPopupColumnsLTime1Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' LTime2 to LTime7 repeat this pattern, each calling the goConverted method with the same
    ''' number. Each Handles clause names exactly one item, so a further item needs its own handler.
    ''' </summary>
    Private Sub mnuPopupColumnsLTime2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime2.Click
        Dim strNativeErrorInfoStack As String = String.Empty

        Try

            ' The caption is read at click time. If code or the designer changes this item's Text,
            ' the string goConverted receives changes with it.
            goConverted.mnuPopupColumnsLTime2Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime3.Click
        Dim strNativeErrorInfoStack As String = String.Empty

        Try

            goConverted.mnuPopupColumnsLTime3Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime4.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' The numbers in handler and method names are matched by hand. Wiring LTime4's item to
            ' another number's method would pass this caption to the wrong routine.
            goConverted.mnuPopupColumnsLTime4Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime5.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsLTime5Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime6.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsLTime6Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsLTime7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsLTime7.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsLTime7Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    ''' <summary>
    ''' The STime items mirror the LTime group. Each passes the clicked item's Text to the
    ''' goConverted STime method with the same number.
    ''' </summary>
    Private Sub mnuPopupColumnsSTime1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime1.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsSTime1Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime2.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' The cast targets System.Windows.Forms.ToolStripMenuItem specifically. Hooking this
            ' handler to a different control type would fail the cast on every click.
            goConverted.mnuPopupColumnsSTime2Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime3.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsSTime3Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime4.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsSTime4Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime5.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' This handler follows the same one-item, one-method mapping as the other STime
            ' handlers, so its number must stay in step with mnuPopupColumnsSTime5Click.
            goConverted.mnuPopupColumnsSTime5Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime6.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try


            goConverted.mnuPopupColumnsSTime6Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSTime7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSTime7.Click
        Dim strNativeErrorInfoStack As String = String.Empty

        Try

            ' STime7's handler reads the caption the same way as the others. With Option Strict
            ' Off the code compiles without complaint, so a type mismatch with the goConverted
            ' method would only surface when the item is clicked.
            goConverted.mnuPopupColumnsSTime7Click(CType(sender, System.Windows.Forms.ToolStripMenuItem).Text)

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsPattern_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsPattern.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' Pattern and PatternName are separate menu items calling separate goConverted
            ' methods. Neither passes any state from the menu.
            goConverted.mnuPopupColumnsPatternClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsPatternName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsPatternName.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsPatternNameClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsRoof_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsRoof.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' This is a parameterless forward like the others in this menu. Its only visible
            ' behaviour in this class is the delegated call and the filtered logging.
            goConverted.mnuPopupColumnsRoofClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsSetup.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' Event handlers run on the UI thread, so the menu click does not complete until
            ' mnuPopupColumnsSetupClick returns.
            goConverted.mnuPopupColumnsSetupClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub

    Private Sub mnuPopupColumnsStrategyName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPopupColumnsStrategyName.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            ' StrategyName passes no caption, in contrast to the LTime and STime items, so its
            ' menu Text can change without affecting the call.
            goConverted.mnuPopupColumnsStrategyNameClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub


    ''' <summary>
    ''' This item is named differently from the mnuPopupColumns items, yet it routes to
    ''' mnuPopupColumnsAdvClick. When searching, group it with the column popup handlers.
    ''' </summary>
    Private Sub AdvToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AdvToolStripMenuItem.Click
        Dim strNativeErrorInfoStack As String = String.Empty
        Try

            goConverted.mnuPopupColumnsAdvClick()

        Catch ex As Exception When VTBase80.modOTError.FilterNativeException(IntPtr.Zero, strNativeErrorInfoStack) = True
            ' Every handler in this file passes True as the final LogError argument.
            VTBase80.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & strNativeErrorInfoStack, True)
        End Try
    End Sub
End Class
