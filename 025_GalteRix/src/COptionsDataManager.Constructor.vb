Option Strict On
Option Explicit On

Partial Public Class COptionsDataManager

    ''' <summary>
    ''' The manager with an empty cache. Updates that finish on a pool thread are merged into the
    ''' cache on the thread that created the manager (the program's main thread).
    ''' </summary>
    Public Sub New()
        maoOptionData = New Dictionary(Of String, COptionable)(StringComparer.OrdinalIgnoreCase)
        moSemaphore = New Threading.Semaphore(1, 1)
        moThreadSemaphore = New Threading.Semaphore(1, 1)
        ' The database versions: the first with the underlying symbols table, and the least
        ' this manager reads.
        moDbVersionUnderlying = New Version(2, 0)
        moDbVersionRequired = New Version(1, 0)
        moThreadSynch = New Windows.Forms.UserControl
        Dim hHandle As IntPtr = moThreadSynch.Handle
        moUpdateOptionableInCache = AddressOf UpdateOptionableInCache
        moQueuedRequests = New HashSet(Of String)
    End Sub

End Class
