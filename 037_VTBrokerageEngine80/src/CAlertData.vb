Imports VTBase80

''' <summary>
''' The alerts of CAlertManager: each added alert gets the next ID; updates replace the alert of
''' that ID. The store lives as long as its manager.
''' </summary>
Public Class CAlertData
    Implements IDisposable

    Private mcolAlerts As New SortedList
    Private mnLastID As Integer

    ''' <summary>
    ''' Gives the alert the next ID and keeps it.
    ''' </summary>
    Public Function AddAlert(ByVal oAlert As IAlert) As Boolean
        mnLastID += 1
        oAlert.AlertID = mnLastID
        mcolAlerts.Add(oAlert.AlertID, oAlert)
        Return True
    End Function

    Public Sub UpdateAlert(ByVal oAlert As IAlert)
        mcolAlerts(oAlert.AlertID) = oAlert
    End Sub

    Public Sub RemoveAlert(ByVal nAlertID As Integer)
        mcolAlerts.Remove(nAlertID)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mcolAlerts.Clear()
    End Sub

End Class
