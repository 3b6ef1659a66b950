Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports VTBase80

''' <summary>
''' View > Patterns Feature through the running program: the chart of a symbol whose bars gap down
''' shows the gap that the pattern engine finds, drawn in the finder's line, while the item is ticked.
''' </summary>
Partial Public Class ProgramTests

    ''' <summary>
    ''' With the gap finder on in the profile (its bearish line magenta, a right edge of 5 bars), the
    ''' chart of 40 bars that gap down into bar 37 shows no pattern; ticking the item draws the gap
    ''' over the bars at the right, also on a chart opened while it is ticked; unticking it takes it off.
    ''' </summary>
    <Fact>
    Public Sub PatternsFeatureShowsTheFoundPatternsOnTheCharts()
        Dim oMagenta As Color = Color.FromArgb(255, 0, 255)
        Dim sProfile As String = P.ProfilePath("PatternsFeature")
        Dim oItem As ToolStripMenuItem = P.UI(Function() P.Field(Of ToolStripMenuItem)("mnuViewPatternsFeature"))
        WriteDailyBars("GAPD", 40)
        Dim sFile As String = Path.Combine(P.AppDir, "Data", "US", "NYSE", "GAPD_1_2_1.csv")
        Dim asBars() As String = File.ReadAllLines(sFile)
        For i As Integer = 0 To asBars.Length - 1
            asBars(i) = asBars(i).Split(","c)(0) & If(i < 37, ",100,101,99,100,1000,0", ",90,91,89,90,1000,0")
        Next
        File.WriteAllLines(sFile, asBars)
        P.UI(Sub()
                 P.Core.mnuFileNewClick(sProfile)
                 CType(P.Core, IOTSignalWatch).AddSymbol("GAPD", "US", "NYSE", enuSymbolType.enuSymbolTypeStock)
                 VTUtility80.goProfileIni.SaveData("Patterns_Gaps", "Enabled", True)
                 VTUtility80.goProfileIni.SaveData("Patterns_Gap", "LineColor0", ColorTranslator.ToWin32(oMagenta))
                 VTUtility80.goProfileIni.SaveData("Patterns", "RightEdge", 5)
                 P.Core.mnuFileOpenClick(sProfile)
             End Sub)
        Dim fnChart = Function() As Form
                          P.UI(Sub() P.Core.txtSymbolKeyPress("GAPD"))
                          Dim oWindow As Form = P.UI(Function() Application.OpenForms.Cast(Of Form).Single(Function(o) o.Name = "frmDirectX_1"))
                          P.UI(Sub()
                                   oWindow.WindowState = FormWindowState.Normal
                                   oWindow.ClientSize = New Size(300, 200)
                               End Sub)
                          Return oWindow
                      End Function
        Dim oChart As Form = fnChart()
        Try
            Assert.Equal(0, CountColor(ChartImage(oChart), oMagenta, New Rectangle(0, 0, 300, 200)))
            P.UI(Sub() oItem.PerformClick())
            Assert.True(P.UI(Function() oItem.Checked))
            Dim oImage As Bitmap = ChartImage(oChart)
            Assert.True(CountColor(oImage, oMagenta, New Rectangle(200, 0, 100, 200)) > 20)
            Assert.Equal(0, CountColor(oImage, oMagenta, New Rectangle(0, 0, 200, 200)))
            CloseCharts()
            oChart = fnChart()
            Assert.True(CountColor(ChartImage(oChart), oMagenta, New Rectangle(0, 0, 300, 200)) > 20)

            P.UI(Sub() oItem.PerformClick())
            Assert.False(P.UI(Function() oItem.Checked))
            Assert.Equal(0, CountColor(ChartImage(oChart), oMagenta, New Rectangle(0, 0, 300, 200)))
        Finally
            If P.UI(Function() oItem.Checked) Then P.UI(Sub() oItem.PerformClick())
            CloseCharts()
        End Try
    End Sub

End Class
