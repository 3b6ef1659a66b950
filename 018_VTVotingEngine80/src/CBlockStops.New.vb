Option Strict Off
Option Explicit On

Partial Public Class CBlockStops

    ''' <summary>
    ''' A block with no stops yet and the default entry, exit and re-entry executions, until its
    ''' settings are loaded, with its entry settings in use.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mcolStops = New SortedList
        moVote = New CBlockVoting
        mbCacheExits = gbCacheExits
        InitDefaultEntryExecution()
        InitDefaultExitExecution()
        InitDefaultReEntryExecution()
        mbUseEntries = True
    End Sub

End Class
