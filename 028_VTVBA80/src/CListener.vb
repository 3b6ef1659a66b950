Option Strict On

''' <summary>
''' The trace listener the script language writes the scripts' DebugMsg output to: it shows on the
''' IDE's Debug tab.
''' </summary>
Friend Class CListener
    Inherits System.Diagnostics.TraceListener

    Private ReadOnly mfrmIDE As frmIDE

    Public Sub New(ByVal frmOwner As frmIDE)
        mfrmIDE = frmOwner
    End Sub

    Public Overrides Sub Write(ByVal sMessage As String)
        mfrmIDE.ShowDebugMessage(sMessage, True)
    End Sub

    Public Overrides Sub WriteLine(ByVal sMessage As String)
        mfrmIDE.ShowDebugMessage(sMessage & vbCrLf, True)
    End Sub

End Class
