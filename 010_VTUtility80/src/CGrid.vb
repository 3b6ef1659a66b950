' Keeps a row selection for a C1TrueDBGrid in its own list and mirrors it onto the grid. Shared
' helpers set up grids, save and load split and column widths through CIni, validate typed cell
' edits, flag selected records in a DataTable, lock or unlock columns, expand or collapse groups
' and show a DataView's sort. An instance hooks the grid's MouseDown, MouseMove, MouseUp and KeyUp
' events. Each handler edits mcolSelection from the anchor row mnShiftRow and the moving end
' mnLastRow, then UpdateRowSelections copies the difference into the grid's SelectedRows and
' raises SelectionChanged. Dragging past the top or bottom edge starts moTimer, which scrolls a
' row per tick and stretches the selection until the left button is released. Most bodies,
' including every event handler, trap exceptions that pass FilterNativeException and hand them to
' LogError.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System.Timers
Imports C1.Win.C1TrueDBGrid
Imports VTBase80

Public Class CGrid

#Region "************** CONSTRUCTOR & DECONSTRUCTORE **************"

    ''' <summary>
    ''' Creates an instance with no grid, no lists and no timer. The instance methods dereference
    ''' moGrid and mcolSelection, so selection tracking needs the constructor that takes a grid.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Takes over row selection on oGrid: its mouse and key events drive the selection, and
    ''' sorting is allowed (when bAllowSort) except while a selection is being dragged.
    ''' </summary>
    Public Sub New(ByVal oGrid As C1TrueDBGrid, ByVal nMultiSelect As enuMultiSelect, ByVal bAllowSort As Boolean)
        ' Stores the grid and the mode. The three lists start empty, and the auto-scroll rate
        ' starts at 20 rows per second, which moTimer_Elapsed turns into a 50 ms interval.
        moGrid = oGrid
        mnMultiSelect = nMultiSelect
        mbAllowSort = bAllowSort
        moGrid.AllowSort = bAllowSort
        mcolSelection = New ArrayList
        mcolSavedValues = New ArrayList
        mcolNoSelectCols = New ArrayList
        mnRowsPerSecond = 20
        moTimer = New Timers.Timer
        ' SynchronizingObject makes the timer raise Elapsed on the grid's UI thread, so
        ' moTimer_Elapsed can touch the grid directly. A new Timers.Timer starts disabled;
        ' MouseMove is what starts it.
        moTimer.SynchronizingObject = moGrid
        ' The handlers are attached here rather than with Handles because the grid arrives at run
        ' time; all four then share the fields below.
        AddHandler moGrid.MouseDown, AddressOf MouseDown
        AddHandler moGrid.MouseMove, AddressOf MouseMove
        AddHandler moGrid.MouseUp, AddressOf MouseUp
        AddHandler moGrid.KeyUp, AddressOf KeyUp
    End Sub

#End Region
#Region "************** ENUM UDT **************"

    ''' <summary>
    ''' Values are implicit: enuMultiSelectNoModify is 0, enuMultiSelectSimple is 1 and
    ''' enuMultiSelectExtended is 2, and Simple is an alias equal to 1. Simple makes clicks ignore
    ''' Shift and Ctrl and keys ignore Shift. Only Extended turns on drag selection in MouseMove.
    ''' NoModify honours the modifier keys but gets no drag selection.
    ''' </summary>
    <Guid("15807306-4CF4-4DB7-A619-66E9FD234F9D")> _
    Public Enum enuMultiSelect
        enuMultiSelectNoModify
        enuMultiSelectSimple
        enuMultiSelectExtended
        ' The names the chart core (039) uses for these values:
        Simple = enuMultiSelectSimple
    End Enum

#End Region
#Region "************** EVENTS **************"

    ''' <summary>
    ''' Raised by UpdateRowSelections only when the grid's SelectedRows actually gained or lost a
    ''' row, never for a pass that changed nothing.
    ''' </summary>
    Public Event SelectionChanged()
    ''' <summary>
    ''' Raised from KeyUp after the navigation keys are handled, for every key released while the
    ''' grid has rows and at least one visible row.
    ''' </summary>
    Public Event KeyReleaseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

#End Region
#Region "************** PRIVATE VARIABLES **************"

    ''' <summary>
    ''' Auto-scroll speed; moTimer_Elapsed sets the timer interval to 1000 / this value
    ''' milliseconds.
    ''' </summary>
    Private mnRowsPerSecond As Integer
    Private moGrid As C1TrueDBGrid
    Private mnMultiSelect As enuMultiSelect
    Private mbAllowSort As Boolean
    ''' <summary>
    ''' Selected row indexes as boxed Integers. This list, not the grid, is where the selection is
    ''' kept. Its SyncRoot is the lock taken around the selection and also around mcolNoSelectCols.
    ''' </summary>
    Private mcolSelection As ArrayList
    ''' <summary>
    ''' Field values captured by SaveSelectionsByField and matched by RestoreSelectionsByField.
    ''' </summary>
    Private mcolSavedValues As ArrayList
    ''' <summary>
    ''' Anchor row for Shift ranges, set by plain and Ctrl clicks and by unshifted arrow moves.
    ''' Every range that MouseDown and SetMultiRowSelection build starts from it.
    ''' </summary>
    Private mnShiftRow As Integer
    ''' <summary>
    ''' The moving end of the selection, meaning the row last clicked or reached by a key; keyboard
    ''' moves step from it.
    ''' </summary>
    Private mnLastRow As Integer
    Private WithEvents moTimer As Timers.Timer
    ''' <summary>
    ''' True only between a handled MouseDown and the next MouseUp; MouseMove starts auto-scrolling
    ''' only while it is set.
    ''' </summary>
    Private mbScrollEnabled As Boolean
    ''' <summary>
    ''' This flag and mbScrollUp are set by MouseMove when the pointer is just below or above the
    ''' rows, and read by moTimer_Elapsed on each tick to choose the scroll direction.
    ''' </summary>
    Private mbScrollDown As Boolean
    Private mbScrollUp As Boolean
    ''' <summary>
    ''' Backs PageOneRow: when True, PageUp and PageDown move one row like the arrow keys.
    ''' </summary>
    Private mbPageOneRow As Boolean
    ''' <summary>
    ''' Column indexes, as reported by CellContaining, where a mouse press does not change the
    ''' selection.
    ''' </summary>
    Private mcolNoSelectCols As ArrayList

#End Region
#Region "************** PUBLIC STATIC METODS **************"

#Region "InitGrid"
    ''' <summary>
    ''' Applies a fixed look: no marquee, no record selectors, no row sizing, sorting on, a 3-D
    ''' border. It needs no instance, so it also serves grids that never get a CGrid.
    ''' </summary>
    Public Shared Sub InitGrid(ByVal oGrid As C1TrueDBGrid)
        Dim sEventStack As String = String.Empty

        Try

            ' see C1TrueDBGrid property to find out what each property does
            With oGrid
                .ExtendRightColumn = True
                .MarqueeStyle = MarqueeEnum.NoMarquee
                .RecordSelectors = False        ' Hide record selection column
                .AllowRowSizing = RowSizingEnum.None
                .AllowSort = True
                .BorderStyle = BorderStyle.Fixed3D
                .FlatStyle = FlatModeEnum.Standard
            End With



        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            ' Err.Number and Err.Description are captured first, before any later call can change
            ' Err. sEventStack, the string given to FilterNativeException in the filter, is
            ' appended under its own heading to the managed stack trace.
            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "LoadGrid"
    ''' <summary>
    ''' Restores the width of each display column of split 0 from oIni, keyed by the grid name plus
    ''' "_Width" and the column name, with nDefaultWidth as the default. SaveGrid writes the same
    ''' keys.
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal nDefaultWidth As Integer)
        Dim sEventStack As String = String.Empty

        Try

            Dim nIndex As Integer

            For nIndex = 0 To oGrid.Splits(0).DisplayColumns.Count - 1
                With oGrid.Splits(0).DisplayColumns(nIndex)
                    .Width = oIni.LoadData(oGrid.Name & "_Width", .Name, nDefaultWidth)
                End With
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Same as the overload above, but the default comes from anDefaultWidth by column position.
    ''' The array therefore needs one entry per display column of split 0; for example, column 2
    ''' falls back to anDefaultWidth(2).
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal anDefaultWidth() As Integer)
        Dim sEventStack As String = String.Empty

        Try

            Dim nIndex As Integer

            For nIndex = 0 To oGrid.Splits(0).DisplayColumns.Count - 1
                With oGrid.Splits(0).DisplayColumns(nIndex)
                    .Width = oIni.LoadData(oGrid.Name & "_Width", .Name, anDefaultWidth(nIndex))
                End With
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Restores every split's SplitSize under the grid name plus "_Split_Width" and every column
    ''' width under "_Col_Width", which are the keys SaveGridEx writes. anDefaultSplitWidth is
    ''' indexed by split number. anDefaultColWidth is indexed by column position within each split,
    ''' so one array serves every split and must be as long as the split with the most columns.
    ''' </summary>
    Public Shared Sub LoadGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid, ByVal anDefaultSplitWidth() As Integer, ByVal anDefaultColWidth() As Integer)
        Dim sEventStack As String = String.Empty

        Try

            Dim nColIndex As Integer
            Dim nSplitIndex As Integer
            Dim oColumn As C1DisplayColumn
            Dim oSplit As Split
            With oGrid
                For nSplitIndex = 0 To .Splits.Count - 1
                    oSplit = .Splits(nSplitIndex)
                    oSplit.SplitSize = oIni.LoadData(oGrid.Name & "_Split_Width", oSplit.Name, anDefaultSplitWidth(nSplitIndex))
                    For nColIndex = 0 To .Splits(nSplitIndex).DisplayColumns.Count - 1
                        oColumn = .Splits(nSplitIndex).DisplayColumns(nColIndex)
                        ' The key is only the column name, so columns with the same name in
                        ' different splits read the same saved width.
                        oColumn.Width = oIni.LoadData(oGrid.Name & "_Col_Width", oColumn.Name, anDefaultColWidth(nColIndex))
                    Next
                Next
            End With

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "SaveGrid"
    ''' <summary>
    ''' Writes each column width of split 0 under the grid name plus "_Width", the keys that the
    ''' first two LoadGrid overloads read back.
    ''' </summary>
    Public Shared Sub SaveGrid(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid)
        Dim sEventStack As String = String.Empty

        Try

            For Each oColumn As C1DisplayColumn In oGrid.Splits(0).DisplayColumns
                oIni.SaveData(oGrid.Name & "_Width", oColumn.Name, oColumn.Width)
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "SaveGridEx"
    ''' <summary>
    ''' Writes split sizes and column widths for every split under the keys that the four-argument
    ''' LoadGrid reads. As there, columns of different splits with the same name share one key.
    ''' </summary>
    Public Shared Sub SaveGridEx(ByVal oIni As CIni, ByVal oGrid As C1TrueDBGrid)
        Dim sEventStack As String = String.Empty

        Try

            Dim oColumn As C1DisplayColumn
            Dim oSplit As Split
            With oGrid
                For Each oSplit In .Splits
                    oIni.SaveData(oGrid.Name & "_Split_Width", oSplit.Name, oSplit.SplitSize)
                    For Each oColumn In oSplit.DisplayColumns
                        oIni.SaveData(oGrid.Name & "_Col_Width", oColumn.Name, oColumn.Width)
                    Next
                Next
            End With

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "ValidateGridData"
    ''' <summary>
    ''' Checks the text of a cell edit against the column's data type and returns True when it fits.
    ''' Numeric types accept anything IsNumeric takes except "Infinity" in any case: "12.5" passes,
    ''' while "abc" sets e.Cancel, shows a message and returns False. Boolean accepts only "True" or
    ''' "False" in any case, so "1" is refused, and any other type passes unchecked. If an exception
    ''' is logged, the function ends without a Return and so yields False.
    ''' </summary>
    Public Shared Function ValidateGridData(ByVal e As BeforeColUpdateEventArgs, ByVal nDataType As System.Type, ByVal sData As String) As Boolean
        Dim sEventStack As String = String.Empty

        Try

            If nDataType Is GetType(Byte) Or _
                nDataType Is GetType(Int16) Or _
                nDataType Is GetType(Int32) Or _
                nDataType Is GetType(Int64) Or _
                nDataType Is GetType(Single) Or _
                nDataType Is GetType(Double) Or _
                nDataType Is GetType(Decimal) Then

                If IsNumeric(sData) AndAlso _
                        StrComp(sData, "Infinity", CompareMethod.Text) <> 0 Then
                    '-- valid numeric value
                Else
                    e.Cancel = True
                    MsgBox(TL("'%1' is not a valid numeric value for '%2'.", sData, e.Column.Name), MsgBoxStyle.OkOnly, TL("Invalid Data"))
                    Return False
                End If
            ElseIf nDataType Is GetType(Boolean) Then
                If Not IsBool(sData) Then
                    MsgBox(TL("'%1' is not a valid value for '%2'.", sData, e.Column.Name), MsgBoxStyle.OkOnly, TL("Invalid Data"))
                    Return False
                End If
            End If
            Return True

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Function

    ''' <summary>
    ''' Compares against Boolean.FalseString and Boolean.TrueString with text comparison, so "TRUE"
    ''' and "false" both count.
    ''' </summary>
    Private Shared Function IsBool(ByVal sData As String) As Boolean
        Return StrComp(Boolean.FalseString, sData, CompareMethod.Text) = 0 Or _
                StrComp(Boolean.TrueString, sData, CompareMethod.Text) = 0
    End Function

#End Region

#Region "SetFields"
    ''' <summary>
    ''' Writes bValue into column sField of each DataTable record whose key matches a row selected
    ''' in the grid. Keys are first read as strings from the selected grid rows, then each is
    ''' located with DataView.Find; keys not found are skipped. With no rows selected the key array
    ''' is empty and nothing changes.
    ''' </summary>
    Public Shared Sub SetFields(ByVal oGrid As C1TrueDBGrid, ByVal sPrimaryKeyField As String, ByVal dtData As DataTable, ByVal sField As String, ByVal bValue As Boolean)
        Dim sEventStack As String = String.Empty

        Try

            Dim oDV As New DataView(dtData)
            ' Upper bound Count - 1 gives one slot per selected row; a bound of -1 gives an empty
            ' array.
            Dim asID(oGrid.SelectedRows.Count - 1) As String
            Dim nRow As Integer
            Dim nIndex As Integer
            For nRow = 0 To oGrid.SelectedRows.Count - 1
                ' SelectedRows holds grid row indexes; CellValue reads the key shown in that grid
                ' row.
                nIndex = CInt(oGrid.SelectedRows.Item(nRow))
                asID(nRow) = CStr(oGrid.Columns.Item(sPrimaryKeyField).CellValue(nIndex))
            Next

            ' Find searches only the Sort column, so the view must be sorted on the key before any
            ' lookup.
            oDV.Sort = sPrimaryKeyField
            For nRow = 0 To asID.GetLength(0) - 1
                nIndex = oDV.Find(asID(nRow))
                If nIndex >= 0 And nIndex < oDV.Count Then
                    With oDV(nIndex)
                        ' BeginEdit and EndEdit around the assignment commit the new value to the
                        ' underlying DataRow at once.
                        .BeginEdit()
                        .Item(sField) = bValue
                        .EndEdit()
                    End With
                End If
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Multi-column key variant. Each selected row yields an array of key values in the order of
    ''' asPrimaryKeyField, and Find gets that array and matches it against the sort columns in the
    ''' same order.
    ''' </summary>
    Public Shared Sub SetFields(ByVal oGrid As C1TrueDBGrid, ByVal asPrimaryKeyField() As String, ByVal dtData As DataTable, ByVal sField As String, ByVal bValue As Boolean)
        Dim sEventStack As String = String.Empty

        Try

            Dim oDV As New DataView(dtData)
            ' A jagged array with one key-value array per selected row, each sized by the ReDim in
            ' the loop.
            Dim asID(oGrid.SelectedRows.Count - 1)() As String
            Dim nRow As Integer
            Dim nIndex As Integer
            Dim nCol As Integer
            Dim sSort As String = ""
            For nRow = 0 To oGrid.SelectedRows.Count - 1
                nIndex = CInt(oGrid.SelectedRows.Item(nRow))
                ReDim asID(nRow)(asPrimaryKeyField.Length - 1)
                For nCol = 0 To asPrimaryKeyField.Length - 1
                    asID(nRow)(nCol) = CStr(oGrid.Columns.Item(asPrimaryKeyField(nCol)).CellValue(nIndex))
                Next nCol
            Next
            ' Builds the sort string by joining the key names with ", " and trimming the last
            ' separator. For example, {"Id", "Rev"} gives "Id, Rev", and then "id, rev" after
            ' ToLower.
            For nCol = 0 To asPrimaryKeyField.Length - 1
                sSort &= asPrimaryKeyField(nCol) & ", "
            Next nCol
            sSort = sSort.Substring(0, sSort.Length - 2).ToLower
            oDV.Sort = sSort
            For nRow = 0 To asID.GetLength(0) - 1
                ' Passing a whole key array uses the multi-value form of Find, which matches
                ' element i against sort column i.
                nIndex = oDV.Find(asID(nRow))
                If nIndex >= 0 And nIndex < oDV.Count Then
                    With oDV(nIndex)
                        .BeginEdit()
                        .Item(sField) = bValue
                        .EndEdit()
                    End With
                End If
            Next

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "DisableColumn"
    ''' <summary>
    ''' Locks a split-0 column by name and greys its cells and heading with system colours;
    ''' EnableColumn undoes the look.
    ''' </summary>
    Public Shared Sub DisableColumn(ByVal oGrid As C1TrueDBGrid, ByVal sColumn As String)
        Dim sEventStack As String = String.Empty

        Try

            With oGrid
                .Splits(0).DisplayColumns(sColumn).Locked = True
                .Splits(0).DisplayColumns(sColumn).Style.BackColor = SystemColors.Control
                .Splits(0).DisplayColumns(sColumn).Style.ForeColor = SystemColors.GrayText
                .Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = SystemColors.GrayText
            End With


        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Restores a white background and the grid's fore colour on a split-0 column; bEditable
    ''' decides whether the column is unlocked or stays read-only.
    ''' </summary>
    Public Shared Sub EnableColumn(ByVal oGrid As C1TrueDBGrid, ByVal sColumn As String, ByVal bEditable As Boolean)
        Dim sEventStack As String = String.Empty

        Try

            With oGrid
                .Splits(0).DisplayColumns(sColumn).Locked = Not bEditable
                .Splits(0).DisplayColumns(sColumn).Style.BackColor = Color.White
                .Splits(0).DisplayColumns(sColumn).Style.ForeColor = oGrid.ForeColor
                .Splits(0).DisplayColumns(sColumn).HeadingStyle.ForeColor = oGrid.ForeColor
            End With

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "ExpandCollapseAll"
    ''' <summary>
    ''' Expands or collapses every group row of split 0, meaning every row whose RowType is not
    ''' DataRow.
    ''' </summary>
    Public Shared Sub ExpandCollapseAll(ByVal oGrid As C1TrueDBGrid, ByVal bExpand As Boolean)
        Dim sEventStack As String = String.Empty

        Try

            Dim nIndex As Integer = 0
            With oGrid
                ' Rows.Count is read again on each pass, so the loop follows the row count as
                ' expanding or collapsing changes it.
                While nIndex < .Splits(0).Rows.Count
                    If .Splits(0).Rows(nIndex).RowType <> RowTypeEnum.DataRow Then
                        If bExpand = True Then
                            .ExpandGroupRow(nIndex)
                        Else
                            .CollapseGroupRow(nIndex)
                        End If
                    End If
                    nIndex += 1
                End While
            End With

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "SetSort"
    ''' <summary>
    ''' Shows a DataView's sort on the grid by setting the sort direction of the matching column.
    ''' Sort is expected to name one column, optionally in brackets and followed by " Asc" or "
    ''' Desc". For example, "[Name] Desc" contains DESC, becomes "[Name]", then "Name", and column
    ''' Name is marked Descending. An empty Sort leaves the grid alone.
    ''' </summary>
    Public Shared Sub SetSort(ByVal dvDataView As DataView, ByVal oGrid As C1TrueDBGrid)
        Dim sEventStack As String = String.Empty

        Try

            If dvDataView.Sort.Length = 0 Then Exit Sub
            Dim eSortDir As SortDirEnum
            Dim sSort As String
            If InStr(dvDataView.Sort.ToUpper, "DESC") > 0 Then
                eSortDir = SortDirEnum.Descending
                sSort = Replace(dvDataView.Sort, " Desc", "")
            Else
                eSortDir = SortDirEnum.Ascending
                ' Without DESC the direction is Ascending, and this also covers a bare column name
                ' with no suffix.
                sSort = Replace(dvDataView.Sort, " Asc", "")
            End If
            sSort = Replace(sSort, "[", "")
            sSort = Replace(sSort, "]", "")
            ' The cleaned text must match a display column name in split 0.
            oGrid.Splits(0).DisplayColumns(sSort).DataColumn.SortDirection = eSortDir

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#End Region

#Region "************** PUBLIC METODS **************"

#Region "Add/Remove Col in No Select List"
    ''' <summary>
    ''' Adds a column index to the set that MouseDown ignores; an index already present is not added
    ''' twice. The lock is the shared one on mcolSelection.
    ''' </summary>
    Public Sub AddColToNoSelectList(ByVal nCol As Integer)
        Dim sEventStack As String = String.Empty

        Try

            SyncLock mcolSelection.SyncRoot
                If Not mcolNoSelectCols.Contains(nCol) Then mcolNoSelectCols.Add(nCol)
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Removes a column index from that set; an index that is not there is ignored.
    ''' </summary>
    Public Sub RemoveColToNoSelectList(ByVal nCol As Integer)
        Dim sEventStack As String = String.Empty

        Try

            SyncLock mcolSelection.SyncRoot
                If mcolNoSelectCols.Contains(nCol) Then mcolNoSelectCols.Remove(nCol)
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "SelectRow"

    ''' <summary>
    ''' Selects exactly one row and also makes it the grid's current row through Row and Bookmark. A
    ''' row outside 0 to Rows.Count - 1 leaves the selection empty, and UpdateRowSelections then
    ''' clears the grid's selected rows too.
    ''' </summary>
    Public Sub SelectRow(ByVal nRow As Integer)
        Dim sEventStack As String = String.Empty

        Try

            SyncLock mcolSelection.SyncRoot
                mcolSelection.Clear()
                If moGrid.Splits(0).Rows.Count > nRow And nRow >= 0 Then
                    mcolSelection.Add(nRow)
                    mnLastRow = nRow
                    moGrid.Row = nRow
                    moGrid.Bookmark = nRow
                End If
            End SyncLock
            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

    ''' <summary>
    ''' Like SelectRow, but it only changes the selection; the grid's current row and bookmark stay
    ''' where they are.
    ''' </summary>
    Public Sub SelectRowEx(ByVal nRow As Integer)
        Dim sEventStack As String = String.Empty

        Try

            SyncLock mcolSelection.SyncRoot
                mcolSelection.Clear()
                If moGrid.Splits(0).Rows.Count > nRow And nRow >= 0 Then
                    mcolSelection.Add(nRow)
                    mnLastRow = nRow
                End If
            End SyncLock
            UpdateRowSelections(False)

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub

#End Region

#Region "moTimer_Elapsed"
    ''' <summary>
    ''' Runs on each interval while a drag sits past the top or bottom of the rows. It stops the
    ''' timer as soon as the left button is up or there is no vertical scrollbar. Otherwise it
    ''' scrolls one row and re-selects from the anchor to the row now at the edge, forcing a
    ''' repaint; with neither direction flag set, a tick does nothing more.
    ''' </summary>
    Private Sub moTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles moTimer.Elapsed
        Dim sEventStack As String = String.Empty

        Try

            ' Control.MouseButtons reads the live button state, since a timer tick carries no
            ' mouse arguments.
            If (Control.MouseButtons And MouseButtons.Left) <> MouseButtons.Left Then
                moTimer.Enabled = False
                Exit Sub
            End If
            If Not moGrid.VScrollBar.Visible Then
                moTimer.Enabled = False
                Exit Sub
            End If
            '-- Set timer interval based on latest Preferences input
            moTimer.Interval = CInt(1000 / mnRowsPerSecond)
            '-- scroll the grid down one line
            If mbScrollDown Then
                ' The interval has now moved from MouseMove's first 10 ms to 1000 /
                ' mnRowsPerSecond, which is 50 ms at 20 rows per second. After one row down, the
                ' bottom row is FirstRow + VisibleRows - 1; for example, 10 + 20 - 1 = 29, and the
                ' selection is stretched to it.
                moGrid.ScrollGrid(0, 1)
                '-- Select the last row
                SetMultiRowSelection(True, moGrid.FirstRow + moGrid.VisibleRows - 1, True)
            ElseIf mbScrollUp Then
                ' One row up; the selection is stretched to FirstRow, the row now at the top.
                moGrid.ScrollGrid(0, -1)
                '-- select the first row
                SetMultiRowSelection(True, moGrid.FirstRow, True)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "MouseDown"
    ''' <summary>
    ''' Applies a press to the selection. A plain click selects one row and makes it the anchor, and
    ''' Ctrl toggles the clicked row and moves the anchor there. Shift selects from the anchor to
    ''' the clicked row, replacing the selection, or adding to it when Ctrl is also held. In Simple
    ''' mode the modifiers are ignored. Sorting stays off until MouseUp restores it.
    ''' </summary>
    Public Sub MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)

        Dim sEventStack As String = String.Empty

        Try

            Dim bShift As Boolean
            Dim bCtrl As Boolean
            Dim nIndex As Integer
            Dim nColumn As Integer

            '-- Get  the current state of the Shift andControl keys.
            bShift = ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)
            bCtrl = ((Control.ModifierKeys And Keys.Control) = Keys.Control)

            ' With no data source there are no rows to select.
            If moGrid.DataSource Is Nothing Then Exit Sub

            ' CellContaining returns False outside the cells and otherwise gives the row and
            ' column under the point.
            If Not moGrid.CellContaining(e.X, e.Y, nIndex, nColumn) Then
                '-- not over the grid so exit
                Exit Sub
            ElseIf RightClickOnSelectedRow(e) Then
                ' A right press on a row already selected keeps the selection as it is.
                Exit Sub
            ElseIf mcolNoSelectCols.Contains(nColumn) Then
                ' Presses in a no-select column leave the selection alone.
                Exit Sub
            Else
                ' Auto-scroll is held off while the selection is rebuilt and allowed again at the
                ' end of the handler; MouseMove reads this flag.
                mbScrollEnabled = False
                moGrid.AllowSort = False
                If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then
                    bShift = False
                    bCtrl = False
                End If

                Dim i, nStepRow As Integer
                SyncLock mcolSelection.SyncRoot

                    If bShift Then
                        If Not bCtrl Then mcolSelection.Clear()
                        ' The range runs from the anchor toward the clicked row in either
                        ' direction. For example, anchor 6 and a click on 3 give step -1 and rows
                        ' 6, 5, 4, 3.
                        nStepRow = CType(IIf(nIndex > mnShiftRow, 1, -1), Integer)
                        For i = mnShiftRow To nIndex Step nStepRow
                            mcolSelection.Add(i)
                        Next
                        ' With Ctrl the range is added to the rows already listed, so a row can be
                        ' listed again; UpdateRowSelections skips rows the grid already has. The
                        ' anchor then moves to the clicked row.
                        If bCtrl Then
                            mnShiftRow = nIndex
                        End If
                    ElseIf bCtrl Then
                        If mcolSelection.Contains(nIndex) Then
                            mcolSelection.Remove(nIndex)
                        Else
                            mcolSelection.Add(nIndex)

                        End If
                        mnShiftRow = nIndex
                    Else
                        mcolSelection.Clear()
                        mcolSelection.Add(nIndex)
                        mnShiftRow = nIndex
                    End If
                End SyncLock
                mbScrollEnabled = True '-- enable scrolling
                ' The clicked row becomes the moving end for the keyboard and drag steps that
                ' follow, even when Ctrl just toggled it off.
                mnLastRow = nIndex
                UpdateRowSelections(False)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "MouseMove"
    ''' <summary>
    ''' While a left or right button is held, tracks the pointer for drag selection and auto-scroll.
    ''' Over a row, the scroll flags are cleared and, in Extended mode only, the selection becomes
    ''' anchor to that row. Off the rows, it decides whether the pointer is near the top or bottom
    ''' edge and starts moTimer if a press is in progress.
    ''' </summary>
    Private Sub MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim sEventStack As String = String.Empty

        Try

            Dim nIndex As Integer

            If moGrid.DataSource Is Nothing Then
                Exit Sub
            ElseIf RightClickOnSelectedRow(e) Then
                Exit Sub
            ElseIf (e.Button And MouseButtons.Left) = MouseButtons.Left Or (e.Button And MouseButtons.Right) = MouseButtons.Right Then
                ' A negative index is treated as the pointer being off the data rows.
                nIndex = moGrid.RowContaining(e.Y)
                If nIndex < 0 Then
                    ' With the filter bar the top band is two row heights plus 5 pixels deep, so
                    ' 16-pixel rows give y < 37; without it the band is the top 5 pixels.
                    If moGrid.FilterBar Then
                        '-- Filter bar displayed so move selected cell up to top of grid
                        mbScrollUp = e.Y < (moGrid.RowHeight * 2 + 5)
                    Else
                        '-- filter bar not displayed so use correct code to scroll grid
                        mbScrollUp = e.Y < 5
                    End If
                    ' The bottom band is the last 5 pixels of the grid's height; for example, y >
                    ' 295 on a 300-pixel grid.
                    mbScrollDown = e.Y > moGrid.Size.Height - 5

                    If mbScrollEnabled And (mbScrollDown Or mbScrollUp) Then
                        ' The first tick is set to 10 ms so scrolling starts at once, and
                        ' moTimer_Elapsed then switches to the configured rate. AutoReset keeps
                        ' the timer firing until moTimer_Elapsed disables it.
                        If Not moTimer.Enabled Then
                            moTimer.AutoReset = True
                            moTimer.Interval = 10
                            moTimer.Enabled = True
                        End If
                    End If
                Else
                    mbScrollUp = False
                    mbScrollDown = False
                    If mnMultiSelect = enuMultiSelect.enuMultiSelectExtended Then
                        SetMultiRowSelection(True, nIndex, False)
                    End If
                End If
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "MouseUp"
    ''' <summary>
    ''' Ends a press. Auto-scroll is turned off, the grid's selection is matched to the list once
    ''' more, and sorting returns to the setting given to the constructor. A running timer is not
    ''' stopped here; it stops itself on the next tick once the left button is up.
    ''' </summary>
    Public Sub MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim sEventStack As String = String.Empty

        Try

            If moGrid.DataSource Is Nothing Then
                Exit Sub
            ElseIf RightClickOnSelectedRow(e) Then
                Exit Sub
            Else
                mbScrollEnabled = False
                UpdateRowSelections(False)
                moGrid.AllowSort = mbAllowSort
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "KeyUp"
    ''' <summary>
    ''' Moves the selection when navigation keys are released. Up and Down step one row, and Home
    ''' and End jump to the first or last row. PageUp and PageDown go a page, or one row with
    ''' PageOneRow. Shift extends from the anchor except in Simple mode. Empty grids and grids too
    ''' small to show a row are ignored, and KeyReleaseUp is not raised for them.
    ''' </summary>
    Private Sub KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
        Dim sEventStack As String = String.Empty

        Try

            Dim bShift As Boolean

            '-- Get  the current state of the Shift andControl keys.
            bShift = ((Control.ModifierKeys And Keys.Shift) = Keys.Shift)

            If moGrid.Splits(0).Rows.Count = 0 Then
                '-- no need to handle key press for empty grid.
                Exit Sub
            ElseIf moGrid.VisibleRows = 0 Then
                '-- no need to handle key press when grid is so small no rows displayed.
                Exit Sub
            Else
                If mnMultiSelect = enuMultiSelect.enuMultiSelectSimple Then
                    bShift = False
                End If
                If e.KeyCode = Keys.Down Then
                    MoveDownSingleRow(bShift)
                ElseIf e.KeyCode = Keys.Up Then
                    MoveUpSingleRow(bShift)
                ElseIf e.KeyCode = Keys.End Then
                    ' End targets the last index, Rows.Count - 1, while Home targets 0.
                    SetMultiRowSelection(bShift, moGrid.Splits(0).Rows.Count - 1, False)
                ElseIf e.KeyCode = Keys.Home Then
                    SetMultiRowSelection(bShift, 0, False)
                ElseIf e.KeyCode = Keys.PageDown Then
                    If mbPageOneRow Then
                        MoveDownSingleRow(bShift)
                    Else
                        MoveDownFullPage(bShift)
                    End If
                ElseIf e.KeyCode = Keys.PageUp Then
                    If mbPageOneRow Then
                        MoveUpSingleRow(bShift)
                    Else
                        MoveUpFullPage(bShift)
                    End If
                End If

                RaiseEvent KeyReleaseUp(sender, e)

            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Sub
#End Region

#Region "RightClickOnSelectedRow"
    ''' <summary>
    ''' True only for a right-button event over a row that is in the selection, and the mouse
    ''' handlers then leave everything as it is. A left press, or a right press over an unselected
    ''' row, gives False.
    ''' </summary>
    Private Function RightClickOnSelectedRow(ByVal e As MouseEventArgs) As Boolean
        Dim sEventStack As String = String.Empty

        Try

            Dim nIndex As Integer
            Dim bSelected As Boolean

            If (e.Button And MouseButtons.Right) = MouseButtons.Right Then
                nIndex = moGrid.RowContaining(e.Y)
                SyncLock mcolSelection.SyncRoot
                    bSelected = mcolSelection.Contains(nIndex)
                End SyncLock
            End If
            Return bSelected

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace, True)

        End Try
    End Function
#End Region

#Region "MoveDownSingleRow"
    ''' <summary>
    ''' Moves the end one row down. Without Shift, the selection becomes that single row and the
    ''' anchor follows it. With Shift, a selection that reaches above the anchor shrinks by dropping
    ''' the end row (offset 0); otherwise it grows by the row below (offset 1). For example, anchor
    ''' 5 and end 5 add row 6, and anchor 5 with end 3 removes row 3. On the last row only the view
    ''' and the grid are refreshed.
    ''' </summary>
    Private Sub MoveDownSingleRow(ByVal bShift As Boolean)

        If (mnLastRow + 1) < moGrid.Splits(0).Rows.Count Then
            Dim nOffset As Integer
            nOffset = CType(IIf(mnLastRow < mnShiftRow, 0, 1), Integer)
            SyncLock mcolSelection.SyncRoot
                If bShift Then
                    If mcolSelection.Contains(mnLastRow + nOffset) Then
                        mcolSelection.Remove(mnLastRow + nOffset)
                    Else
                        mcolSelection.Add(mnLastRow + nOffset)
                    End If
                Else
                    mcolSelection.Clear()
                    mcolSelection.Add(mnLastRow + 1)
                    mnShiftRow = mnLastRow + 1
                End If
            End SyncLock
            mnLastRow = mnLastRow + 1
        End If

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)

    End Sub
#End Region

#Region "MoveUpSingleRow"
    ''' <summary>
    ''' Mirror image of MoveDownSingleRow: at or above the anchor the row above the end is toggled
    ''' (offset 1), and below it the end row itself is dropped (offset 0). For example, anchor 5 and
    ''' end 7 (rows 5-7) remove row 7, and the end becomes 6. At row 0 only the view and the grid
    ''' are refreshed.
    ''' </summary>
    Private Sub MoveUpSingleRow(ByVal bShift As Boolean)

        If mnLastRow > 0 Then
            Dim nOffset As Integer
            nOffset = CType(IIf(mnLastRow <= mnShiftRow, 1, 0), Integer)
            SyncLock mcolSelection.SyncRoot
                If bShift Then
                    If mcolSelection.Contains(mnLastRow - nOffset) Then
                        mcolSelection.Remove(mnLastRow - nOffset)
                    Else
                        mcolSelection.Add(mnLastRow - nOffset)
                    End If
                Else
                    mcolSelection.Clear()
                    mcolSelection.Add(mnLastRow - 1)
                    mnShiftRow = mnLastRow - 1
                End If
            End SyncLock
            mnLastRow = mnLastRow - 1
        End If

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(False)

    End Sub
#End Region

#Region "MoveDownFullPage"
    ''' <summary>
    ''' The first press goes to the last visible row, and a press already there goes one page
    ''' further, with both targets capped at the last row. For example, FirstRow 10, VisibleRows 20
    ''' and 100 rows give 29, then 49.
    ''' </summary>
    Private Sub MoveDownFullPage(ByVal bShift As Boolean)

        Dim nEnd As Integer

        nEnd = moGrid.FirstRow + moGrid.VisibleRows - 1
        If nEnd >= moGrid.Splits(0).Rows.Count Then nEnd = moGrid.Splits(0).Rows.Count - 1
        If nEnd = mnLastRow Then
            nEnd = nEnd + moGrid.VisibleRows
            If nEnd >= moGrid.Splits(0).Rows.Count Then nEnd = moGrid.Splits(0).Rows.Count - 1
        End If

        SetMultiRowSelection(bShift, nEnd, False)

    End Sub
#End Region

#Region "MoveUpFullPage"
    ''' <summary>
    ''' The first press goes to the top visible row, and a press already on it goes a page higher.
    ''' For example, FirstRow 10 and VisibleRows 20 give 10, then -10, which SetMultiRowSelection
    ''' raises to 0.
    ''' </summary>
    Private Sub MoveUpFullPage(ByVal bShift As Boolean)

        Dim nEnd As Integer

        nEnd = moGrid.FirstRow
        If nEnd = mnLastRow Then
            nEnd = nEnd - moGrid.VisibleRows
        End If
        SetMultiRowSelection(bShift, nEnd, False)

    End Sub
#End Region

#Region "SetMultiRowSelection"
    ''' <summary>
    ''' Rebuilds the selection in one step: with bShift it becomes every row from the anchor to nEnd
    ''' inclusive, in either direction; otherwise it is just nEnd. nEnd becomes the moving end, and
    ''' values below zero are raised to 0. The row is scrolled into view before the grid is updated,
    ''' and bForcePaint is passed through to repaint.
    ''' </summary>
    Private Sub SetMultiRowSelection(ByVal bShift As Boolean, ByVal nEnd As Integer, ByVal bForcePaint As Boolean)

        Dim i As Integer

        If nEnd < 0 Then nEnd = 0
        SyncLock mcolSelection.SyncRoot
            mcolSelection.Clear()
            If bShift Then
                Dim nStepRow As Integer
                nStepRow = CType(IIf(nEnd > mnShiftRow, 1, -1), Integer)
                For i = mnShiftRow To nEnd Step nStepRow
                    mcolSelection.Add(i)
                Next
            Else
                mcolSelection.Add(nEnd)
            End If
        End SyncLock
        mnLastRow = nEnd

        MoveSelectedRowIntoView(mnLastRow)
        UpdateRowSelections(bForcePaint)

    End Sub
#End Region

#Region "SaveSelectionsByField"
    ''' <summary>
    ''' Records the sField value of each selected row so the selection can be found again after the
    ''' view is refilled or re-sorted. Each selected index is used as a row index into dvDataView,
    ''' so grid rows must line up with that view. Locks are taken in the order selection, then saved
    ''' values, as RestoreSelectionsByField also does.
    ''' </summary>
    Public Sub SaveSelectionsByField(ByVal dvDataView As DataView, ByVal sField As String)
        Dim sEventStack As String = String.Empty

        Try

            Dim i As Integer
            SyncLock mcolSelection.SyncRoot
                SyncLock mcolSavedValues.SyncRoot
                    mcolSavedValues.Clear()
                    For i = 0 To mcolSelection.Count - 1
                        mcolSavedValues.Add(dvDataView(CInt(mcolSelection.Item(i)))(sField))
                    Next
                End SyncLock
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "RestoreSelectionsByField"
    ''' <summary>
    ''' Selects every row of dvDataView whose sField value is among the saved values, compared with
    ''' Equals through IndexOf, then pushes the result to the grid. Equal values in several rows all
    ''' get selected. With nothing saved, the current selection is kept. The anchor and the moving
    ''' end are not changed.
    ''' </summary>
    Public Sub RestoreSelectionsByField(ByVal dvDataView As DataView, ByVal sField As String)
        Dim sEventStack As String = String.Empty

        Try

            If mcolSavedValues.Count > 0 Then
                Dim i As Integer
                SyncLock mcolSelection.SyncRoot
                    mcolSelection.Clear()
                    SyncLock mcolSavedValues.SyncRoot
                        For i = 0 To dvDataView.Count - 1
                            If mcolSavedValues.IndexOf(dvDataView(i)(sField)) >= 0 Then
                                mcolSelection.Add(i)
                            End If
                        Next
                    End SyncLock
                End SyncLock
                UpdateRowSelections(False)
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "ClearRowSelections"
    ''' <summary>
    ''' Empties the list and resets the anchor and moving end to row 0 without calling
    ''' UpdateRowSelections, so the grid keeps showing its selected rows until the next update.
    ''' </summary>
    Public Sub ClearRowSelections()
        Dim sEventStack As String = String.Empty

        Try

            mnShiftRow = 0
            mnLastRow = 0
            SyncLock mcolSelection.SyncRoot
                mcolSelection.Clear()
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "MoveSelectedRowIntoView"
    ''' <summary>
    ''' Scrolls so nSelectedRow is visible. A row at or past the second-to-last visible slot is
    ''' placed in that slot: with VisibleRows 10 and FirstRow 0, row 9 sets FirstRow to 9 - 10 + 2 =
    ''' 1. A row at or above the top becomes the first row, and rows in between leave the scroll
    ''' position alone.
    ''' </summary>
    Public Sub MoveSelectedRowIntoView(ByVal nSelectedRow As Integer)
        Dim sEventStack As String = String.Empty

        Try

            SyncLock mcolSelection.SyncRoot
                If nSelectedRow >= moGrid.FirstRow + moGrid.VisibleRows - 2 Then
                    moGrid.FirstRow = nSelectedRow - moGrid.VisibleRows + 2
                ElseIf nSelectedRow <= moGrid.FirstRow Then
                    moGrid.FirstRow = nSelectedRow
                End If
            End SyncLock

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#Region "UpdateRowSelections"
    ''' <summary>
    ''' Makes the grid's SelectedRows equal to mcolSelection without clearing it first, so rows
    ''' selected in both are untouched. SelectionChanged is raised, and with bForcePaint the grid
    ''' invalidated, only if a row was removed or added.
    ''' </summary>
    Public Sub UpdateRowSelections(ByVal bForcePaint As Boolean)
        Dim sEventStack As String = String.Empty

        Try

            Dim i As Integer
            Dim nRemove As Integer
            Dim bChange As Boolean
            Dim nRow As Integer

            SyncLock mcolSelection.SyncRoot
                ' Remove any selected rows no longer selected
                For i = moGrid.SelectedRows.Count - 1 To 0 Step -1
                    ' The removal pass runs backwards so RemoveAt does not shift rows not yet
                    ' checked.
                    nRow = CInt(moGrid.SelectedRows.Item(i))
                    If Not mcolSelection.Contains(nRow) Then
                        nRemove = moGrid.SelectedRows.IndexOf(nRow)
                        moGrid.SelectedRows.RemoveAt(nRemove)
                        bChange = True
                    End If
                Next i

                ' Select any rows newly selected
                For i = 0 To mcolSelection.Count - 1
                    nRow = CInt(mcolSelection.Item(i))
                    ' IndexOf keeps a row listed twice in mcolSelection from being added to the
                    ' grid twice.
                    If moGrid.SelectedRows.IndexOf(nRow) < 0 Then
                        moGrid.SelectedRows.Add(nRow)
                        bChange = True
                    End If
                Next i

            End SyncLock

            If bChange Then
                If bForcePaint Then
                    moGrid.Invalidate()
                End If
                RaiseEvent SelectionChanged()
            End If

        Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

            Dim nErrNumber As Integer = Err.Number
            Dim sErrDescription As String = Err.Description
            Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                    "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
            Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

        End Try
    End Sub
#End Region

#End Region

#Region "*************** PUBLIC PROPERTIES **************"

#Region "PageOneRow"
    '--- PageOneRow 
    Property PageOneRow() As Boolean
        Get
            ' When True, PageUp and PageDown move one row just as Up and Down do.
            Dim sEventStack As String = String.Empty

            Try

                Return mbPageOneRow

            Catch ex As Exception When FilterNativeException(IntPtr.Zero, sEventStack)

                Dim nErrNumber As Integer = Err.Number
                Dim sErrDescription As String = Err.Description
                Dim sStackTrace As String = ex.StackTrace & vbNewLine & vbNewLine & _
                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sEventStack
                Call LogError(ex, nErrNumber, sErrDescription, sStackTrace)

            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Takes effect on the next PageUp or PageDown key release.
            mbPageOneRow = Value
        End Set
    End Property
#End Region

#End Region

End Class
