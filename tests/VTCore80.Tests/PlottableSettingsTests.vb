' Builds a CExpMovAvg plottable and opens its settings form through CDialogDriver. The first
' parameter is replaced with a non-number and then with its default plus 6, and the test checks
' that the form wrote the second value back into the plottable.
Imports VTCore80

''' <summary>
''' The settings of a plot (Edit on the chart options' indicators): the dialog shows the
''' plottable's parameters, keeps a bad value out with its message and gives the new value on OK.
''' </summary>
Public Class PlottableSettingsTests
    Implements IDisposable

    Private ReadOnly moSettings As New CProgramSettings

    ''' <summary>
    ''' Collects text boxes depth first, in Controls order, searching through nested containers; the
    ''' test takes the first one as the box of parameter 0.
    ''' </summary>
    Private Shared Function ParamBoxes(ByVal oParent As Control) As List(Of TextBox)
        Dim colBoxes As New List(Of TextBox)
        For Each oControl As Control In oParent.Controls
            If TypeOf oControl Is TextBox Then colBoxes.Add(CType(oControl, TextBox)) Else colBoxes.AddRange(ParamBoxes(oControl))
        Next
        Return colBoxes
    End Function

    <Fact>
    Public Sub ShowsChecksAndKeepsTheParameters()
        VTBase80.modOTError.InitError("/tmp", "plot.log")
        Dim oPlottable As New VTIndi80.CExpMovAvg
        Dim fDefault As Single = oPlottable.ParameterValue(0)
        Dim frm As New frmPlottableSettings
        frm.Initialize(oPlottable, "VTIndi80.CExpMovAvg")
        Dim sShown As String = "", bOpenAfterBadValue As Boolean
        Dim oDriver As New CDialogDriver(
            Sub()
                sShown = ParamBoxes(frm)(0).Text
                ParamBoxes(frm)(0).Text = "many"
            End Sub,
            Sub() frm.cmdOK.PerformClick(),
            Sub()
                bOpenAfterBadValue = frm.Visible
                ' With a default d, the box gets CStr(d + 6), and the final assertion expects
                ' ParameterValue(0) to equal exactly d + 6, so the text must parse back to the
                ' same Single.
                ParamBoxes(frm)(0).Text = CStr(fDefault + 6)
            End Sub,
            Sub() frm.cmdOK.PerformClick())
        Dim bOK As Boolean
        oDriver.Run(frm, Sub() bOK = frm.ShowSettingsForm())

        Assert.Equal(CStr(fDefault), sShown)
        Assert.True(bOpenAfterBadValue)
        Assert.True(oDriver.Messages.Count = 1, String.Join(" // ", oDriver.Messages))
        Assert.Contains("Current settings cannot be saved. Please fix the errors first.", oDriver.Messages(0))
        Assert.True(bOK)
        Assert.Equal(fDefault + 6, oPlottable.ParameterValue(0))
        frm.Dispose()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        moSettings.Dispose()
    End Sub
End Class
