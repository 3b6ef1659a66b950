Option Strict Off
Option Explicit On

Partial Public Class COmniScans

    Private mbInitialized As Boolean
    ''' <summary>True while OmniScans could not be opened on the installed database.</summary>
    Private mbIsCorrupted As Boolean
    Private mbUserAbort As Boolean
    Private mfrmStatus As frmBatchDownload
    Private mfrmGTSettings As frmGroupTraderSettings

End Class
