Imports VTBase80

''' <summary>
''' The line settings (width, colour, style by section and item) that the chart's pattern assistant
''' draws with, answered from the profile's settings as they were when the manager loaded or saved
''' them: it keeps the settings object (switched to memory) it is given and releases it in Dispose.
''' </summary>
Friend Class CNSDisplaySettings
    Implements INSDisplaySettings

    Private moIni As CIni

    Public Sub New(ByVal oIni As CIni)
        moIni = oIni
    End Sub

    Public Sub Dispose()
        If moIni IsNot Nothing Then
            moIni.Dispose()
            moIni = Nothing
        End If
    End Sub

    Public Function LineWidth(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineWidth As Short) As Short Implements INSDisplaySettings.LineWidth
        Return CType(moIni, INSDisplaySettings).LineWidth(sSection, sItem, nDefaultLineWidth)
    End Function

    Public Function LineColor(ByVal sSection As String, ByVal sItem As String, ByVal lDefaultColor As Integer) As Integer Implements INSDisplaySettings.LineColor
        Return CType(moIni, INSDisplaySettings).LineColor(sSection, sItem, lDefaultColor)
    End Function

    Public Function LineStyle(ByVal sSection As String, ByVal sItem As String, ByVal nDefaultLineStyle As enuLineStyle) As enuLineStyle Implements INSDisplaySettings.LineStyle
        Return CType(moIni, INSDisplaySettings).LineStyle(sSection, sItem, nDefaultLineStyle)
    End Function
End Class
