Imports System.Windows.Forms

''' <summary>
''' Edit > Transform and the chart's Edit Transform Multiplier, through the running program's core.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' Edit > Transform sets the date the world's transform stands at, which the analysis votes as
    ''' of; the multipliers edited from the chart are kept in the program's settings and shown again.
    ''' </summary>
    <Fact>
    Public Sub EditTransformSetsTheWorldsDateAndItsMultipliersAreKept()
        Dim oTransform As VTProcess80.CTransform = VTProcess80.modMain.goTransform
        Try
            WithDialog(Sub() P.Core.mnuEditTransformClick(), "frmEditTransform",
                       Function(f)
                           Member(Of CheckBox)(f, "chkOffset").Checked = True
                           Member(Of DateTimePicker)(f, "dtpOffset").Value = #3/2/2020#
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Assert.True(oTransform.OffsetEnabled)
            Assert.Equal(#3/2/2020#, oTransform.OffsetDate)

            WithDialog(Sub() P.Core.mnuPopupEditTransformMultiplierClick(), "frmTransformMultiplier",
                       Function(f)
                           Member(Of TextBox)(f, "txtHeight").Text = "2.5"
                           Member(Of Button)(f, "cmdOK").PerformClick()
                           Return True
                       End Function)
            Assert.Equal(2.5F, P.UI(Function() Ini.LoadData("Transform Multiplier", "Height", 0.0F)))
            Assert.Equal("2.5", WithDialog(Sub() P.Core.mnuPopupEditTransformMultiplierClick(), "frmTransformMultiplier",
                                           Function(f)
                                               f.DialogResult = DialogResult.Cancel
                                               Return Member(Of TextBox)(f, "txtHeight").Text
                                           End Function))
        Finally
            oTransform.OffsetEnabled = False
            oTransform.OffsetDate = Nothing
            P.UI(Sub() Ini.SaveData("Transform Multiplier", "Height", 1.0F))
        End Try
    End Sub

End Class
