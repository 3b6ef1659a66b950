Imports VTBase80

''' <summary>
''' Keeps a plottable's settings in a settings file section: its parameter values (one item per
''' parameter name) and its lines (LineColor/LineStyle/LineWidth and the line's number).
''' </summary>
Public Class CPlottableUtil

    ''' <summary>
    ''' Reads the parameters (bParameters) and lines (bLines) kept in sSection into the plottable;
    ''' what the section lacks keeps the plottable's value. Parameters that the plottable finds
    ''' invalid (ValidParameters) are not taken: it keeps its own and the log gives its message.
    ''' </summary>
    Public Shared Sub LoadPlottable(ByVal oPlottable As CPlottableBase, ByVal bParameters As Boolean, ByVal bLines As Boolean, ByVal oIni As CIni, ByVal sSection As String)
        Dim afOld() As Single
        Dim sError As String = String.Empty
        Dim nIndex As Integer

        If bParameters Then
            ReDim afOld(oPlottable.NumParameters - 1)
            For nIndex = 0 To oPlottable.NumParameters - 1
                afOld(nIndex) = oPlottable.ParameterValue(nIndex)
                oPlottable.ParameterValue(nIndex) = oIni.LoadData(sSection, oPlottable.ParameterName(nIndex), afOld(nIndex))
            Next
            If Not oPlottable.ValidParameters(sError) Then
                For nIndex = 0 To oPlottable.NumParameters - 1
                    oPlottable.ParameterValue(nIndex) = afOld(nIndex)
                Next
                Log("[Warning] {0} ({1}): {2} Its parameters are left as they were.", oPlottable.Name, sSection, sError)
            End If
        End If

        If bLines Then
            For nIndex = 0 To oPlottable.NumLines - 1
                oPlottable.LineColor(nIndex) = ColorTranslator.FromWin32(oIni.LoadData(sSection, "LineColor" & nIndex, ColorTranslator.ToWin32(oPlottable.LineColor(nIndex))))
                oPlottable.LineStyle(nIndex) = CType(oIni.LoadData(sSection, "LineStyle" & nIndex, CInt(oPlottable.LineStyle(nIndex))), enuLineStyle)
                oPlottable.LineWidth(nIndex) = oIni.LoadData(sSection, "LineWidth" & nIndex, oPlottable.LineWidth(nIndex))
            Next
        End If
    End Sub

    ''' <summary>Writes the parameters (bParameters) and lines (bLines) of the plottable into sSection.</summary>
    Public Shared Sub SavePlottable(ByVal oPlottable As CPlottableBase, ByVal bParameters As Boolean, ByVal bLines As Boolean, ByVal oIni As CIni, ByVal sSection As String)
        Dim nIndex As Integer

        If bParameters Then
            For nIndex = 0 To oPlottable.NumParameters - 1
                oIni.SaveData(sSection, oPlottable.ParameterName(nIndex), oPlottable.ParameterValue(nIndex))
            Next
        End If

        If bLines Then
            For nIndex = 0 To oPlottable.NumLines - 1
                oIni.SaveData(sSection, "LineColor" & nIndex, ColorTranslator.ToWin32(oPlottable.LineColor(nIndex)))
                oIni.SaveData(sSection, "LineStyle" & nIndex, CInt(oPlottable.LineStyle(nIndex)))
                oIni.SaveData(sSection, "LineWidth" & nIndex, oPlottable.LineWidth(nIndex))
            Next
        End If
    End Sub

End Class
