''' <summary>
''' The playback's date bookmarks: the dates kept in the program's settings (section
''' DateBookmarks), the playback's current date added to them, one deleted, or one chosen to play
''' from (Go To).
''' </summary>
<ComClass(frmDateBookmarksClassID, frmDateBookmarksInterfaceID)>
Public Class frmDateBookmarks
    Inherits VTBase80.frmBase

    ''' <summary>
    ''' Each bookmark is stored as a key in this settings section, with an empty value, written as
    ''' text in DATE_FORMAT.
    ''' </summary>
    Private Const INI_SECT_BOOKMARKS As String = "DateBookmarks"
    ''' <summary>
    ''' The same invariant-culture format is used to write keys and to parse the chosen one back. It
    ''' keeps only minutes, so seconds are dropped and two times within the same minute make one
    ''' bookmark.
    ''' </summary>
    Private Const DATE_FORMAT As String = "yyyy-MM-dd HH:mm"

    Friend WithEvents lstDates As New ListBox With {.Location = New Point(8, 8), .Size = New Size(180, 160)}
    Friend WithEvents cmdAdd As New Button With {.Location = New Point(196, 8), .Size = New Size(90, 24)}
    Friend WithEvents cmdDelete As New Button With {.Location = New Point(196, 38), .Size = New Size(90, 24)}
    Friend WithEvents cmdGoTo As New Button With {.Location = New Point(196, 114), .Size = New Size(90, 24), .DialogResult = DialogResult.OK}
    Friend WithEvents cmdClose As New Button With {.Location = New Point(196, 144), .Size = New Size(90, 24), .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' ShowBookmarks sets this before opening the dialog, and cmdAdd_Click reads it.
    ''' </summary>
    Private mdCurrent As Date

    Public Sub New()
        ClientSize = New Size(294, 176)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        Controls.AddRange(New Control() {lstDates, cmdAdd, cmdDelete, cmdGoTo, cmdClose})
        AcceptButton = cmdGoTo
        CancelButton = cmdClose
    End Sub

    Protected Overrides Sub TranslateForm()
        Me.Text = TL("Date Bookmarks")
        cmdAdd.Text = TL("&Add")
        cmdDelete.Text = TL("&Delete")
        cmdGoTo.Text = TL("&Go To")
        cmdClose.Text = TL("&Close")
    End Sub

    ''' <summary>
    ''' Shows the bookmarks, the playback being at dCurrent; True with dGoTo when one was chosen to
    ''' play from.
    ''' </summary>
    Public Function ShowBookmarks(ByVal oOwner As IWin32Window, ByVal dCurrent As Date, ByRef dGoTo As Date) As Boolean
        mdCurrent = dCurrent
        Dim colBookmarks As SortedList = Nothing
        lstDates.Items.Clear()
        ' Keys are listed in the SortedList's key order. When the call returns False, the list
        ' stays empty.
        If goGlobals.goIni.GetItemListInSection(INI_SECT_BOOKMARKS, colBookmarks) Then
            For Each sDate As String In colBookmarks.Keys
                lstDates.Items.Add(sDate)
            Next
        End If
        ' Date.MinValue stands for no playback date. Add is disabled in that case, so cmdAdd_Click
        ' cannot store that value.
        cmdAdd.Enabled = dCurrent > Date.MinValue
        ' Pressing Go To with nothing selected still closes with OK, but the function returns
        ' False and dGoTo is left unchanged.
        If ShowDialog(oOwner) <> DialogResult.OK OrElse lstDates.SelectedItem Is Nothing Then Return False
        ' The selected key is parsed back with the same format and culture it was written with. A
        ' key stored in any other shape in the settings would make ParseExact throw a
        ' FormatException here.
        dGoTo = Date.ParseExact(CStr(lstDates.SelectedItem), DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
        Return True
    End Function

    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        Dim sDate As String = mdCurrent.ToString(DATE_FORMAT, Globalization.CultureInfo.InvariantCulture)
        ' A minute that is already listed is skipped, so the settings never get a duplicate key.
        If lstDates.Items.Contains(sDate) Then Exit Sub
        ' The bookmark is written to the settings at once, so Close does not undo an Add. The same
        ' holds for Delete.
        goGlobals.goIni.SaveData(INI_SECT_BOOKMARKS, sDate, "")
        lstDates.Items.Add(sDate)
        lstDates.SelectedItem = sDate
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If lstDates.SelectedItem Is Nothing Then Exit Sub
        ' The key is removed from the settings first, then from the list. With no selection,
        ' nothing happens.
        goGlobals.goIni.DeleteItem(INI_SECT_BOOKMARKS, CStr(lstDates.SelectedItem))
        lstDates.Items.Remove(lstDates.SelectedItem)
    End Sub

End Class
