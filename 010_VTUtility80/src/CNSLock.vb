Imports System.Threading

''' <summary>
''' A named reader/writer lock (the real-time manager's queues and flags, the feed's symbols, the
''' distribution connection). A thread that can't have it within the timeout gets an exception
''' that names the lock, instead of waiting for ever.
''' </summary>
Public Class CNSLock
    Private ReadOnly moLock As New ReaderWriterLock
    Private ReadOnly msName As String
    Private ReadOnly mnTimeout As Integer

    Public Sub New(ByVal sOwner As String, ByVal sName As String, ByVal nTimeout As Integer)
        msName = If(String.IsNullOrEmpty(sOwner), sName, sOwner & "." & sName)
        mnTimeout = nTimeout
    End Sub

    Public Sub AcquireReaderLock()
        Try
            moLock.AcquireReaderLock(mnTimeout)
        Catch ex As ApplicationException
            Throw New ApplicationException(String.Format("{0}: no read access within {1} ms.", msName, mnTimeout), ex)
        End Try
    End Sub

    Public Sub ReleaseReaderLock()
        moLock.ReleaseReaderLock()
    End Sub

    Public Sub AcquireWriterLock()
        Try
            moLock.AcquireWriterLock(mnTimeout)
        Catch ex As ApplicationException
            Throw New ApplicationException(String.Format("{0}: no write access within {1} ms.", msName, mnTimeout), ex)
        End Try
    End Sub

    Public Sub ReleaseWriterLock()
        moLock.ReleaseWriterLock()
    End Sub
End Class
