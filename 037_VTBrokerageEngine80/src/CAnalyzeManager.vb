Imports VTBase80

''' <summary>
''' The sinks that hear the program's analysis (new votes, patterns). The analysis itself runs in
''' the program, which reaches the sinks through the OT utility.
''' </summary>
Public Class CAnalyzeManager
    Implements IAnalyzeManager

    Private moOTUtility As IOTUtility
    Private mcolSinks As New List(Of INSAnalyzeNotify)

    Public Sub New(ByVal oOTUtility As IOTUtility)
        moOTUtility = oOTUtility
    End Sub

    Private Sub Notify(ByVal oNotify As INSAnalyzeNotify) Implements IAnalyzeManager.Notify
        If Not mcolSinks.Contains(oNotify) Then mcolSinks.Add(oNotify)
    End Sub

    Private Sub UnNotify(ByVal oNotify As INSAnalyzeNotify) Implements IAnalyzeManager.UnNotify
        mcolSinks.Remove(oNotify)
    End Sub

    Private Sub Dispose() Implements IDisposable.Dispose
        mcolSinks.Clear()
        moOTUtility = Nothing
    End Sub

End Class
