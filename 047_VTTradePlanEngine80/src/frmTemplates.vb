''' <summary>
''' Edit > Trade Plans: the templates the trade plan manager keeps. New and Edit... open the
''' template editor and keep what it makes; Delete drops the selected template.
''' </summary>
Friend Class frmTemplates
    Inherits Form

    ''' <summary>
    ''' The manager supplies the template names and creates and edits templates through the
    ''' interface; Delete also needs it to be a CTradePlanManager.
    ''' </summary>
    Private ReadOnly moManager As ITradePlanManager
    Private lstTemplates As New ListBox
    Private lblError As New Label
    Private WithEvents cmdNew As New Button
    Private WithEvents cmdEdit As New Button
    Private WithEvents cmdDelete As New Button
    Private WithEvents cmdClose As New Button

    Friend Sub New(ByVal oManager As ITradePlanManager)
        moManager = oManager
        Text = TL("Trade Plans")
        ClientSize = New Drawing.Size(380, 260)
        FormBorderStyle = FormBorderStyle.FixedDialog
        Place(Me, lstTemplates, "", 10, 10, 260, 210)
        Place(Me, cmdNew, TL("New..."), 285, 10, 85)
        Place(Me, cmdEdit, TL("Edit..."), 285, 42, 85)
        Place(Me, cmdDelete, TL("Delete"), 285, 74, 85)
        Place(Me, cmdClose, TL("Close"), 285, 194, 85)
        ' Place returns the control it adds, so the label's colour can be set in the same
        ' statement; the label stays empty until New or Edit reports an error.
        Place(Me, lblError, "", 10, 226, 360, 30).ForeColor = Drawing.Color.DarkRed
        CancelButton = cmdClose
        ShowTemplates()
    End Sub

    ''' <summary>
    ''' Clears the list and refills it from the manager's current template names, so adds, edits and
    ''' deletes show at once; any selection is lost on each refresh.
    ''' </summary>
    Private Sub ShowTemplates()
        lstTemplates.Items.Clear()
        lstTemplates.Items.AddRange(moManager.TemplateNames.ToArray)
    End Sub

    Private Sub cmdNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdNew.Click
        Dim sError As String = ""
        ' A new template always targets stocks and futures; whatever the manager leaves in sError
        ' is shown as it stands, and an empty message clears an earlier one.
        moManager.CreateTemplate(ITradePlanTemplate.enuTemplateTarget.enuStocksFutures, sError)
        lblError.Text = sError
        ShowTemplates()
    End Sub

    Private Sub cmdEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdEdit.Click
        Dim sError As String = ""
        ' With nothing selected the click does nothing and the error label keeps its old text.
        If lstTemplates.SelectedItem Is Nothing Then Exit Sub
        ' The list item's text is the template name, and the manager finds the template by it.
        moManager.EditTemplate(CStr(lstTemplates.SelectedItem), False, sError)
        lblError.Text = sError
        ShowTemplates()
    End Sub

    Private Sub cmdDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdDelete.Click
        If lstTemplates.SelectedItem Is Nothing Then Exit Sub
        ' DeleteTemplate is called on the concrete CTradePlanManager, and its outcome is not
        ' written to the error label.
        CType(moManager, CTradePlanManager).DeleteTemplate(CStr(lstTemplates.SelectedItem))
        ShowTemplates()
    End Sub

    Private Sub cmdClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdClose.Click
        Close()
    End Sub

End Class
