''' <summary>
''' The criteria library: the named formulas (scripts of AppPath\VBA\NamedFormulas) that colour
''' chart rules and scans call by name.
''' </summary>
Public Class CNamedFormulaMgr

    Private Shared moInstance As CNamedFormulaMgr
    Private mcolFormulas As SortedList

    Public Shared Function GetInstance() As CNamedFormulaMgr
        If moInstance Is Nothing Then moInstance = New CNamedFormulaMgr
        Return moInstance
    End Function

    ''' <summary>
    ''' Reads the library again from the named formula scripts.
    ''' </summary>
    Public Sub Initialize()
        mcolFormulas = New SortedList(StringComparer.OrdinalIgnoreCase)
        For Each sFile As String In CIDE.GetScriptFiles(enumVBAScriptType.enuNamedFormula)
            Dim oFormula As New CNamedFormula(IO.Path.GetFileNameWithoutExtension(sFile), sFile)
            mcolFormulas(oFormula.FormulaName) = oFormula
        Next
    End Sub

    ''' <summary>
    ''' The named formulas by name (Nothing before Initialize).
    ''' </summary>
    Public ReadOnly Property TechnicalFormulaCollection() As SortedList
        Get
            Return mcolFormulas
        End Get
    End Property

End Class

''' <summary>
''' A named formula of the criteria library: its name and its script file.
''' </summary>
Public Class CNamedFormula

    Private ReadOnly msFormulaName As String
    Private ReadOnly msFile As String

    Public Sub New(ByVal sFormulaName As String, ByVal sFile As String)
        msFormulaName = sFormulaName
        msFile = sFile
    End Sub

    Public ReadOnly Property FormulaName() As String
        Get
            Return msFormulaName
        End Get
    End Property

    Public ReadOnly Property FileName() As String
        Get
            Return msFile
        End Get
    End Property

    ''' <summary>
    ''' The text of the formula's script.
    ''' </summary>
    Public Function Script() As String
        If Not IO.File.Exists(msFile) Then Return String.Empty
        Return IO.File.ReadAllText(msFile)
    End Function

End Class

''' <summary>
''' The named formula a criteria library's Insert chose.
''' </summary>
Public Class NamedFormulaEventArgs
    Inherits EventArgs

    Public Sub New(ByVal oNamedFormula As CNamedFormula)
        NamedFormula = oNamedFormula
    End Sub

    Public ReadOnly Property NamedFormula() As CNamedFormula

End Class

''' <summary>
''' The criteria library dialog: the named formulas with the text of the one selected; Insert
''' hands the selected one to the caller (InsertButtonClick) and leaves the dialog open.
''' </summary>
Public Class frmCriteriaLibrary
    Inherits VTBase80.frmBase

    Public Delegate Sub InsertButtonClickEventHandler(ByVal sender As Object, ByVal e As NamedFormulaEventArgs)
    Public Event InsertButtonClick As InsertButtonClickEventHandler

    Private WithEvents lstFormulas As ListBox
    Private ReadOnly txtScript As TextBox
    Private WithEvents cmdInsert As Button
    Private ReadOnly cmdClose As Button
    Private moLibrary As CNamedFormulaMgr

    Public Sub New()
        Text = TL("Criteria Library")
        ClientSize = New Size(520, 340)
        StartPosition = FormStartPosition.CenterParent
        lstFormulas = New ListBox With {.Location = New Point(8, 8), .Size = New Size(180, 290), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left}
        txtScript = New TextBox With {.Location = New Point(196, 8), .Size = New Size(316, 290), .Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Both, .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right}
        cmdInsert = New Button With {.Text = TL("&Insert"), .Location = New Point(356, 306), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .Enabled = False}
        cmdClose = New Button With {.Text = TL("&Close"), .Location = New Point(437, 306), .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}
        Controls.AddRange(New Control() {lstFormulas, txtScript, cmdInsert, cmdClose})
        CancelButton = cmdClose
    End Sub

    ''' <summary>
    ''' Lists the library's formulas (bEdit is for a library that can change them; this one only
    ''' inserts).
    ''' </summary>
    Public Sub Initialize(ByVal bEdit As Boolean)
        moLibrary = CNamedFormulaMgr.GetInstance()
        moLibrary.Initialize()
        lstFormulas.Items.Clear()
        For Each oFormula As CNamedFormula In moLibrary.TechnicalFormulaCollection.Values
            lstFormulas.Items.Add(oFormula.FormulaName)
        Next
    End Sub

    Private Function SelectedFormula() As CNamedFormula
        If lstFormulas.SelectedItem Is Nothing Then Return Nothing
        Return CType(moLibrary.TechnicalFormulaCollection(CStr(lstFormulas.SelectedItem)), CNamedFormula)
    End Function

    Private Sub lstFormulas_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstFormulas.SelectedIndexChanged
        Dim oFormula As CNamedFormula = SelectedFormula()
        cmdInsert.Enabled = oFormula IsNot Nothing
        txtScript.Text = If(oFormula Is Nothing, String.Empty, oFormula.Script())
    End Sub

    Private Sub cmdInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdInsert.Click, lstFormulas.DoubleClick
        Dim oFormula As CNamedFormula = SelectedFormula()
        If oFormula IsNot Nothing Then RaiseEvent InsertButtonClick(Me, New NamedFormulaEventArgs(oFormula))
    End Sub

End Class
