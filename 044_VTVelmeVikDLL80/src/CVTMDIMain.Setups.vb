''' <summary>
''' The easy setups (039 CEasySetupManager): made and loaded from the program's folder at the
''' start, as goEasySetupManager, which Edit > Setups opens and the analysis colours the setup
''' columns with.
''' </summary>
Partial Public Class CVTMDIMain

    Private Sub StartEasySetups()
        ' The setups' editor and the analysis's setup column find the profile's timeframes through it.
        goGlobals.Utility = New CUtility
        If FindProgIdType("VTCore80.CEasySetupManager") Is Nothing Then
            Log("[Info] The chart core (VTCore80) is not installed; there are no easy setups.")
            Exit Sub
        End If
        goEasySetupManager = CType(CreateObject("VTCore80.CEasySetupManager"), IEasySetupManager)
        goEasySetupManager.Load(msAppPath)
    End Sub

End Class
