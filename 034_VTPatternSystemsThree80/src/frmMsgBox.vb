Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' Modal message dialog that sizes itself to its text, counts down a timeout and closes itself.
''' </summary>
Public Class frmMsgBox


    Private mnTimeoutNumSec As Short
    ''' <summary>
    ''' Value of DateAndTime.Timer, in seconds since midnight, taken when the dialog is shown.
    ''' </summary>
    Private mfTimer As Double

    ''' <summary>
    ''' Blocks until the dialog closes, because ShowDialog is modal.
    ''' </summary>
    Public Sub Activate_Form(ByVal sTitle As String, ByVal sCaption As String, ByVal nTimeout As Short)

        ' The reason why the sTitle value is being passed into this function is
        ' that there may be instances where the function gets called more than
        ' once in succession. In these cases it may be possible to have a Shared Form
        ' which needs to be resized, relabeled, etc. because multiple messages will
        ' be payed. Paying the message is done from this module here which accomplishes
        ' resizing and relabeling the message (in short form).

        ' Error handling

        Dim sMatchValue As String = String.Empty

        Try
            Try

                Dim fMaxHeight As Single
                Dim fCurHeight As Single
                Dim nLine As Integer

                ' Starts at 2 below, and one more is added when any break occurred, so the label
                ' is taller than the text. For example, "a" & vbCr & "b" gives 4 line heights.
                Dim nLineCount As Integer
                Dim nLineLength As Integer

                Dim gr As System.Drawing.Graphics = Me.CreateGraphics
                Dim Size As System.Drawing.SizeF ' Size used for measuring the string length

                Text = sTitle

                ' resize the form to fit the message.

                Size = gr.MeasureString(sCaption, Me.Font)

                ' we have the height of the font: 8 pix (in my case)
                fCurHeight = gr.MeasureString("A", Me.Font).Height

                ' we have the height of the window caption: 20 pixels 
                fMaxHeight = System.Windows.Forms.SystemInformation.CaptionHeight

                ' line counter
                nLineCount = 2

                ' position where the current line starts
                nLineLength = 0

                ' Search through the sCaption variable searching the string
                ' til the end, 'n', is reached.

                For nLine = 1 To Len(sCaption)
                    ' End of sentence (#13 is End of Line)
                    If Asc(Mid(sCaption, nLine, 1)) = 13 Then
                        nLineCount = nLineCount + 1
                        ' The next segment is measured from the character after this break.
                        nLineLength = nLine
                        ' If the length in pixels of a full line from the beginning of the
                        ' line to the current character on the string is > than the
                        ' label's current width, then this must be a new line.
                    ElseIf gr.MeasureString(Mid(sCaption, nLineLength + 1, (nLine - nLineLength)), Me.Font).Width > lblMessage.Width Then
                        ' Estimates wrapping by measuring from line start to the current character
                        ' against the label width as it is before resizing.
                        nLineCount = nLineCount + 1
                        nLineLength = nLine

                    End If
                Next nLine

                ' Adding the last line...
                If nLineLength > 0 Then nLineCount = nLineCount + 1

                ' Put the new Message on the label
                lblMessage.Text = sCaption
                ' and update the Label's height
                lblMessage.Height = CInt(nLineCount * fCurHeight)

                'if the window's width < the width of the sentence, then set the
                'window's width to the width of the entire length of the sentence.
                If Size.Width < lblMessage.Width Then

                    ' Size.Width is the unwrapped caption width. This only narrows the label and
                    ' never widens it past its designer width.
                    If (Size.Width < (cmdOK.Width * 2)) Then
                        'if the string's length < 2 times width of command button
                        'then set the window's size to 2 times the width of
                        ' the button, (aesthetic sense)
                        lblMessage.Width = cmdOK.Width * 2
                    Else
                        lblMessage.Width = CInt(Size.Width)
                    End If

                End If

                ' update the form's size
                Me.ClientSize = New System.Drawing.Size(lblMessage.Left + lblMessage.Width, Me.ClientSize.Height)

                ' Centres the button after the form width is final.
                cmdOK.Left = CInt(((Me.ClientRectangle.Width - cmdOK.Width) / 2))
                ' Leaves one button height of space below the label.
                cmdOK.Top = lblMessage.Top + lblMessage.Height + cmdOK.Height
                Me.Height = CInt((fMaxHeight + cmdOK.Top + cmdOK.Height) * 1.2) ' * 1.2 seems 'more' pretty!

                ' Adjust elapsed time
                Size = gr.MeasureString("000", Me.Font)
                ' Places the countdown at the bottom right, sized for three digits.
                lblElapsed.Left = CInt(Me.ClientRectangle.Width - Size.Width)
                lblElapsed.Top = CInt(Me.ClientRectangle.Height - Size.Height)
                gr.Dispose()

                ' Who wants to wait for a timeout?
                mnTimeoutNumSec = nTimeout
                mfTimer = DateAndTime.Timer
                tmrElapsed.Enabled = True

                If Not (goMouse Is Nothing) Then goMouse.Pointer = VTBase80.enuMousePointers.enuArrowHourGlass
                Me.TopMost = True
                ' Returns when cmdOK or the timer closes the form. The pointer is then restored.
                Me.ShowDialog()
                tmrElapsed.Enabled = False
                If Not (goMouse Is Nothing) Then goMouse.Done()

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatchValue)
            ' Reached only by an exception escaping the inner handler, and only when
            ' FilterNativeException accepts it.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMatchValue, False)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click

        ' Error handling
        Dim sMatchValue As String = String.Empty

        Try
            Try
                Try

                    Me.Close()

                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                End Try

                Exit Sub

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatchValue)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMatchValue, True)
        End Try

    End Sub

    Private Sub tmrElapsed_Tick(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles tmrElapsed.Tick

        ' Error handling
        Dim sMatchValue As String = String.Empty

        Try
            Try
                Try

                    Dim fElapse As Double

                    ' The Windows Forms Timer ticks every 100 ms by default, and no Interval is
                    ' set.
                    fElapse = DateAndTime.Timer - mfTimer
                    If fElapse < 0 Then fElapse = fElapse + 86400

                    ' With nTimeout 5 the label counts 5 down to 0, and the form closes once more
                    ' than 5 seconds have passed.
                    If (fElapse > mnTimeoutNumSec) Then
                        Me.Close()
                    Else
                        ' Fix truncates, so 4.7 seconds elapsed shows 1 for a 5 second timeout.
                        lblElapsed.Text = CStr(mnTimeoutNumSec - Fix(fElapse))
                    End If

                Catch ex As Exception
                    LogError(ex, Err.Number, Err.Description, True)
                End Try

                Exit Sub

            Catch ex As Exception
                LogError(ex, Err.Number, Err.Description, True)
            End Try

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sMatchValue)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMatchValue, True)
        End Try

    End Sub

End Class
