''' <summary>
''' The chart window's chart book commands (039 CBook, kept in the program's settings; its menu
''' opens on a right click on the chart's title row): a new page,
''' the chart's layout (its symbol, template and bars shown) added to the current page, the page
''' copied to a new one, renamed (asked), deleted, and printed: each layout charted in the chart
''' window in turn and put on a page of its own, in a print preview. The signal watch's clients
''' make pages, add charts to them (their layouts hold the picture's width and height too) and
''' save a page's chart as a picture.
''' </summary>
Partial Public Class CVTMDIMain

    Private moBook As Object

    ''' <summary>
    ''' The chart book as kept (loaded once); Nothing without the chart core.
    ''' </summary>
    Private Function ChartBook(ByVal sMember As String) As Object
        If moBook Is Nothing Then
            moBook = CoreObject("CBook", sMember)
            If moBook IsNot Nothing Then moBook.Load()
        End If
        Return moBook
    End Function

    ''' <summary>
    ''' A right click on a chart's title row, where the chart shows its layout (symbol, template),
    ''' opens the chart book's menu of its window (Rename, Delete and Copy need a current page);
    ''' False elsewhere.
    ''' </summary>
    Private Function ShowChartBookMenu(ByVal nWindowID As Short, ByVal fX As Single, ByVal fY As Single) As Boolean
        Const CHART_AREA_TITLE As Integer = 8 ' 039 CChart.enuChartArea.enuChartAreaTitle
        Dim oView As CChartView = Nothing
        If Not moChartViews.TryGetValue(nWindowID, oView) OrElse Not CType(oView.Chart, IOTPicture).WithinArea(CHART_AREA_TITLE, fX, fY, True) Then Return False
        Dim oBook As Object = ChartBook("PopupChartBookMenu")
        If oBook Is Nothing Then Return False
        Dim oPopup As IVTMDIMainUIPopup = CType(oView.Window, IVTMDIMainUIPopup)
        Dim bPage As Boolean = oBook.CurrentPage IsNot Nothing
        oPopup.mnuPopupChartBookRenameEnabled = bPage
        oPopup.mnuPopupChartBookDeleteEnabled = bPage
        oPopup.mnuPopupChartBookCopyLayoutEnabled = bPage
        oPopup.PopupChartBookMenu()
        Return True
    End Function

    ''' <summary>
    ''' The chart window's layout: symbol|template|bars (Nothing without a charted symbol).
    ''' </summary>
    Private Function ChartLayout() As String
        Dim oView As CChartView = moChartViews.Values.FirstOrDefault(Function(o) CType(o.Chart, IOTGraph).DataObject IsNot Nothing)
        If oView Is Nothing Then Return Nothing
        Return String.Join("|", CType(oView.Chart, IOTGraph).DataObject.Symbol, CStr(oView.Chart.Template.Name), CStr(oView.Chart.NumRec))
    End Function

    Public Sub mnuPopupChartBookNewPageClick() Implements IVTMDIMain.mnuPopupChartBookNewPageClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookNewPageClick")
        If oBook Is Nothing Then Exit Sub
        oBook.NewPage()
        oBook.Save()
    End Sub

    Public Sub mnuPopupChartBookAddClick() Implements IVTMDIMain.mnuPopupChartBookAddClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookAddClick")
        Dim sLayout As String = ChartLayout()
        If oBook Is Nothing OrElse sLayout Is Nothing Then Exit Sub
        oBook.AddLayout(sLayout)
        oBook.Save()
    End Sub

    Public Sub mnuPopupChartBookCopyLayoutClick() Implements IVTMDIMain.mnuPopupChartBookCopyLayoutClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookCopyLayoutClick")
        If oBook Is Nothing Then Exit Sub
        oBook.CopyPage()
        oBook.Save()
    End Sub

    Public Sub mnuPopupChartBookRenameClick() Implements IVTMDIMain.mnuPopupChartBookRenameClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookRenameClick")
        If oBook Is Nothing Then Exit Sub
        Dim sName As String = oBook.AskPageName(CType(moUI, IWin32Window))
        If sName.Length = 0 Then Exit Sub
        If oBook.RenamePage(sName) Then
            oBook.Save()
        Else
            MsgBox(TL("A page is named %1 already.", sName), MsgBoxStyle.Exclamation)
        End If
    End Sub

    Public Sub mnuPopupChartBookDeleteClick() Implements IVTMDIMain.mnuPopupChartBookDeleteClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookDeleteClick")
        If oBook Is Nothing Then Exit Sub
        oBook.DeletePage()
        oBook.Save()
    End Sub

    ''' <summary>
    ''' The current page's layouts, one a printed page, in a print preview; the chart window shows
    ''' each layout while it is drawn, then its own chart again.
    ''' </summary>
    Public Sub mnuPopupChartBookPrintClick() Implements IVTMDIMain.mnuPopupChartBookPrintClick
        Dim oBook As Object = ChartBook("mnuPopupChartBookPrintClick")
        If oBook Is Nothing OrElse oBook.CurrentPage Is Nothing OrElse moChartViews.Count = 0 Then Exit Sub
        Dim asLayouts() As String = CType(oBook.CurrentPage.Layouts, List(Of String)).ToArray()
        If asLayouts.Length = 0 Then Exit Sub
        Dim sSymbol As String = msChartSymbol
        Dim nLayout As Integer
        Using oDocument As New Printing.PrintDocument With {.DocumentName = CStr(oBook.CurrentPage.Name)}
            AddHandler oDocument.BeginPrint, Sub() nLayout = 0
            AddHandler oDocument.PrintPage, Sub(sender As Object, e As Printing.PrintPageEventArgs)
                                                Using oImage As New Bitmap(e.MarginBounds.Width, e.MarginBounds.Height)
                                                    DrawLayout(asLayouts(nLayout), oImage)
                                                    e.Graphics.DrawImage(oImage, e.MarginBounds.Location)
                                                End Using
                                                e.Graphics.DrawString(asLayouts(nLayout).Split("|"c)(0), SystemFonts.DefaultFont, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top - 20)
                                                nLayout += 1
                                                e.HasMorePages = nLayout < asLayouts.Length
                                            End Sub
            Using frm As New PrintPreviewDialog With {.Document = oDocument}
                frm.ShowDialog(CType(moUI, IWin32Window))
            End Using
        End Using
        If sSymbol.Length > 0 Then txtSymbolKeyPress(sSymbol)
    End Sub

    ''' <summary>
    ''' The chart window charts the layout (symbol|template|bars) and draws it into the image, at
    ''' the image's size (the window takes that size while it draws).
    ''' </summary>
    Private Sub DrawLayout(ByVal sLayout As String, ByVal oImage As Bitmap)
        Dim asLayout() As String = sLayout.Split("|"c)
        txtSymbolKeyPress(asLayout(0))
        Dim oView As CChartView = moChartViews(CHARTS_WINDOW_ID)
        oView.Chart.Template = CreateObject("VTCore80.CChartTemplateMgr").GetTemplateEx(asLayout(1), True)
        oView.Chart.NumRec = CInt(asLayout(2))
        Dim oSize As Size = oView.Window.ClientSize
        oView.Window.ClientSize = oImage.Size
        oView.Picture.Resize()
        RenderChartInto(oView, oImage)
        oView.Window.ClientSize = oSize
        oView.Picture.Resize()
    End Sub

    ''' <summary>
    ''' A page of that name after the others (the current one); False when the book has one or the
    ''' name is empty.
    ''' </summary>
    Private Function SignalWatch_CreatePage(ByVal sPageName As String) As Boolean Implements IOTSignalWatch.CreatePage
        Dim oBook As Object = ChartBook("CreatePage")
        If oBook Is Nothing OrElse oBook.FindPage(sPageName) >= 0 Then Return False
        oBook.NewPage()
        If Not oBook.RenamePage(sPageName) Then
            oBook.DeletePage()
            Return False
        End If
        oBook.Save()
        Return True
    End Function

    Private Sub SignalWatch_DeletePage(ByVal sPageName As String) Implements IOTSignalWatch.DeletePage
        Dim oBook As Object = ChartBook("DeletePage")
        If oBook Is Nothing OrElse oBook.FindPage(sPageName) < 0 Then Exit Sub
        oBook.CurrentIndex = oBook.FindPage(sPageName)
        oBook.DeletePage()
        oBook.Save()
    End Sub

    ''' <summary>
    ''' The symbol's chart (the default template, nNumBars bars, a picture of nChartWidth by
    ''' nChartHeight) onto the page; False when there is no such page. The book's charts show the
    ''' main time frame.
    ''' </summary>
    Private Function SignalWatch_AddChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal nChartWidth As Short, ByVal nChartHeight As Short, ByVal nNumBars As Integer) As Boolean Implements IOTSignalWatch.AddChart
        Dim oBook As Object = ChartBook("AddChart")
        If oBook Is Nothing OrElse oBook.FindPage(sPageName) < 0 Then Return False
        oBook.Pages(oBook.FindPage(sPageName)).Layouts.Add(String.Join("|", sSymbol.ToUpperInvariant(), CreateObject("VTCore80.CChartTemplateMgr").GetDefaultTemplate(), nNumBars, nChartWidth, nChartHeight))
        oBook.Save()
        Return True
    End Function

    ''' <summary>
    ''' The page's chart of the symbol, drawn as the chart window charts it, saved as a PNG picture
    ''' at sPath (in the chart window's size when the layout holds none); the chart window charts
    ''' its symbol again.
    ''' </summary>
    Private Sub SignalWatch_SaveChart(ByVal sPageName As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal sPath As String) Implements IOTSignalWatch.SaveChart
        Dim oBook As Object = ChartBook("SaveChart")
        If oBook Is Nothing OrElse oBook.FindPage(sPageName) < 0 Then Exit Sub
        Dim sLayout As String = CType(oBook.Pages(oBook.FindPage(sPageName)).Layouts, List(Of String)).FirstOrDefault(Function(s) String.Equals(s.Split("|"c)(0), sSymbol, StringComparison.OrdinalIgnoreCase))
        If sLayout Is Nothing Then Exit Sub
        Dim sCharted As String = msChartSymbol
        Dim asLayout() As String = sLayout.Split("|"c)
        txtSymbolKeyPress(sSymbol)
        Dim oSize As Size = If(asLayout.Length > 4, New Size(CInt(asLayout(3)), CInt(asLayout(4))), moChartViews(CHARTS_WINDOW_ID).Window.ClientSize)
        Using oImage As New Bitmap(oSize.Width, oSize.Height)
            DrawLayout(sLayout, oImage)
            oImage.Save(sPath, Imaging.ImageFormat.Png)
        End Using
        If sCharted.Length > 0 Then txtSymbolKeyPress(sCharted)
    End Sub

    ''' <summary>
    ''' Test > Chart Book: the test profile's first two symbols charted and added to a new page,
    ''' the page copied and renamed, the book kept and read again as it was, the pages deleted.
    ''' </summary>
    Private Sub TestChartBook(ByVal oTesting As IOTTesting, ByVal sProfile As String, ByVal colFailed As List(Of String))
        Dim oBook As Object = ChartBook("mnuTestChartBookClick")
        Dim nPages As Integer = oBook.Pages.Count
        mnuPopupChartBookNewPageClick()
        For Each sSymbol As String In {"TEST0", "TEST1"}
            txtSymbolKeyPress(sSymbol)
            mnuPopupChartBookAddClick()
        Next
        Dim sPage As String = CStr(oBook.CurrentPage.Name)
        If Not CType(oBook.CurrentPage.Layouts, List(Of String)).Select(Function(s) s.Split("|"c)(0)).SequenceEqual({"TEST0", "TEST1"}) Then colFailed.Add(TL("Add Layout: the page holds %1", String.Join(", ", oBook.CurrentPage.Layouts)))
        mnuPopupChartBookCopyLayoutClick()
        If Not oBook.RenamePage("Test Book Copy") Then colFailed.Add(TL("Rename: refused"))
        oBook.Save()
        Dim oRead As Object = CoreObject("CBook", "mnuTestChartBookClick")
        oRead.Load()
        Dim nCopy As Integer = CType(oRead.Pages, IList).Cast(Of Object).ToList().FindIndex(Function(o) CStr(o.Name) = "Test Book Copy")
        If oRead.Pages.Count <> nPages + 2 OrElse nCopy < 0 OrElse oRead.Pages(nCopy).Layouts.Count <> 2 Then colFailed.Add(TL("The book is not kept: %1 pages", oRead.Pages.Count))
        mnuPopupChartBookDeleteClick()
        oBook.CurrentIndex = CType(oBook.Pages, IList).Cast(Of Object).ToList().FindIndex(Function(o) CStr(o.Name) = sPage)
        mnuPopupChartBookDeleteClick()
        If oBook.Pages.Count <> nPages Then colFailed.Add(TL("Delete: %1 pages are left", oBook.Pages.Count))
    End Sub

End Class
