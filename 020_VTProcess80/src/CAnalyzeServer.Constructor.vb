Option Strict Off
Option Explicit On
Imports VTBase80

Partial Public Class CAnalyzeServer

    ''' <summary>
    ''' The analysis of each symbol (CAnalyze), by its key (CProcessUtils.Key).
    ''' </summary>
    Private mcolAnalysis As New SortedList(Of String, CAnalyze)

    ''' <summary>
    ''' The analysis server starts with analysis switched on (signals, patterns and orders) and its
    ''' worker thread (WorkIt) waiting for queued votes.
    ''' </summary>
    Public Sub New()
        mcolNotify = New SortedList(Of String, INSAnalyzeNotify)
        moVoteLock = New System.Threading.ReaderWriterLock
        moBusyLock = New System.Threading.ReaderWriterLock
        moVoteInfo = New SortedList(Of String, TypeVoteInformation)
        moSignalEvent = New System.Threading.ManualResetEvent(False)
        mbAnalyze = True
        mbAnalyzeSignals = True
        mbAnalyzePatterns = True
        mbAnalyzeUpdateOrders = True

        moThread = New System.Threading.Thread(AddressOf WorkIt)
        moThread.Name = "Analysis"
        moThread.IsBackground = True
        moThread.Start()
    End Sub

End Class
