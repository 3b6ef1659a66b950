Imports System.Windows.Forms

''' <summary>
''' A hidden form made on the UI thread: other threads hand work to that thread through its
''' Invoke/BeginInvoke or through ctlThreadSynchronization's.
''' </summary>
Public Class frmThreadSynch
    Inherits Form

    Public ctlThreadSynchronization As Control

    Public Sub New()
        ctlThreadSynchronization = New Control
        Me.ShowInTaskbar = False
        Me.Controls.Add(ctlThreadSynchronization)
        ' The handles exist from now on, so InvokeRequired answers for this thread.
        Me.CreateHandle()
        ctlThreadSynchronization.CreateControl()
    End Sub
End Class
