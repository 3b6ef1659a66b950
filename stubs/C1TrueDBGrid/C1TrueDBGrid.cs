// Stand-in for ComponentOne's C1TrueDBGrid (a commercial WinForms grid), which can't be had here.
// A Windows Forms DataGridView inside a control shows and edits the data; the C1 members that the
// callers use (one split, display columns with widths, the selected-rows list, first/visible rows,
// hit tests) are mapped onto it.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace C1.Win.C1TrueDBGrid
{
    public enum MarqueeEnum { DottedCellBorder = 0, SolidCellBorder = 1, HighlightCell = 2, HighlightRow = 3, HighlightRowRaiseCell = 4, NoMarquee = 5, FloatingEditor = 6, DottedRowBorder = 7 }
    public enum RowSizingEnum { None = 0, AllRows = 1, IndividualRows = 2 }
    public enum FlatModeEnum { Standard = 0, Flat = 1, Popup = 2, System = 3, Off = 4 }
    public enum MultiSelectEnum { None = 0, Simple = 1, Extended = 2 }
    public enum LineStyleEnum { None = 0, Single = 1, Double = 2, Raised = 3, Inset = 4 }
    public enum PresentationEnum { Normal = 0, RadioButton = 1, ComboBox = 2, SortedComboBox = 3, CheckBox = 4 }
    public enum SortDirEnum { None = 0, Ascending = 1, Descending = 2 }
    public enum RowTypeEnum { DataRow = 0, CollapsedGroupRow = 1, ExpandedGroupRow = 2 }
    public enum DirectionAfterEnterEnum { MoveNone = 0, MoveRight = 1, MoveDown = 2, MoveLeft = 3, MoveUp = 4 }

    public class C1TrueDBGrid : UserControl, ISupportInitialize
    {
        /// <summary>The designer's batch of settings: applied as they come, so nothing to do.</summary>
        public void BeginInit() { }
        public void EndInit() { }

        internal readonly DataGridView View;
        private readonly SplitCollection moSplits;
        private readonly C1DataColumnCollection moColumns;
        private readonly SelectedRowCollection moSelectedRows;
        private readonly VScrollInfo moVScroll;
        private bool mbAllowSort = true;
        private bool mbExtendRightColumn;

        public event EventHandler<BeforeColUpdateEventArgs> BeforeColUpdate;
        /// <summary>Raised after the user sorted the rows by a column header.</summary>
        public event EventHandler<FilterEventArgs> AfterSort;
        /// <summary>Raised as each data cell is painted; a handler that sets Handled draws the cell itself.</summary>
        public event OwnerDrawCellEventHandler OwnerDrawCell;

        public C1TrueDBGrid()
        {
            View = new DataGridView
            {
                Dock = DockStyle.Fill,
                AllowUserToAddRows = false,
                SelectionMode = DataGridViewSelectionMode.FullRowSelect,
                MultiSelect = true
            };
            Controls.Add(View);
            moSplits = new SplitCollection(this);
            moColumns = new C1DataColumnCollection(this);
            moSelectedRows = new SelectedRowCollection(this);
            moVScroll = new VScrollInfo(this);
            // The grid's mouse and key events are this control's, as on the real grid.
            View.MouseDown += (s, e) => OnMouseDown(e);
            // A check box's value is written to the bound row as it is clicked, and AfterUpdate follows.
            View.CurrentCellDirtyStateChanged += (s, e) =>
            {
                if (View.IsCurrentCellDirty && View.CurrentCell is DataGridViewCheckBoxCell) View.CommitEdit(DataGridViewDataErrorContexts.Commit);
            };
            View.CellValueChanged += (s, e) => { if (e.RowIndex >= 0) AfterUpdate?.Invoke(this, EventArgs.Empty); };
            View.MouseMove += (s, e) => OnMouseMove(e);
            View.MouseUp += (s, e) => OnMouseUp(e);
            View.KeyUp += (s, e) => OnKeyUp(e);
            View.DoubleClick += (s, e) => OnDoubleClick(e);
            View.DataBindingComplete += (s, e) => ApplyColumnSettings();
            View.CellValidating += View_CellValidating;
            View.Sorted += (s, e) => AfterSort?.Invoke(this, new FilterEventArgs(View.SortedColumn == null ? "" : View.SortedColumn.DataPropertyName));
            View.CellPainting += View_CellPainting;
        }

        internal bool IsOwnerDraw(DataGridViewColumn oColumn)
        {
            return OwnerDrawColumns.Contains(oColumn.DataPropertyName ?? "") || OwnerDrawColumns.Contains(oColumn.HeaderText ?? "") || OwnerDrawColumns.Contains(oColumn.Name ?? "");
        }

        private void View_CellPainting(object sender, DataGridViewCellPaintingEventArgs e)
        {
            if (OwnerDrawCell == null || e.RowIndex < 0 || e.ColumnIndex < 0 || !IsOwnerDraw(View.Columns[e.ColumnIndex])) return;
            var oArgs = new OwnerDrawCellEventArgs(e.Graphics, e.CellBounds, new GridStyle(e.CellStyle), Convert.ToString(e.FormattedValue), e.RowIndex, e.ColumnIndex) { Column = new C1DisplayColumn(this, View.Columns[e.ColumnIndex]) };
            OwnerDrawCell(this, oArgs);
            e.Handled = oArgs.Handled;
        }


        internal bool InColUpdate;
        internal bool HasPendingValue;
        internal object PendingValue;

        private void View_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (BeforeColUpdate == null || e.RowIndex < 0 || e.ColumnIndex < 0) return;
            // An edit that changed the cell (Mono does not always mark the cell dirty, so the
            // text typed is compared with the cell's).
            DataGridViewCell oCell = View.Rows[e.RowIndex].Cells[e.ColumnIndex];
            if (!View.IsCurrentCellDirty && string.Equals(Convert.ToString(e.FormattedValue), Convert.ToString(oCell.FormattedValue))) return;
            var oArgs = new BeforeColUpdateEventArgs(new C1DisplayColumn(this, View.Columns[e.ColumnIndex]), e.ColumnIndex, View.Rows[e.RowIndex].Cells[e.ColumnIndex].Value);
            InColUpdate = true;
            HasPendingValue = false;
            try { BeforeColUpdate(this, oArgs); }
            finally { InColUpdate = false; }
            if (oArgs.Cancel) e.Cancel = true;
            // A value the handler put in the cell (the old one, to undo the edit) replaces the
            // typed one once the grid has taken that (after this message).
            if (HasPendingValue)
            {
                HasPendingValue = false;
                object oValue = PendingValue;
                if (View.EditingControl != null) View.EditingControl.Text = Convert.ToString(oValue);
                BeginInvoke(new MethodInvoker(() => oCell.Value = oValue));
            }
        }

        private void ApplyColumnSettings()
        {
            foreach (DataGridViewColumn oColumn in View.Columns)
            {
                oColumn.SortMode = mbAllowSort ? DataGridViewColumnSortMode.Automatic : DataGridViewColumnSortMode.NotSortable;
                if (ColumnLocks.TryGetValue(oColumn.DataPropertyName ?? "", out bool bLocked)) oColumn.ReadOnly = bLocked;
                if (ColumnShown.TryGetValue(oColumn.DataPropertyName ?? "", out bool bShown)) oColumn.Visible = bShown;
            }
            if (mbExtendRightColumn && View.Columns.Count > 0)
                View.Columns[View.Columns.Count - 1].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
        }

        public object DataSource
        {
            get { return View.DataSource; }
            set { View.DataSource = value; ApplyColumnSettings(); }
        }

        public SplitCollection Splits => moSplits;
        public C1DataColumnCollection Columns => moColumns;
        public SelectedRowCollection SelectedRows => moSelectedRows;
        public VScrollInfo VScrollBar => moVScroll;

        public bool AllowSort
        {
            get { return mbAllowSort; }
            set { mbAllowSort = value; ApplyColumnSettings(); }
        }

        public bool ExtendRightColumn
        {
            get { return mbExtendRightColumn; }
            set { mbExtendRightColumn = value; ApplyColumnSettings(); }
        }

        /// <summary>The columns whose cells the OwnerDrawCell handlers draw.</summary>
        internal readonly HashSet<string> OwnerDrawColumns = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        /// <summary>
        /// A column's Locked and Visible by name, as the real grid keeps them in its layout: set before
        /// the grid is bound, or kept when it is bound again (holdFields).
        /// </summary>
        internal readonly Dictionary<string, bool> ColumnLocks = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase), ColumnShown = new Dictionary<string, bool>(StringComparer.OrdinalIgnoreCase);
        /// <summary>Images the cells may show, by index.</summary>
        public List<Image> Images { get; } = new List<Image>();
        /// <summary>Grouping is not offered here; the caption is kept for the callers.</summary>
        public string GroupByCaption { get; set; } = "";
        /// <summary>The saved layout of the real grid; this grid lays its columns out from its data.</summary>
        public string PropBag { get; set; } = "";
        public PreviewInfo PreviewInfo { get; } = new PreviewInfo();
        public PrintInfo PrintInfo { get; } = new PrintInfo();
        public bool WrapCellPointer { get; set; }
        public DirectionAfterEnterEnum DirectionAfterEnter { get; set; } = DirectionAfterEnterEnum.MoveRight;

        public bool AllowUpdate
        {
            get { return !View.ReadOnly; }
            set { View.ReadOnly = !value; }
        }

        public bool AllowColMove
        {
            get { return View.AllowUserToOrderColumns; }
            set { View.AllowUserToOrderColumns = value; }
        }

        public bool AllowColSelect { get; set; } = true;

        public bool AllowRowSelect
        {
            get { return View.SelectionMode == DataGridViewSelectionMode.FullRowSelect; }
            set { View.SelectionMode = value ? DataGridViewSelectionMode.FullRowSelect : DataGridViewSelectionMode.CellSelect; }
        }

        public MultiSelectEnum MultiSelect
        {
            get { return View.MultiSelect ? MultiSelectEnum.Extended : MultiSelectEnum.None; }
            set { View.MultiSelect = value != MultiSelectEnum.None; }
        }

        /// <summary>Binds the grid to a data source (a data view or table); the member and hold flag are not needed here.</summary>
        public void SetDataBinding(object dataSource, string dataMember, bool holdFields)
        {
            DataSource = dataSource;
        }

        public MarqueeEnum MarqueeStyle { get; set; } = MarqueeEnum.DottedCellBorder;

        public bool GroupByAreaVisible { get; set; }
        public bool AllowFilter { get; set; } = true;
        public GridLines RowDivider => new GridLines(View);

        /// <summary>The value of a cell (row, column index).</summary>
        public object this[int row, int col] => View.Rows[row].Cells[col].Value;

        /// <summary>The bookmark of a row is its index.</summary>
        public int RowBookmark(int row) => row;

        public FlatModeEnum FlatStyle { get; set; } = FlatModeEnum.Standard;
        /// <summary>The filter bar row is not drawn here; the setting is kept for the callers.</summary>
        public bool FilterBar { get; set; }

        public bool RecordSelectors
        {
            get { return View.RowHeadersVisible; }
            set { View.RowHeadersVisible = value; }
        }

        public RowSizingEnum AllowRowSizing
        {
            get { return View.AllowUserToResizeRows ? RowSizingEnum.AllRows : RowSizingEnum.None; }
            set { View.AllowUserToResizeRows = value != RowSizingEnum.None; }
        }

        public new BorderStyle BorderStyle
        {
            get { return View.BorderStyle; }
            set { View.BorderStyle = value; }
        }

        public int RowHeight
        {
            get { return View.RowTemplate.Height; }
            set
            {
                View.RowTemplate.Height = value;
                foreach (DataGridViewRow oRow in View.Rows) oRow.Height = value;
            }
        }

        public int RowCount => View.Rows.Count;

        /// <summary>After an edited cell's value is written to the bound row.</summary>
        public event EventHandler AfterUpdate;

        /// <summary>The current column's index, or -1.</summary>
        public int Col
        {
            get { return View.CurrentCell == null ? -1 : View.CurrentCell.ColumnIndex; }
            set
            {
                if (value < 0 || value >= View.Columns.Count || RowCount == 0) return;
                View.CurrentCell = View.Rows[Math.Max(Row, 0)].Cells[value];
            }
        }

        public int FirstRow
        {
            get { return Math.Max(0, View.FirstDisplayedScrollingRowIndex); }
            set
            {
                if (RowCount == 0) return;
                View.FirstDisplayedScrollingRowIndex = Math.Max(0, Math.Min(value, RowCount - 1));
            }
        }

        public int VisibleRows => View.DisplayedRowCount(false);

        public int Row
        {
            get { return View.CurrentCell == null ? -1 : View.CurrentCell.RowIndex; }
            set
            {
                if (value < 0 || value >= RowCount || View.Columns.Count == 0) return;
                int nColumn = View.CurrentCell == null ? FirstVisibleColumn() : View.CurrentCell.ColumnIndex;
                View.CurrentCell = View.Rows[value].Cells[nColumn];
            }
        }

        /// <summary>The current row, given as its index.</summary>
        public object Bookmark
        {
            get { return Row; }
            set { Row = Convert.ToInt32(value); }
        }

        private int FirstVisibleColumn()
        {
            foreach (DataGridViewColumn oColumn in View.Columns)
                if (oColumn.Visible) return oColumn.Index;
            return 0;
        }

        /// <summary>The row under client y, or -1.</summary>
        public int RowContaining(int y)
        {
            for (int i = View.FirstDisplayedScrollingRowIndex; i >= 0 && i < RowCount; i++)
            {
                Rectangle oRect = View.GetRowDisplayRectangle(i, true);
                if (oRect.Height == 0) break;
                if (y >= oRect.Top && y < oRect.Bottom) return i;
            }
            return -1;
        }

        public bool CellContaining(int x, int y, out int rowAt, out int colAt)
        {
            DataGridView.HitTestInfo oHit = View.HitTest(x, y);
            rowAt = oHit.RowIndex;
            colAt = oHit.ColumnIndex;
            return oHit.Type == DataGridViewHitTestType.Cell;
        }

        public void ScrollGrid(int cols, int rows)
        {
            FirstRow = FirstRow + rows;
            if (cols != 0 && View.Columns.Count > 0)
                View.FirstDisplayedScrollingColumnIndex = Math.Max(0, Math.Min(View.FirstDisplayedScrollingColumnIndex + cols, View.Columns.Count - 1));
        }

        /// <summary>This grid shows no group rows, so there is none to expand or collapse.</summary>
        public void ExpandGroupRow(int row) { }
        public void CollapseGroupRow(int row) { }
    }

    public class VScrollInfo
    {
        private readonly C1TrueDBGrid moGrid;
        internal VScrollInfo(C1TrueDBGrid oGrid) { moGrid = oGrid; }
        public bool Visible => moGrid.View.Controls.OfType<VScrollBar>().Any(o => o.Visible);
    }

    public class SplitCollection : IEnumerable
    {
        private readonly Split moSplit;
        internal SplitCollection(C1TrueDBGrid oGrid) { moSplit = new Split(oGrid); }
        public int Count => 1;
        public Split this[int index]
        {
            get
            {
                if (index != 0) throw new ArgumentOutOfRangeException(nameof(index));
                return moSplit;
            }
        }
        public IEnumerator GetEnumerator() { yield return moSplit; }
    }

    /// <summary>The grid's one split: all its columns, with the width the split is given.</summary>
    public class Split
    {
        private readonly C1TrueDBGrid moGrid;
        internal Split(C1TrueDBGrid oGrid)
        {
            moGrid = oGrid;
            DisplayColumns = new C1DisplayColumnCollection(oGrid);
            Rows = new ViewRowCollection(oGrid);
        }
        public string Name { get; set; } = "Split0";
        public int SplitSize { get; set; }
        public C1DisplayColumnCollection DisplayColumns { get; }
        public ViewRowCollection Rows { get; }
        public GridStyle Style => new GridStyle(moGrid.View.DefaultCellStyle);
        /// <summary>The look of selected rows.</summary>
        public GridStyle SelectedStyle => new GridStyle(new DataGridViewCellStyle { BackColor = moGrid.View.DefaultCellStyle.SelectionBackColor, ForeColor = moGrid.View.DefaultCellStyle.SelectionForeColor, Font = moGrid.View.DefaultCellStyle.Font ?? moGrid.Font });
    }

    public class PreviewInfo
    {
        public Point Location { get; set; }
        public Size Size { get; set; }
        public double ZoomFactor { get; set; } = 100;
    }

    public class PrintInfo
    {
        public System.Drawing.Printing.PageSettings PageSettings { get; set; }
    }

    /// <summary>The lines between the rows.</summary>
    public class GridLines
    {
        private readonly DataGridView moView;
        internal GridLines(DataGridView oView) { moView = oView; }
        public Color Color { get { return moView.GridColor; } set { moView.GridColor = value; } }
        public LineStyleEnum Style
        {
            get { return moView.CellBorderStyle == DataGridViewCellBorderStyle.None ? LineStyleEnum.None : LineStyleEnum.Single; }
            set { moView.CellBorderStyle = value == LineStyleEnum.None ? DataGridViewCellBorderStyle.None : DataGridViewCellBorderStyle.Single; }
        }
    }

    public class ViewRowCollection
    {
        private readonly C1TrueDBGrid moGrid;
        internal ViewRowCollection(C1TrueDBGrid oGrid) { moGrid = oGrid; }
        public int Count => moGrid.RowCount;
        public ViewRow this[int index] => new ViewRow();
    }

    public class ViewRow
    {
        public RowTypeEnum RowType => RowTypeEnum.DataRow;
    }

    public class C1DisplayColumnCollection : IEnumerable
    {
        private readonly C1TrueDBGrid moGrid;
        internal C1DisplayColumnCollection(C1TrueDBGrid oGrid) { moGrid = oGrid; }
        public int Count => moGrid.View.Columns.Count;
        public C1DisplayColumn this[int index] => new C1DisplayColumn(moGrid, moGrid.View.Columns[index]);
        /// <summary>A column by name; before the grid is bound, the column of that name to come.</summary>
        public C1DisplayColumn this[string name] => new C1DisplayColumn(moGrid, C1DataColumnCollection.Find(moGrid, name, false), name);
        public IEnumerator GetEnumerator()
        {
            foreach (DataGridViewColumn oColumn in moGrid.View.Columns)
                yield return new C1DisplayColumn(moGrid, oColumn);
        }
    }

    public class GridStyle
    {
        private readonly DataGridViewCellStyle moStyle;
        internal GridStyle(DataGridViewCellStyle oStyle) { moStyle = oStyle; }
        public Color BackColor { get { return moStyle.BackColor; } set { moStyle.BackColor = value; } }
        public Color ForeColor { get { return moStyle.ForeColor; } set { moStyle.ForeColor = value; } }
        public Font Font { get { return moStyle.Font ?? Control.DefaultFont; } set { moStyle.Font = value; } }
    }

    public class C1DisplayColumn
    {
        private readonly C1TrueDBGrid moGrid;
        private readonly DataGridViewColumn moColumn;
        private readonly string msName;
        internal C1DisplayColumn(C1TrueDBGrid oGrid, DataGridViewColumn oColumn) { moGrid = oGrid; moColumn = oColumn; }
        /// <summary>A column by name; a setting made before the grid is bound applies to the column of that name once it is.</summary>
        internal C1DisplayColumn(C1TrueDBGrid oGrid, DataGridViewColumn oColumn, string sName) { moGrid = oGrid; moColumn = oColumn; msName = sName; }
        private string Key => moColumn == null ? msName : (string.IsNullOrEmpty(moColumn.DataPropertyName) ? moColumn.HeaderText : moColumn.DataPropertyName);
        public string Name => moColumn.HeaderText;
        public int Width { get { return moColumn.Width; } set { moColumn.Width = Math.Max(value, moColumn.MinimumWidth); } }
        public bool Locked { get { return moColumn == null ? moGrid.ColumnLocks.TryGetValue(msName, out bool b) && b : moColumn.ReadOnly; } set { moGrid.ColumnLocks[Key] = value; if (moColumn != null) moColumn.ReadOnly = value; } }
        public bool Visible { get { return moColumn == null ? !moGrid.ColumnShown.TryGetValue(msName, out bool b) || b : moColumn.Visible; } set { moGrid.ColumnShown[Key] = value; if (moColumn != null) moColumn.Visible = value; } }
        public GridStyle Style => new GridStyle(moColumn.DefaultCellStyle);
        public GridStyle HeadingStyle => new GridStyle(moColumn.HeaderCell.Style);
        public C1DataColumn DataColumn => new C1DataColumn(moGrid, moColumn);
        /// <summary>True when the grid's OwnerDrawCell handlers draw this column's cells.</summary>
        public bool OwnerDraw
        {
            get { return moColumn == null ? moGrid.OwnerDrawColumns.Contains(msName) : moGrid.IsOwnerDraw(moColumn); }
            set { if (value) moGrid.OwnerDrawColumns.Add(Key); else moGrid.OwnerDrawColumns.Remove(Key); }
        }
    }

    public class C1DataColumnCollection
    {
        private readonly C1TrueDBGrid moGrid;
        internal C1DataColumnCollection(C1TrueDBGrid oGrid) { moGrid = oGrid; }
        public int Count => moGrid.View.Columns.Count;
        public C1DataColumn this[int index] => new C1DataColumn(moGrid, moGrid.View.Columns[index]);
        public C1DataColumn this[string name] => new C1DataColumn(moGrid, Find(moGrid, name));
        /// <summary>The columns of the designer's layout (PropBag) are not made here, so removing one of those does nothing.</summary>
        public void RemoveAt(int index) { if (index < moGrid.View.Columns.Count) moGrid.View.Columns.RemoveAt(index); }

        /// <summary>A column by its data field or caption, ignoring case.</summary>
        internal static DataGridViewColumn Find(C1TrueDBGrid oGrid, string sName)
        {
            return Find(oGrid, sName, true);
        }

        internal static DataGridViewColumn Find(C1TrueDBGrid oGrid, string sName, bool bMustExist)
        {
            foreach (DataGridViewColumn oColumn in oGrid.View.Columns)
                if (string.Equals(oColumn.DataPropertyName, sName, StringComparison.OrdinalIgnoreCase) || string.Equals(oColumn.HeaderText, sName, StringComparison.OrdinalIgnoreCase) || string.Equals(oColumn.Name, sName, StringComparison.OrdinalIgnoreCase))
                    return oColumn;
            if (!bMustExist && oGrid.View.DataSource == null) return null;
            throw new ArgumentException("No column named " + sName);
        }
    }

    public class C1DataColumn
    {
        private readonly C1TrueDBGrid moGrid;
        private readonly DataGridViewColumn moColumn;
        internal C1DataColumn(C1TrueDBGrid oGrid, DataGridViewColumn oColumn) { moGrid = oGrid; moColumn = oColumn; }
        public string Caption => moColumn.HeaderText;
        public string DataField => moColumn.DataPropertyName;
        public object CellValue(int row) => moGrid.View.Rows[row].Cells[moColumn.Index].Value;
        /// <summary>The text a row's cell shows.</summary>
        public string CellText(int row) => Convert.ToString(moGrid.View.Rows[row].Cells[moColumn.Index].FormattedValue);

        /// <summary>The cell of the current row (the one being edited).</summary>
        public object Value
        {
            get
            {
                int nRow = moGrid.Row;
                if (nRow < 0) return null;
                DataGridViewCell oCell = moGrid.View.Rows[nRow].Cells[moColumn.Index];
                return oCell.IsInEditMode ? oCell.EditedFormattedValue : oCell.Value;
            }
            set
            {
                int nRow = moGrid.Row;
                if (nRow < 0) return;
                DataGridViewCell oCell = moGrid.View.Rows[nRow].Cells[moColumn.Index];
                // During an edit (BeforeColUpdate) the value replaces the one being typed, which
                // the grid then commits.
                if (moGrid.InColUpdate)
                {
                    moGrid.PendingValue = value;
                    moGrid.HasPendingValue = true;
                }
                else
                {
                    if (oCell.IsInEditMode) moGrid.View.CancelEdit();
                    oCell.Value = value;
                }
            }
        }

        public ValueItems ValueItems => new ValueItems(moColumn);

        public SortDirEnum SortDirection
        {
            get
            {
                if (moGrid.View.SortedColumn != moColumn) return SortDirEnum.None;
                return moGrid.View.SortOrder == SortOrder.Descending ? SortDirEnum.Descending : SortDirEnum.Ascending;
            }
            set
            {
                // The sort glyph only: the data itself is sorted by the caller's DataView.
                moColumn.HeaderCell.SortGlyphDirection = value == SortDirEnum.Descending ? SortOrder.Descending : value == SortDirEnum.Ascending ? SortOrder.Ascending : SortOrder.None;
            }
        }
    }

    /// <summary>How a column's values show; a Boolean column shows check boxes by itself.</summary>
    public class ValueItems
    {
        private readonly DataGridViewColumn moColumn;
        internal ValueItems(DataGridViewColumn oColumn) { moColumn = oColumn; }
        public PresentationEnum Presentation
        {
            get { return moColumn is DataGridViewCheckBoxColumn ? PresentationEnum.CheckBox : PresentationEnum.Normal; }
            set { }
        }
    }

    /// <summary>The selected rows, by row index.</summary>
    public class SelectedRowCollection
    {
        private readonly C1TrueDBGrid moGrid;
        private readonly List<int> manRows = new List<int>();
        internal SelectedRowCollection(C1TrueDBGrid oGrid) { moGrid = oGrid; }

        public int Count => manRows.Count;
        public int this[int index] => manRows[index];
        public int IndexOf(int row) => manRows.IndexOf(row);

        public int Add(int row)
        {
            manRows.Add(row);
            Show(row, true);
            return manRows.Count - 1;
        }

        public void RemoveAt(int index)
        {
            int nRow = manRows[index];
            manRows.RemoveAt(index);
            Show(nRow, false);
        }

        public void Clear()
        {
            foreach (int nRow in manRows.ToArray()) Show(nRow, false);
            manRows.Clear();
        }

        private void Show(int row, bool bSelected)
        {
            if (row >= 0 && row < moGrid.RowCount) moGrid.View.Rows[row].Selected = bSelected;
        }
    }

    /// <summary>The column the rows were sorted or filtered by.</summary>
    public class FilterEventArgs : EventArgs
    {
        public FilterEventArgs(string sCondition) { Condition = sCondition; }
        public string Condition { get; }
    }

    public class BeforeColUpdateEventArgs : EventArgs
    {
        public BeforeColUpdateEventArgs(C1DisplayColumn oColumn) { Column = oColumn; }
        public BeforeColUpdateEventArgs(C1DisplayColumn oColumn, int nColIndex, object oOldValue) { Column = oColumn; ColIndex = nColIndex; OldValue = oOldValue; }
        public C1DisplayColumn Column { get; }
        public int ColIndex { get; }
        /// <summary>The cell's value before the edit.</summary>
        public object OldValue { get; }
        public bool Cancel { get; set; }
    }

    public delegate void OwnerDrawCellEventHandler(object sender, OwnerDrawCellEventArgs e);

    public class OwnerDrawCellEventArgs : EventArgs
    {
        internal OwnerDrawCellEventArgs(Graphics oGraphics, Rectangle oCellRect, GridStyle oStyle, string sText, int nRow, int nCol)
        {
            Graphics = oGraphics; CellRect = oCellRect; Style = oStyle; Text = sText; Row = nRow; Col = nCol;
        }
        public Graphics Graphics { get; }
        public Rectangle CellRect { get; }
        public GridStyle Style { get; }
        public string Text { get; }
        public int Row { get; }
        public int Col { get; }
        /// <summary>The grid has one split.</summary>
        public int Split => 0;
        /// <summary>The column of the cell.</summary>
        public C1DisplayColumn Column { get; internal set; }
        public bool Handled { get; set; }
    }
}
