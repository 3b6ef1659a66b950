' Shows a GA block's genes in a grid bound to a private DataTable and hands them back as TypeInput
' values. Initialize copies each gene given into one table row. In that row the parameters are
' written as name=value text, and the side and type enums are stored as names. The grid then edits
' the table directly, while Add, Remove and a newly chosen measurement rewrite rows. GetGenes
' reads the rows that remain back into new TypeInputs, renumbering them and parsing the parameter
' text. Until Initialize has run the table is Nothing, so Add and Remove do nothing and GetGenes
' returns an empty collection.
Option Strict On
Option Explicit On

Imports VTBase80
Imports VTUtility80

''' <summary>
''' The genes of a GA block in a grid: each gene's measurement (one of the loaded measurements or
''' indicators), its parameters ("Periods=10; Smoothing=3"), symbol and timeframe (empty and 0
''' for the data pack's own), the side that uses it and how it is cut into bins. Add and Remove
''' change the list unless it is read-only; GetGenes gives the genes as edited.
''' </summary>
Public Class ctlAIEditor
    Inherits VTBase80.ctlBase

    Friend WithEvents grdGenes As New DataGridView
    Friend WithEvents cmdAdd As New Button
    Friend WithEvents cmdRemove As New Button

    ''' <summary>
    ''' The rows being edited; Nothing until Initialize, which every handler and GetGenes check
    ''' before touching it.
    ''' </summary>
    Private mdtGenes As DataTable
    Private mcolGenes As Collection
    Private msProject As String = ""
    Private msGeneRoot As String = ""
    Private mnAIType As enuAIType
    ''' <summary>
    ''' Set from Initialize's bEditable and from EditorReadOnly; Add and Remove check it as well as
    ''' being disabled, so neither changes the list while it is set.
    ''' </summary>
    Private mbReadOnly As Boolean

    ''' <summary>
    ''' Index equals the enuAISignalType number: Initialize indexes this array with the enum and
    ''' GetGenes casts the found index back, so the order must stay as it is.
    ''' </summary>
    Private Shared ReadOnly masSides() As String = {"Both", "Long", "Short"}
    ''' <summary>
    ''' Same index-to-enum rule as the sides, here for enuAIMeasurementType.
    ''' </summary>
    Private Shared ReadOnly masTypes() As String = {"Value", "Range", "Boolean", "Zone"}

    Public Sub New()
        MyBase.New()
        Size = New Size(420, 200)
        grdGenes.SetBounds(0, 0, 420, 170)
        grdGenes.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        ' Rows come and go only through cmdAdd and cmdRemove, which honour the read-only flag.
        grdGenes.AllowUserToAddRows = False
        grdGenes.AllowUserToDeleteRows = False
        ' Only the columns built in Initialize appear, so DisabledLong and DisabledShort stay in
        ' the table, kept for GetGenes, without a grid column.
        grdGenes.AutoGenerateColumns = False
        grdGenes.RowHeadersVisible = False
        cmdAdd.SetBounds(0, 174, 75, 24)
        cmdAdd.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        cmdRemove.SetBounds(80, 174, 75, 24)
        cmdRemove.Anchor = AnchorStyles.Bottom Or AnchorStyles.Left
        Controls.AddRange(New Control() {grdGenes, cmdAdd, cmdRemove})
    End Sub

    Protected Overrides Sub TranslateForm()
        cmdAdd.Text = TL("Add")
        cmdRemove.Text = TL("Remove")
    End Sub

    ''' <summary>
    ''' The genes shown (copied: the collection given is not changed), the strategy (project) and
    ''' the root of the gene names, whether the list may be edited, and the solver they are for.
    ''' </summary>
    Public Sub Initialize(ByVal colGenes As Collection, ByVal sProject As String, ByVal sGeneRoot As String, ByVal bEditable As Boolean, ByVal nAIType As enuAIType, _
                          ByVal bShowDynamic As Boolean, ByVal bShowSides As Boolean, ByVal bShowTolerance As Boolean, ByVal oReserved As Object)
        ' Nothing becomes an empty string, so later string use needs no null check.
        msProject = If(sProject, "")
        msGeneRoot = If(sGeneRoot, "")
        mnAIType = nAIType
        mcolGenes = colGenes
        mbReadOnly = Not bEditable

        ' A new table each call, so calling Initialize again drops any earlier edits.
        mdtGenes = New DataTable("Genes")
        mdtGenes.Columns.Add("Number", GetType(Integer))
        mdtGenes.Columns.Add("Measurement", GetType(String))
        mdtGenes.Columns.Add("Parameters", GetType(String))
        mdtGenes.Columns.Add("Symbol", GetType(String))
        mdtGenes.Columns.Add("Timeframe", GetType(Integer))
        mdtGenes.Columns.Add("Side", GetType(String))
        mdtGenes.Columns.Add("Type", GetType(String))
        mdtGenes.Columns.Add("DisabledLong", GetType(Boolean))
        mdtGenes.Columns.Add("DisabledShort", GetType(Boolean))
        ' A Nothing collection gives an empty list.
        If Not colGenes Is Nothing Then
            For Each tInput As TypeInput In colGenes
                ' Side and type are clamped into the name arrays, so an out-of-range enum shows as
                ' the nearest end: a signal of 5 shows as "Short", -1 as "Both".
                mdtGenes.Rows.Add(tInput.nNumber, tInput.sFormula, ParameterText(tInput), tInput.sSymbol, tInput.nTimeframe, _
                                  masSides(Math.Max(0, Math.Min(2, CInt(tInput.nSignal)))), masTypes(Math.Max(0, Math.Min(3, CInt(tInput.nType)))), _
                                  tInput.bDisabledLong, tInput.bDisabledShort)
            Next tInput
        End If

        ' Clearing first lets Initialize run again without doubling the columns.
        grdGenes.Columns.Clear()
        AddColumn(New DataGridViewTextBoxColumn, "Number", "#", 30, True)
        Dim colMeasurement As New DataGridViewComboBoxColumn
        ' A combo cell whose value is not among its items makes the grid raise DataError;
        ' InputNames also adds the names the genes already use, so every existing row fits.
        colMeasurement.Items.AddRange(InputNames(mdtGenes))
        AddColumn(colMeasurement, "Measurement", TL("Measurement"), 110, False)
        AddColumn(New DataGridViewTextBoxColumn, "Parameters", TL("Parameters"), 110, False)
        AddColumn(New DataGridViewTextBoxColumn, "Symbol", TL("Symbol"), 60, False)
        AddColumn(New DataGridViewTextBoxColumn, "Timeframe", TL("Timeframe"), 40, False)
        Dim colSide As New DataGridViewComboBoxColumn
        colSide.Items.AddRange(masSides)
        ' When sides are not shown, the side column stays visible but locked.
        AddColumn(colSide, "Side", TL("Side"), 50, Not bShowSides)
        Dim colType As New DataGridViewComboBoxColumn
        colType.Items.AddRange(masTypes)
        AddColumn(colType, "Type", TL("Type"), 60, False)
        grdGenes.DataSource = mdtGenes
        grdGenes.ReadOnly = mbReadOnly
        cmdAdd.Enabled = Not mbReadOnly
        cmdRemove.Enabled = Not mbReadOnly
    End Sub

    Private Sub AddColumn(ByVal oColumn As DataGridViewColumn, ByVal sField As String, ByVal sHeader As String, ByVal nWidth As Integer, ByVal bReadOnly As Boolean)
        oColumn.DataPropertyName = sField
        oColumn.Name = sField
        oColumn.HeaderText = sHeader
        oColumn.Width = nWidth
        oColumn.ReadOnly = bReadOnly
        grdGenes.Columns.Add(oColumn)
    End Sub

    ''' <summary>The loaded measurements and indicators, and any name the genes already use.</summary>
    Private Shared Function InputNames(ByVal dtGenes As DataTable) As Object()
        ' Case-insensitive and sorted: names that differ only in case appear once.
        Dim colNames As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)
        ' Either global list may be Nothing; only the keys of each are used.
        For Each colList As SortedList In New SortedList() {gcolAllMeasurements, gcolAllIndicators}
            If Not colList Is Nothing Then
                For Each sName As Object In colList.Keys
                    colNames.Add(CStr(sName))
                Next sName
            End If
        Next colList
        For Each oRow As DataRow In dtGenes.Rows
            ' Null and empty measurements are skipped, so the combo gets no blank entry.
            If Not IsDBNull(oRow("Measurement")) AndAlso CStr(oRow("Measurement")).Length > 0 Then colNames.Add(CStr(oRow("Measurement")))
        Next oRow
        Return colNames.Cast(Of Object).ToArray
    End Function

    Private Shared Function ParameterText(ByVal tInput As TypeInput) As String
        ' Names that are missing, or fewer than the values, are filled in by position. Example:
        ' afParams {10, 3} with names {"Periods"} gives "Periods=10; P2=3".
        If tInput.afParams Is Nothing Then Return ""
        Dim asParts As New List(Of String)
        For nParam As Integer = 0 To tInput.afParams.Length - 1
            Dim sName As String = If(tInput.asParamNames Is Nothing OrElse nParam >= tInput.asParamNames.Length, "P" & (nParam + 1), tInput.asParamNames(nParam))
            ' Invariant culture writes decimals with a point in any locale, which is what Val in
            ' ParseParameters reads back.
            asParts.Add(sName & "=" & tInput.afParams(nParam).ToString(Globalization.CultureInfo.InvariantCulture))
        Next nParam
        Return String.Join("; ", asParts.ToArray)
    End Function

    ''' <summary>True when the list can't be changed.</summary>
    Public Property EditorReadOnly() As Boolean
        Get
            Return mbReadOnly
        End Get
        Set(ByVal value As Boolean)
            mbReadOnly = value
            grdGenes.ReadOnly = value
            cmdAdd.Enabled = Not value
            cmdRemove.Enabled = Not value
        End Set
    End Property

    ''' <summary>The genes as edited, numbered 1 on in the order shown.</summary>
    Public Function GetGenes() As Collection
        Dim colGenes As New Collection
        If mdtGenes Is Nothing Then Return colGenes
        ' Commits a cell still being edited, so the last value typed reaches the table.
        grdGenes.EndEdit()
        Dim nNumber As Integer
        For Each oRow As DataRow In mdtGenes.Rows
            ' A row in the Deleted state can't be read, so it is skipped.
            If oRow.RowState = DataRowState.Deleted Then Continue For
            ' Only kept rows are counted and the Number column is ignored: after removing row 2 of
            ' 3, the old row 3 comes out as number 2.
            nNumber += 1
            Dim tInput As New TypeInput
            tInput.nNumber = nNumber
            tInput.sFormula = Text(oRow, "Measurement")
            tInput.sSymbol = Text(oRow, "Symbol")
            tInput.sCondition = ""
            tInput.nTimeframe = If(IsDBNull(oRow("Timeframe")), 0, CInt(oRow("Timeframe")))
            ' A text not in the name list gives IndexOf -1, which becomes 0 (Both, Value).
            tInput.nSignal = CType(Math.Max(0, Array.IndexOf(masSides, Text(oRow, "Side"))), enuAISignalType)
            tInput.nType = CType(Math.Max(0, Array.IndexOf(masTypes, Text(oRow, "Type"))), enuAIMeasurementType)
            tInput.bDisabledLong = Not IsDBNull(oRow("DisabledLong")) AndAlso CBool(oRow("DisabledLong"))
            tInput.bDisabledShort = Not IsDBNull(oRow("DisabledShort")) AndAlso CBool(oRow("DisabledShort"))
            ParseParameters(Text(oRow, "Parameters"), tInput)
            colGenes.Add(tInput)
        Next oRow
        Return colGenes
    End Function

    Private Shared Function Text(ByVal oRow As DataRow, ByVal sColumn As String) As String
        If IsDBNull(oRow(sColumn)) Then Return ""
        Return CStr(oRow(sColumn)).Trim
    End Function

    Private Shared Sub ParseParameters(ByVal sText As String, ByRef tInput As TypeInput)
        Dim colNames As New List(Of String), colValues As New List(Of Single)
        ' Each ';'-separated part is "name=value" or a bare value, and a bare value is named P
        ' plus its position among the kept parts. Example: "Periods=10; 3; ; Smoothing=x" gives
        ' Periods 10, P2 3 and Smoothing 0: the blank part is dropped, and Val finds no number in
        ' "x".
        For Each sPart As String In sText.Split(";"c)
            If sPart.Trim.Length = 0 Then Continue For
            Dim nEquals As Integer = sPart.IndexOf("="c)
            Dim sName As String = If(nEquals < 0, "P" & (colNames.Count + 1), sPart.Substring(0, nEquals).Trim)
            ' Val takes the leading number and ignores the rest, so "10 bars" gives 10.
            Dim sValue As String = If(nEquals < 0, sPart, sPart.Substring(nEquals + 1)).Trim
            colNames.Add(sName)
            colValues.Add(CSng(Val(sValue)))
        Next sPart
        ' Both arrays are replaced outright, so an empty text leaves the gene with no parameters.
        tInput.asParamNames = colNames.ToArray
        tInput.afParams = colValues.ToArray
    End Sub

    ''' <summary>A new gene: the first measurement loaded, at its default parameters, for both sides.</summary>
    Private Sub cmdAdd_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdAdd.Click
        If mdtGenes Is Nothing OrElse mbReadOnly Then Exit Sub
        Dim sName As String = ""
        Dim tInput As New TypeInput
        ' With no measurements loaded, the new gene has an empty name and no parameters.
        If Not gcolAllMeasurements Is Nothing AndAlso gcolAllMeasurements.Count > 0 Then sName = CStr(gcolAllMeasurements.GetKey(0))
        SetDefaults(sName, tInput)
        ' The Number is the row count plus one; GetGenes renumbers anyway.
        mdtGenes.Rows.Add(mdtGenes.Rows.Count + 1, sName, ParameterText(tInput), "", 0, masSides(0), masTypes(0), False, False)
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdRemove.Click
        ' Only the current row is removed, whatever else is selected.
        If mdtGenes Is Nothing OrElse mbReadOnly OrElse grdGenes.CurrentRow Is Nothing Then Exit Sub
        Dim oView As DataRowView = TryCast(grdGenes.CurrentRow.DataBoundItem, DataRowView)
        If Not oView Is Nothing Then oView.Row.Delete()
    End Sub

    ''' <summary>A measurement chosen anew starts from its default parameters.</summary>
    Private Sub grdGenes_CellValueChanged(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles grdGenes.CellValueChanged
        ' Only the Measurement column of a data row counts. Writing Parameters below raises this
        ' event again, but that second call stops here.
        If e.RowIndex < 0 OrElse grdGenes.Columns(e.ColumnIndex).Name <> "Measurement" Then Exit Sub
        Dim oView As DataRowView = TryCast(grdGenes.Rows(e.RowIndex).DataBoundItem, DataRowView)
        If oView Is Nothing Then Exit Sub
        Dim tInput As New TypeInput
        ' When no input object is made for the name, the parameters become empty, replacing
        ' whatever was typed.
        SetDefaults(Text(oView.Row, "Measurement"), tInput)
        oView.Row("Parameters") = ParameterText(tInput)
    End Sub

    Private Shared Sub SetDefaults(ByVal sName As String, ByRef tInput As TypeInput)
        ' The object is created only to read its parameter names and default values, and is
        ' disposed once they are copied.
        Dim oInput As CPlottableBase = CreateInputObject(sName)
        tInput.sFormula = sName
        If oInput Is Nothing Then
            tInput.asParamNames = New String() {}
            tInput.afParams = New Single() {}
            Exit Sub
        End If
        ' ReDim to NumParameters - 1 gives NumParameters elements; with no parameters that is -1,
        ' an empty array.
        ReDim tInput.asParamNames(oInput.NumParameters - 1)
        ReDim tInput.afParams(oInput.NumParameters - 1)
        For nParam As Integer = 0 To oInput.NumParameters - 1
            tInput.asParamNames(nParam) = oInput.ParameterName(nParam)
            tInput.afParams(nParam) = oInput.ParameterValue(nParam)
        Next nParam
        oInput.Dispose()
    End Sub

End Class
