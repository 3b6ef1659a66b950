''' <summary>
''' The world's transform (the process library's goTransform): Edit > Transform chooses the timeframe
''' it shows and the date it stands at (039 frmEditTransform), and the chart's Edit Transform
''' Multiplier the multipliers it is drawn with (039 CTransformMultiplier, frmTransformMultiplier).
''' </summary>
Partial Public Class CVTMDIMain

    Private Const INI_SECT_TRANSFORM_MULTIPLIER As String = "Transform Multiplier"

    ''' <summary>
    ''' On OK the world transforms again (IWorld.Transform) with the timeframe and date chosen.
    ''' </summary>
    Private Sub EditTransform()
        Dim frm As Object = CoreObject("frmEditTransform", "mnuEditTransformClick")
        If frm Is Nothing Then Exit Sub
        Try
            If frm.EditTransform(VTProcess80.modMain.goTransform) AndAlso goWorld IsNot Nothing Then goWorld.Transform()
        Finally
            frm.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The multipliers of height, radius, body and roof colour are kept in the program's settings;
    ''' a change is told to the world when it draws the transform (INSTransform).
    ''' </summary>
    Private Sub EditTransformMultiplier()
        Dim oMultiplier As Object = CoreObject("CTransformMultiplier", "mnuPopupEditTransformMultiplierClick")
        If oMultiplier Is Nothing Then Exit Sub
        Dim oTransform As VTProcess80.CTransform = VTProcess80.modMain.goTransform
        With goGlobals.goIni
            oMultiplier.Initialize(CPeriod.GetDescription(oTransform.Periodicity, oTransform.Compression, CPeriod.enuCPeriodDescription.enuNiceCaseTL), _
                                   .LoadData(INI_SECT_TRANSFORM_MULTIPLIER, "Height", 1.0F), .LoadData(INI_SECT_TRANSFORM_MULTIPLIER, "Radius", 1.0F), _
                                   .LoadData(INI_SECT_TRANSFORM_MULTIPLIER, "BodyColor", 1.0F), .LoadData(INI_SECT_TRANSFORM_MULTIPLIER, "RoofColor", 1.0F))
        End With
        Dim frm As Object = CoreObject("frmTransformMultiplier", "mnuPopupEditTransformMultiplierClick")
        If frm Is Nothing Then Exit Sub
        Try
            If Not frm.EditMultiplier(oMultiplier) Then Exit Sub
        Finally
            frm.Dispose()
        End Try
        With goGlobals.goIni
            .SaveData(INI_SECT_TRANSFORM_MULTIPLIER, "Height", CSng(oMultiplier.Height))
            .SaveData(INI_SECT_TRANSFORM_MULTIPLIER, "Radius", CSng(oMultiplier.Radius))
            .SaveData(INI_SECT_TRANSFORM_MULTIPLIER, "BodyColor", CSng(oMultiplier.BodyColor))
            .SaveData(INI_SECT_TRANSFORM_MULTIPLIER, "RoofColor", CSng(oMultiplier.RoofColor))
        End With
        Dim oSink As INSTransform = TryCast(goWorld, INSTransform)
        If oSink IsNot Nothing Then oSink.MultiplierChanged(oMultiplier.Height, oMultiplier.Radius, oMultiplier.RoofColor, oMultiplier.BodyColor)
    End Sub

End Class
