Option Strict On
Option Explicit On

Imports VTBase80

''' <summary>
''' A small window showing a message and a progress bar while a long job runs (strategies being
''' upgraded). With bCancel a Cancel button sets Cancelled.
''' </summary>
Public Class frmProgress
    Inherits VTBase80.frmBase

    Friend lblMessage As New Label
    Friend prgProgress As New ProgressBar
    Friend WithEvents cmdCancel As New Button
    Private mbCancelled As Boolean

    Public Sub New()
        MyBase.New()
        FormBorderStyle = FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(360, 100)
        lblMessage.SetBounds(8, 8, 344, 32)
        prgProgress.SetBounds(8, 44, 344, 18)
        cmdCancel.SetBounds(277, 68, 75, 25)
        cmdCancel.Visible = False
        Controls.AddRange(New Control() {lblMessage, prgProgress, cmdCancel})
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdCancel.Text = TL("Cancel")
    End Sub

    ''' <summary>
    ''' The range of the bar, the owner window (IntPtr.Zero for none; the form stays on top of it),
    ''' the title, and whether the job may be cancelled.
    ''' </summary>
    Public Sub Initialize(ByVal nMin As Integer, ByVal nMax As Integer, ByVal hWndOwner As IntPtr, ByVal sTitle As String, ByVal bCancel As Boolean)
        prgProgress.Minimum = nMin
        prgProgress.Maximum = Math.Max(nMin, nMax)
        prgProgress.Value = prgProgress.Minimum
        Text = sTitle
        cmdCancel.Visible = bCancel
        If hWndOwner <> IntPtr.Zero Then
            Dim oOwner As Control = Control.FromHandle(hWndOwner)
            If TypeOf oOwner Is Form Then Owner = CType(oOwner, Form)
        End If
    End Sub

    ''' <summary>The text above the bar.</summary>
    Public Property Message() As String
        Get
            Return lblMessage.Text
        End Get
        Set(ByVal value As String)
            lblMessage.Text = value
            lblMessage.Refresh()
        End Set
    End Property

    ''' <summary>Moves the bar to nValue (kept inside the range).</summary>
    Public Sub UpdateProgress(ByVal nValue As Integer)
        prgProgress.Value = Math.Min(prgProgress.Maximum, Math.Max(prgProgress.Minimum, nValue))
        prgProgress.Refresh()
        Application.DoEvents()
    End Sub

    ''' <summary>The bar's position.</summary>
    Public ReadOnly Property Progress() As Integer
        Get
            Return prgProgress.Value
        End Get
    End Property

    ''' <summary>True once Cancel was pressed.</summary>
    Public ReadOnly Property Cancelled() As Boolean
        Get
            Return mbCancelled
        End Get
    End Property

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click
        mbCancelled = True
    End Sub

End Class
