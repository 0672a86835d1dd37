// Stand-in for Xceed.Grid.GridControl (Xceed Grid for WinForms, not served by any registry): the
// called members only, over a WinForms DataGridView that it fills. Its columns are the view's
// columns; each data row is a view row (the DataRow in the row's Tag); an insertion row in the
// footer is the view's new-row line; the selected rows are the view's rows with a selected cell.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public enum GridScrollBars { None, Horizontal, Vertical, Both }
    public enum UIVirtualizationMode { None, Disabled }

    /// <summary>The grid's licence key, which the real grid checks; this one only keeps it.</summary>
    public static class Licenser
    {
        public static string LicenseKey { get; set; }
    }

    public delegate void InitializingNewDataRowEventHandler(object sender, InitializingNewDataRowEventArgs e);

    public class InitializingNewDataRowEventArgs : EventArgs
    {
        public InitializingNewDataRowEventArgs(DataRow dataRow)
        {
            DataRow = dataRow;
        }

        public DataRow DataRow { get; private set; }
    }

    public class FixedColumnSplitter
    {
        /// <summary>
        /// Visible is only kept and shows or hides nothing on the view, while the real grid shows
        /// or hides its fixed-column splitter by it.
        /// </summary>
        public bool Visible { get; set; }
    }

    public class GridControl : Control, ISupportInitialize
    {
        internal readonly DataGridView View = new DataGridView();
        private SelectionMode selectionMode = SelectionMode.One;
        private bool singleClickEdit;

        public GridControl()
        {
            View.Dock = DockStyle.Fill;
            View.AllowUserToAddRows = false;
            View.AllowUserToDeleteRows = false;
            View.ColumnHeadersVisible = false;
            View.RowHeadersWidth = 24;
            View.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            View.MultiSelect = false;
            View.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
            View.DataError += (s, e) => e.ThrowException = false;
            View.CellValueChanged += View_CellValueChanged;
            View.UserAddedRow += View_UserAddedRow;
            View.ColumnWidthChanged += (s, e) =>
            {
                Column column = Columns.ForView(e.Column);
                if (column != null) column.OnWidthChanged();
            };
            Controls.Add(View);
            Columns = new ColumnList(this);
            DataRows = new DataRowList(this);
            FixedHeaderRows = new RowList(this);
            FooterRows = new RowList(this);
            SelectedRows = new SelectedRowList(this);
            FixedColumnSplitter = new FixedColumnSplitter();
            SelectionVisualStyle = new VisualGridElementStyle();
        }

        public ColumnList Columns { get; private set; }
        public DataRowList DataRows { get; private set; }
        public RowList FixedHeaderRows { get; private set; }
        public RowList FooterRows { get; private set; }
        public SelectedRowList SelectedRows { get; private set; }
        public DataRow DataRowTemplate { get; set; }
        public FixedColumnSplitter FixedColumnSplitter { get; private set; }
        public bool OverrideUIStyle { get; set; }
        public UIVirtualizationMode UIVirtualizationMode { get; set; }
        /// <summary>
        /// SelectionVisualStyle is only kept and never applied to the view, so selected rows get
        /// their colours from SelectionBackColor, SelectionForeColor or the style sheet alone; the
        /// real grid draws selected rows with this style.
        /// </summary>
        public VisualGridElementStyle SelectionVisualStyle { get; private set; }

        public event InitializingNewDataRowEventHandler InitializingNewDataRow;

        public GridScrollBars ScrollBars
        {
            get { return (GridScrollBars)View.ScrollBars; }
            set { View.ScrollBars = (System.Windows.Forms.ScrollBars)value; }
        }

        public SelectionMode SelectionMode
        {
            get { return selectionMode; }
            set
            {
                selectionMode = value;
                View.MultiSelect = value == SelectionMode.MultiSimple || value == SelectionMode.MultiExtended;
            }
        }

        /// <summary>A click on a cell starts editing it.</summary>
        public bool SingleClickEdit
        {
            get { return singleClickEdit; }
            set
            {
                singleClickEdit = value;
                View.EditMode = value ? DataGridViewEditMode.EditOnEnter : DataGridViewEditMode.EditOnKeystrokeOrF2;
            }
        }

        public Color SelectionBackColor
        {
            get { return View.DefaultCellStyle.SelectionBackColor; }
            set { View.DefaultCellStyle.SelectionBackColor = value; }
        }

        public Color SelectionForeColor
        {
            get { return View.DefaultCellStyle.SelectionForeColor; }
            set { View.DefaultCellStyle.SelectionForeColor = value; }
        }

        /// <summary>
        /// BeginInit and EndInit do nothing here, so each setting made between them reaches the
        /// view at once; the real grid holds back its updates until EndInit.
        /// </summary>
        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }

        /// <summary>Applies the style sheet's colours and fonts to the grid, its headers and rows.</summary>
        public void ApplyStyleSheet(StyleSheet styleSheet)
        {
            GridStyle g = styleSheet.Grid;
            View.BorderStyle = g.BorderStyle;
            if (!g.BackColor.IsEmpty) View.BackgroundColor = g.BackColor;
            if (!g.GridLineColor.IsEmpty) View.GridColor = g.GridLineColor;
            Apply(View.DefaultCellStyle, g.BackColor, g.ForeColor, g.Font);
            if (!g.SelectionBackColor.IsEmpty) View.DefaultCellStyle.SelectionBackColor = g.SelectionBackColor;
            if (!g.SelectionForeColor.IsEmpty) View.DefaultCellStyle.SelectionForeColor = g.SelectionForeColor;
            View.EnableHeadersVisualStyles = false;
            VisualGridElementStyle h = styleSheet.ColumnManagerRow;
            Apply(View.ColumnHeadersDefaultCellStyle, h.BackColor, h.ForeColor, h.Font);
            VisualGridElementStyle r = styleSheet.RowSelectorPane;
            Apply(View.RowHeadersDefaultCellStyle, r.BackColor, r.ForeColor, r.Font);
            if (styleSheet.DataRows.Count > 0)
                Apply(View.RowsDefaultCellStyle, styleSheet.DataRows[0].BackColor, styleSheet.DataRows[0].ForeColor, styleSheet.DataRows[0].Font);
            if (styleSheet.DataRows.Count > 1)
                Apply(View.AlternatingRowsDefaultCellStyle, styleSheet.DataRows[1].BackColor, styleSheet.DataRows[1].ForeColor, styleSheet.DataRows[1].Font);
        }

        private static void Apply(DataGridViewCellStyle style, Color back, Color fore, Font font)
        {
            if (!back.IsEmpty) style.BackColor = back;
            if (!fore.IsEmpty) style.ForeColor = fore;
            if (font != null) style.Font = font;
        }

        /// <summary>The DataRow of a view row, made (with the template's handlers) on first use.</summary>
        internal DataRow RowFor(DataGridViewRow viewRow)
        {
            DataRow row = viewRow.Tag as DataRow;
            if (row == null)
            {
                row = new DataRow(this, viewRow, DataRowTemplate);
                viewRow.Tag = row;
            }
            return row;
        }

        internal DataRow AddRow()
        {
            int index = View.Rows.Add();
            return RowFor(View.Rows[index]);
        }

        internal void OnInitializingNewDataRow(DataRow row)
        {
            if (InitializingNewDataRow != null) InitializingNewDataRow(this, new InitializingNewDataRowEventArgs(row));
        }

        /// <summary>Adds the insertion row's values as a new data row.</summary>
        internal void CommitInsertion(InsertionRow insertion)
        {
            DataRow row = AddRow();
            OnInitializingNewDataRow(row);
            foreach (KeyValuePair<Column, object> value in insertion.TakeValues())
                if (value.Key.Index >= 0) row.Cells[value.Key.Index].Value = value.Value;
        }

        internal void RowsChanged()
        {
            bool header = false, insertion = false;
            foreach (Row row in FixedHeaderRows) header |= row is ColumnManagerRow;
            foreach (Row row in FooterRows) insertion |= row is InsertionRow;
            foreach (Row row in FixedHeaderRows) insertion |= row is InsertionRow;
            View.ColumnHeadersVisible = header;
            View.AllowUserToAddRows = insertion;
        }

        private void View_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex < 0 || e.ColumnIndex < 0 || View.Rows[e.RowIndex].IsNewRow) return;
            DataRow row = RowFor(View.Rows[e.RowIndex]);
            row.OnCellValueChanged(row.Cells[e.ColumnIndex]);
        }

        /// <summary>The user began a row in the new-row line: it becomes a data row, and the values
        /// typed while it was the new-row line are reported as its changes.</summary>
        private void View_UserAddedRow(object sender, DataGridViewRowEventArgs e)
        {
            int index = e.Row.Index - 1;
            if (index < 0) return;
            DataRow row = RowFor(View.Rows[index]);
            OnInitializingNewDataRow(row);
            foreach (Cell cell in row.Cells)
                if (cell.Value != null) row.OnCellValueChanged(cell);
        }
    }

    public class ColumnList : Collection<Column>
    {
        private readonly GridControl grid;

        internal ColumnList(GridControl grid)
        {
            this.grid = grid;
        }

        public Column this[string fieldName]
        {
            get
            {
                foreach (Column c in this)
                    if (string.Equals(c.FieldName, fieldName, StringComparison.OrdinalIgnoreCase)) return c;
                return null;
            }
        }

        internal Column ForView(DataGridViewColumn viewColumn)
        {
            foreach (Column c in this)
                if (c.ViewColumn == viewColumn) return c;
            return null;
        }

        protected override void InsertItem(int index, Column item)
        {
            base.InsertItem(index, item);
            item.Attach(grid);
            grid.View.Columns.Insert(index, item.ViewColumn);
        }

        protected override void RemoveItem(int index)
        {
            Column c = this[index];
            grid.View.Columns.Remove(c.ViewColumn);
            c.Detach();
            base.RemoveItem(index);
        }

        protected override void ClearItems()
        {
            grid.View.Rows.Clear();
            grid.View.Columns.Clear();
            foreach (Column c in this) c.Detach();
            base.ClearItems();
        }

        protected override void SetItem(int index, Column item)
        {
            RemoveItem(index);
            InsertItem(index, item);
        }
    }

    /// <summary>The grid's data rows: its view's rows but the new-row line.</summary>
    public class DataRowList : IEnumerable<DataRow>
    {
        private readonly GridControl grid;

        internal DataRowList(GridControl grid)
        {
            this.grid = grid;
        }

        public int Count
        {
            get
            {
                int count = grid.View.Rows.Count;
                return count > 0 && grid.View.Rows[count - 1].IsNewRow ? count - 1 : count;
            }
        }

        public DataRow this[int index]
        {
            get
            {
                if (index < 0 || index >= Count) throw new ArgumentOutOfRangeException("index");
                return grid.RowFor(grid.View.Rows[index]);
            }
        }

        /// <summary>Adds an empty data row at the end and returns it.</summary>
        public DataRow AddNew()
        {
            return grid.AddRow();
        }

        public void Clear()
        {
            grid.View.Rows.Clear();
        }

        public IEnumerator<DataRow> GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>Header or footer rows; a ColumnManagerRow shows the column titles, an InsertionRow
    /// lets the user add rows.</summary>
    public class RowList : Collection<Row>
    {
        private readonly GridControl grid;

        internal RowList(GridControl grid)
        {
            this.grid = grid;
        }

        protected override void InsertItem(int index, Row item)
        {
            base.InsertItem(index, item);
            item.GridControl = grid;
            grid.RowsChanged();
        }

        protected override void RemoveItem(int index)
        {
            base.RemoveItem(index);
            grid.RowsChanged();
        }

        protected override void ClearItems()
        {
            base.ClearItems();
            grid.RowsChanged();
        }
    }

    /// <summary>The data rows with a selected cell, in grid order.</summary>
    public class SelectedRowList : IEnumerable<DataRow>
    {
        private readonly GridControl grid;

        internal SelectedRowList(GridControl grid)
        {
            this.grid = grid;
        }

        private List<DataRow> Rows()
        {
            List<DataRow> rows = new List<DataRow>();
            foreach (DataRow row in grid.DataRows)
            {
                bool selected = row.ViewRow.Selected;
                foreach (DataGridViewCell cell in row.ViewRow.Cells) selected |= cell.Selected;
                if (selected) rows.Add(row);
            }
            return rows;
        }

        public int Count
        {
            get { return Rows().Count; }
        }

        public DataRow this[int index]
        {
            get { return Rows()[index]; }
        }

        /// <summary>Selects the row, as a click (with Ctrl for a further row) does.</summary>
        public void Add(DataRow row)
        {
            row.ViewRow.Selected = true;
        }

        public void Clear()
        {
            grid.View.ClearSelection();
        }

        public IEnumerator<DataRow> GetEnumerator()
        {
            return Rows().GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }
}
