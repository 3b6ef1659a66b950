''' <summary>
''' Tools > MoneyZone (shown and run under the MoneyZone licence): the Money Zone indicator of the
''' MoneyZone plug-in goes on the active chart's template, as the chart menu's Add Indicator puts
''' it there. Money Zone Two's takes the place of the first one's when that is licensed (the
''' plug-in loader, 018 ExcludeMZ1, then loads only Money Zone Two).
''' </summary>
Partial Public Class CVTMDIMain

    Private Const MONEYZONE_PROGID As String = "VTMoneyZone80.CMoneyZone"
    Private Const MONEYZONE2_PROGID As String = "VTMoneyZoneTwo80.CMoneyZone"

    ''' <summary>
    ''' The chart of the main window's active chart window (else the first chart window).
    ''' </summary>
    Private Sub ShowMoneyZone()
        Dim nWindowID As Short = -1
        For Each oPair As KeyValuePair(Of Short, CChartView) In moChartViews
            Dim oForm As Form = oPair.Value.Window.FindForm()
            If nWindowID < 0 OrElse (oForm IsNot Nothing AndAlso oForm.MdiParent IsNot Nothing AndAlso oForm.MdiParent.ActiveMdiChild Is oForm) Then nWindowID = oPair.Key
        Next
        If nWindowID < 0 Then
            Log("[Info] MoneyZone: no chart is open")
            Exit Sub
        End If
        ChartMenuCommand(nWindowID, "mnuAddIndicator|" & If(Security.AuthorizedMoneyZone2(), MONEYZONE2_PROGID, MONEYZONE_PROGID))
    End Sub

End Class
