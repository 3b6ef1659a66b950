''' <summary>
''' The seasonality module (039 CSeasonalityModule): made at the start with its saved settings as
''' goGlobals.goSeasonalityModule, where its window and its settings dialog find it.
''' </summary>
Partial Public Class CVTMDIMain

    Private Sub StartSeasonalityModule()
        If FindProgIdType("VTCore80.CSeasonalityModule") Is Nothing Then Exit Sub
        goGlobals.goSeasonalityModule = CType(CreateObject("VTCore80.CSeasonalityModule"), ISeasonalityModuleBase)
        goGlobals.goSeasonalityModule.Initialize(0, True)
    End Sub

End Class
