Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class ProgramTests

    ''' <summary>
    ''' With the data feed connected (Tools > Connect, its stand-in here), a symbol with no bars in
    ''' its files is charted: the chart asks the feed for the missing bars and draws its history
    ''' (three weekdays of a rise from 100 to 105).
    ''' </summary>
    <Fact>
    Public Sub ChartOfASymbolWithoutBarsTakesTheFeedsHistory()
        Dim sQuotes As String = "", dDay As Date = Today
        For i As Integer = 1 To 3
            Do
                dDay = dDay.AddDays(-1)
            Loop While dDay.DayOfWeek = DayOfWeek.Saturday OrElse dDay.DayOfWeek = DayOfWeek.Sunday
            sQuotes = String.Format("{0:yyyy-MM-dd} 10:00:00,RTH,T,100,10{1}{0:yyyy-MM-dd} 15:00:00,RTH,T,105,10{1}", dDay, vbLf) & sQuotes
        Next
        WithDataFeed("ChartHistory", sQuotes, Now, 50,
                     Sub()
                         Dim oWindow As Form = ChartSymbol("ChartHistory", "RTH", 0)
                         Dim nBars As Integer
                         Dim dEnd As Date = Now.AddSeconds(20)
                         Do
                             Threading.Thread.Sleep(500)
                             nBars = CountColor(ChartImage(oWindow), UP_COLOR, New Rectangle(0, 60, 264, 115))
                         Loop Until nBars > 20 OrElse Now > dEnd
                         CloseCharts()
                         Assert.True(nBars > 20, "The feed's bars were not drawn: " & nBars)
                     End Sub)
    End Sub

End Class
