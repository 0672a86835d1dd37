// Stand-in for Xceed Grid's rows and cells (Row, CellRow, DataRow, InsertionRow, ColumnManagerRow,
// Cell; Xceed Grid for WinForms, not served by any registry): the called members only. A data row
// reads and writes its DataGridView row; an insertion row keeps what is typed into it until
// EndEdit adds it to the grid as a new data row.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public abstract class Row : ISupportInitialize
    {
        public GridControl GridControl { get; internal set; }
        /// <summary>
        /// Height is only kept and never reaches the view row, while the real grid draws the row at
        /// this height.
        /// </summary>
        public int Height { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }

    /// <summary>Shows the column titles.</summary>
    public class ColumnManagerRow : Row
    {
    }

    public abstract class CellRow : Row
    {
        protected CellRow()
        {
            Cells = new CellList(this);
        }

        public CellList Cells { get; private set; }

        /// <summary>
        /// BeginEdit and EndEdit do nothing on a data row here, so a value set through a cell
        /// reaches the view at once; in the real grid, EndEdit is what commits a row's changes.
        /// </summary>
        public virtual void BeginEdit()
        {
        }

        public virtual void EndEdit()
        {
        }

        internal abstract object GetValue(Column column);
        internal abstract void SetValue(Column column, object value);
        internal virtual bool IsReadOnly(Column column) { return false; }
        internal virtual void SetReadOnly(Column column, bool value) { }
    }

    public class DataRow : CellRow
    {
        /// <summary>A template row: the grid copies its handlers to every data row it makes.</summary>
        public DataRow()
        {
        }

        internal DataRow(GridControl grid, DataGridViewRow viewRow, DataRow template)
        {
            GridControl = grid;
            ViewRow = viewRow;
            if (template != null) CellValueChanged = template.CellValueChanged;
        }

        internal DataGridViewRow ViewRow { get; private set; }

        /// <summary>Raised with the cell as sender when a cell's value changes.</summary>
        public event EventHandler CellValueChanged;

        public int Index
        {
            get { return ViewRow == null ? -1 : ViewRow.Index; }
        }

        public bool ReadOnly
        {
            get { return ViewRow != null && ViewRow.ReadOnly; }
            set { if (ViewRow != null) ViewRow.ReadOnly = value; }
        }

        internal void OnCellValueChanged(Cell cell)
        {
            if (CellValueChanged != null) CellValueChanged(cell, EventArgs.Empty);
        }

        internal override object GetValue(Column column)
        {
            object value = ViewRow.Cells[column.Index].Value;
            return value is DBNull ? null : value;
        }

        internal override void SetValue(Column column, object value)
        {
            // A cell the view is editing would later write its editor's older text back.
            DataGridViewCell cell = ViewRow.Cells[column.Index];
            if (ViewRow.DataGridView != null && ViewRow.DataGridView.IsCurrentCellInEditMode && ViewRow.DataGridView.CurrentCell == cell)
                ViewRow.DataGridView.EndEdit();
            cell.Value = value;
        }

        internal override bool IsReadOnly(Column column)
        {
            return ViewRow.Cells[column.Index].ReadOnly;
        }

        internal override void SetReadOnly(Column column, bool value)
        {
            ViewRow.Cells[column.Index].ReadOnly = value;
        }
    }

    /// <summary>The row where the user types a new row; EndEdit adds it to the grid.</summary>
    public class InsertionRow : CellRow
    {
        private readonly Dictionary<Column, object> values = new Dictionary<Column, object>();

        internal override object GetValue(Column column)
        {
            object value;
            return values.TryGetValue(column, out value) ? value : null;
        }

        internal override void SetValue(Column column, object value)
        {
            values[column] = value;
        }

        public override void EndEdit()
        {
            if (GridControl == null) throw new InvalidOperationException("The insertion row is not in a grid.");
            GridControl.CommitInsertion(this);
        }

        internal List<KeyValuePair<Column, object>> TakeValues()
        {
            List<KeyValuePair<Column, object>> taken = new List<KeyValuePair<Column, object>>(values);
            values.Clear();
            return taken;
        }
    }

    public class CellList : IEnumerable<Cell>
    {
        private readonly CellRow row;

        internal CellList(CellRow row)
        {
            this.row = row;
        }

        private ColumnList Columns
        {
            get
            {
                if (row.GridControl == null) throw new InvalidOperationException("The row is not in a grid.");
                return row.GridControl.Columns;
            }
        }

        public int Count
        {
            get { return Columns.Count; }
        }

        public Cell this[int index]
        {
            get { return new Cell(row, Columns[index]); }
        }

        public Cell this[string fieldName]
        {
            get
            {
                Column column = Columns[fieldName];
                if (column == null) throw new ArgumentException("No column " + fieldName, "fieldName");
                return new Cell(row, column);
            }
        }

        public IEnumerator<Cell> GetEnumerator()
        {
            for (int i = 0; i < Count; i++) yield return this[i];
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    public class Cell
    {
        internal Cell(CellRow parentRow, Column parentColumn)
        {
            ParentRow = parentRow;
            ParentColumn = parentColumn;
        }

        public CellRow ParentRow { get; private set; }
        public Column ParentColumn { get; private set; }

        public object Value
        {
            get { return ParentRow.GetValue(ParentColumn); }
            set { ParentRow.SetValue(ParentColumn, value); }
        }

        public bool ReadOnly
        {
            get { return ParentRow.IsReadOnly(ParentColumn); }
            set { ParentRow.SetReadOnly(ParentColumn, value); }
        }
    }
}
