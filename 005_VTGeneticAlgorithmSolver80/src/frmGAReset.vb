' Dialog for choosing whether to reset knowledge bases, data samples or both. The caller runs
' Initialize before showing it, which disables options that have nothing to reset. If the dialog
' closes with DialogResult OK, the caller then reads the checkbox states through GetValues.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports VTBase80.modOTError
Imports VCheck.modLocalize

Public Class frmGAReset

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "form events"
    ''' <summary>
    ''' Confirms before closing with OK. The message names what is checked, and only a Yes answer
    ''' sets DialogResult to OK. Answering No leaves the form open, and with nothing checked the
    ''' form closes without setting OK.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        Dim sNativeStack As String = String.Empty

        Try
            Dim sMsg As String

            If (chkResetKBs.Checked And chkResetSamples.Checked) Then
                sMsg = TL("knowledge bases and data samples")
            ElseIf (chkResetKBs.Checked) Then
                sMsg = TL("knowledge bases")
            ElseIf chkResetSamples.Checked Then
                sMsg = TL("data samples")
            Else
                sMsg = ""
            End If

            If chkResetKBs.Checked Or chkResetSamples.Checked Then
                ' The prompt is built from the already translated sMsg and a translated suffix,
                ' and the joined text is passed through TL once more.
                If MsgBox(TL("You are about to delete the " & sMsg & TL(". Are you sure?")), MsgBoxStyle.YesNo, TL("Reset")) = MsgBoxResult.Yes Then
                    DialogResult = System.Windows.Forms.DialogResult.OK
                    Me.Close()
                End If
            Else
                Me.Close()
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            ' Unlike the methods below, the button handlers pass True as LogError's last argument.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try

    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Dim sNativeStack As String = String.Empty

        Try
            Me.Close()
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, True)
        End Try
    End Sub
#End Region

#Region "methods"
    ''' <summary>
    ''' A False argument relabels and disables its checkbox so the user cannot tick it. The checked
    ''' state itself is not changed here.
    ''' </summary>
    Public Sub Initialize(ByVal bKBs As Boolean, ByVal bSamples As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            If Not bKBs Then
                chkResetKBs.Text = TL("No knowledge bases")
                chkResetKBs.Enabled = False
            End If

            If Not bSamples Then
                chkResetSamples.Text = TL("No data samples")
                chkResetSamples.Enabled = False
            End If
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub

    ''' <summary>
    ''' Copies the checked states into the ByRef arguments. A disabled box still reports whatever
    ''' Checked holds.
    ''' </summary>
    Public Sub GetValues(ByRef bDeleteKBs As Boolean, ByRef bDeleteSamples As Boolean)
        Dim sNativeStack As String = String.Empty

        Try
            bDeleteKBs = chkResetKBs.Checked
            bDeleteSamples = chkResetSamples.Checked
        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sNativeStack)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeStack, False)
        End Try

    End Sub
#End Region
End Class
