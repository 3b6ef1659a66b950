''' <summary>
''' The chart book: pages of chart layouts (a layout is a chart window's symbol, template and bars
''' shown, as the core writes it), kept in the program's settings (section ChartBookPages: a page
''' name for each item, its layouts joined by ";"). One page is the current one, which the chart
''' menu's book commands work on.
''' </summary>
<ComClass(CBookClassId, CBookInterfaceId)>
Public Class CBook

    Private Const INI_SECT_PAGES As String = "ChartBookPages"
    Private Const LAYOUT_SEPARATOR As Char = ";"c

    Public ReadOnly Property Pages() As New List(Of CPage)
    ''' <summary>
    ''' The index of the current page (-1: the book is empty).
    ''' </summary>
    Public Property CurrentIndex() As Integer = -1

    Public ReadOnly Property CurrentPage() As CPage
        Get
            Return If(CurrentIndex >= 0 AndAlso CurrentIndex < Pages.Count, Pages(CurrentIndex), Nothing)
        End Get
    End Property

    ''' <summary>
    ''' The book as the settings keep it; its first page is the current one.
    ''' </summary>
    Public Sub Load()
        Pages.Clear()
        Dim colPages As SortedList = Nothing
        If goGlobals.goIni.GetItemListInSection(INI_SECT_PAGES, colPages) Then
            For Each sName As String In colPages.Keys
                Dim oPage As New CPage With {.Name = sName}
                oPage.Layouts.AddRange(goGlobals.goIni.LoadData(INI_SECT_PAGES, sName, "").Split({LAYOUT_SEPARATOR}, StringSplitOptions.RemoveEmptyEntries))
                Pages.Add(oPage)
            Next
        End If
        CurrentIndex = If(Pages.Count > 0, 0, -1)
    End Sub

    Public Sub Save()
        goGlobals.goIni.DeleteSection(INI_SECT_PAGES)
        For Each oPage As CPage In Pages
            goGlobals.goIni.SaveData(INI_SECT_PAGES, oPage.Name, String.Join(LAYOUT_SEPARATOR, oPage.Layouts))
        Next
    End Sub

    ''' <summary>
    ''' A new empty page ("Page n", the first number free) after the others; it is the current one.
    ''' </summary>
    Public Function NewPage() As CPage
        Dim nPage As Integer = Pages.Count + 1
        Do While FindPage(TL("Page %1", nPage)) >= 0
            nPage += 1
        Loop
        Return AddPage(TL("Page %1", nPage))
    End Function

    Private Function AddPage(ByVal sName As String) As CPage
        Dim oPage As New CPage With {.Name = sName}
        Pages.Add(oPage)
        CurrentIndex = Pages.Count - 1
        Return oPage
    End Function

    ''' <summary>
    ''' The index of the page of that name; -1 when there is none.
    ''' </summary>
    Public Function FindPage(ByVal sName As String) As Integer
        Return Pages.FindIndex(Function(o) String.Equals(o.Name, sName, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' A layout onto the current page (a new page when the book is empty).
    ''' </summary>
    Public Sub AddLayout(ByVal sLayout As String)
        If CurrentPage Is Nothing Then NewPage()
        CurrentPage.Layouts.Add(sLayout)
    End Sub

    ''' <summary>
    ''' Copy to New Layout: a new page with the current page's layouts, named after it.
    ''' </summary>
    Public Function CopyPage() As CPage
        Dim oSource As CPage = CurrentPage
        If oSource Is Nothing Then Return Nothing
        Dim nCopy As Integer = 1
        Do While FindPage(TL("%1 (%2)", oSource.Name, nCopy)) >= 0
            nCopy += 1
        Loop
        Dim oPage As CPage = AddPage(TL("%1 (%2)", oSource.Name, nCopy))
        oPage.Layouts.AddRange(oSource.Layouts)
        Return oPage
    End Function

    ''' <summary>
    ''' The current page gets a new name; False when it is empty or another page's.
    ''' </summary>
    Public Function RenamePage(ByVal sName As String) As Boolean
        sName = Trim(sName).Replace(LAYOUT_SEPARATOR, " "c)
        If CurrentPage Is Nothing OrElse sName.Length = 0 Then Return False
        Dim nFound As Integer = FindPage(sName)
        If nFound >= 0 AndAlso nFound <> CurrentIndex Then Return False
        CurrentPage.Name = sName
        Return True
    End Function

    ''' <summary>
    ''' The current page goes; the one before it (or the first) is the current one.
    ''' </summary>
    Public Sub DeletePage()
        If CurrentPage Is Nothing Then Exit Sub
        Pages.RemoveAt(CurrentIndex)
        CurrentIndex = Math.Min(Math.Max(0, CurrentIndex - 1), Pages.Count - 1)
    End Sub

    ''' <summary>
    ''' The new name of the current page, asked; empty when cancelled.
    ''' </summary>
    Public Function AskPageName(ByVal oOwner As IWin32Window) As String
        If CurrentPage Is Nothing Then Return String.Empty
        Using frm As New Form With {.Name = "frmPageName", .Text = TL("Rename Page"), .ClientSize = New Size(260, 64), .FormBorderStyle = FormBorderStyle.FixedDialog, .ShowInTaskbar = False, .StartPosition = FormStartPosition.CenterParent}
            Dim txtName As New TextBox With {.Name = "txtName", .Text = CurrentPage.Name, .Location = New Point(8, 8), .Width = 244}
            Dim cmdOK As New Button With {.Name = "cmdOK", .Text = TL("&OK"), .DialogResult = DialogResult.OK, .Location = New Point(96, 34)}
            Dim cmdCancel As New Button With {.Name = "cmdCancel", .Text = TL("&Cancel"), .DialogResult = DialogResult.Cancel, .Location = New Point(176, 34)}
            frm.Controls.AddRange(New Control() {txtName, cmdOK, cmdCancel})
            frm.AcceptButton = cmdOK
            frm.CancelButton = cmdCancel
            If frm.ShowDialog(oOwner) <> DialogResult.OK Then Return String.Empty
            Return txtName.Text
        End Using
    End Function

End Class

''' <summary>
''' A page of the chart book: its name and its chart layouts.
''' </summary>
<ComClass(CPageClassId, CPageInterfaceId)>
Public Class CPage
    Public Property Name() As String
    Public ReadOnly Property Layouts() As New List(Of String)
End Class
