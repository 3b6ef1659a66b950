Imports System.IO
Imports VTBase80

''' <summary>
''' File > Print Reports through the running program: the reports are printed, which the Crystal
''' stand-in does to &lt;temp&gt;/Crystal Reports/&lt;title&gt;.txt on a machine without a printer. Part of
''' the program's tests, so that it runs before the Exit test.
''' </summary>
Partial Public Class ProgramTests

    Private Shared Function PrintedReport(ByVal sTitle As String) As String
        Return Path.Combine(Path.GetTempPath(), "Crystal Reports", sTitle & ".txt")
    End Function

    <Fact>
    Public Sub PrintReportsPrintsTheAccountsOfTheDefaultBroker()
        Dim oPaper As IBrokerClient = VTUtility80.modUtilityMain.goBrokerManager.DefaultBroker
        Dim sFile As String = PrintedReport("Account Summary Report")
        File.Delete(sFile)
        Assert.True(P.UI(Function() oPaper.AddAccount("Reports", "R-1", 25000, Nothing, 1, False, "")))

        P.UI(Sub() P.Core.mnuPrintReportsClick())

        Dim asLines() As String = File.ReadAllLines(sFile)
        Assert.Equal("Account Summary Report", asLines(0))
        Assert.Contains("BROKER: " & oPaper.Name, asLines)
        Assert.Contains(asLines, Function(s) s.StartsWith("Reports ") AndAlso s.Contains(25000.0.ToString("N2")))
        Assert.Contains(asLines, Function(s) s.StartsWith("Sum of "))
    End Sub

End Class
