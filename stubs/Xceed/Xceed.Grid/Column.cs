// Stand-in for Xceed.Grid.Column (Xceed Grid for WinForms, not served by any registry): the called
// members only. A column is a DataGridView column of its grid; a ComboBoxEditor makes it a
// drop-down column offering the combo's items.
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Xceed.Grid.Editors;

namespace Xceed.Grid
{
    public class Column
    {
        private GridControl grid;
        private string title;
        private int width = 100;
        private bool visible = true;
        private bool readOnly;
        private int visibleIndex = -1;
        private CellEditorManager cellEditorManager;

        public Column(string fieldName, Type dataType)
        {
            FieldName = fieldName;
            DataType = dataType;
        }

        public string FieldName { get; private set; }
        public Type DataType { get; private set; }
        internal DataGridViewColumn ViewColumn { get; private set; }

        public event EventHandler WidthChanged;

        /// <summary>The column's place in its grid's Columns, or -1.</summary>
        public int Index
        {
            get { return grid == null ? -1 : grid.Columns.IndexOf(this); }
        }

        public string Title
        {
            get { return title ?? FieldName; }
            set { title = value; if (ViewColumn != null) ViewColumn.HeaderText = Title; }
        }

        public int Width
        {
            get { return ViewColumn != null ? ViewColumn.Width : width; }
            set { width = Math.Max(value, 2); if (ViewColumn != null) ViewColumn.Width = width; }
        }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; if (ViewColumn != null) ViewColumn.Visible = value; }
        }

        public bool ReadOnly
        {
            get { return readOnly; }
            set { readOnly = value; if (ViewColumn != null) ViewColumn.ReadOnly = value; }
        }

        /// <summary>The column's place among the shown columns.</summary>
        public int VisibleIndex
        {
            get { return ViewColumn != null ? ViewColumn.DisplayIndex : visibleIndex; }
            set
            {
                visibleIndex = value;
                if (ViewColumn != null && ViewColumn.DataGridView != null)
                    ViewColumn.DisplayIndex = Math.Min(Math.Max(value, 0), ViewColumn.DataGridView.Columns.Count - 1);
            }
        }

        public CellEditorManager CellEditorManager
        {
            get { return cellEditorManager; }
            set
            {
                cellEditorManager = value;
                if (grid != null) Rebuild();
            }
        }

        internal void Attach(GridControl grid)
        {
            this.grid = grid;
            ViewColumn = MakeViewColumn();
        }

        internal void Detach()
        {
            grid = null;
            ViewColumn = null;
        }

        internal void OnWidthChanged()
        {
            width = ViewColumn.Width;
            if (WidthChanged != null) WidthChanged(this, EventArgs.Empty);
        }

        private DataGridViewColumn MakeViewColumn()
        {
            DataGridViewColumn c;
            ComboBoxEditor combo = cellEditorManager as ComboBoxEditor;
            if (combo != null)
            {
                DataGridViewComboBoxColumn cc = new DataGridViewComboBoxColumn();
                foreach (object value in combo.TemplateControl.Items.FirstValues()) cc.Items.Add(value);
                cc.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton;
                c = cc;
            }
            else
                c = new DataGridViewTextBoxColumn();
            c.Name = FieldName;
            c.HeaderText = Title;
            c.ValueType = DataType;
            c.Width = width;
            c.Visible = visible;
            c.ReadOnly = readOnly;
            c.SortMode = DataGridViewColumnSortMode.NotSortable;
            return c;
        }

        /// <summary>Puts a new view column in place of the old one, keeping the cells' values.</summary>
        private void Rebuild()
        {
            DataGridView view = grid.View;
            DataGridViewColumn old = ViewColumn;
            ViewColumn = MakeViewColumn();
            // The new column goes in before the old one leaves: a grid left with no column loses its rows.
            view.Columns.Insert(old.Index, ViewColumn);
            foreach (DataGridViewRow row in view.Rows)
                if (!row.IsNewRow) row.Cells[ViewColumn.Index].Value = row.Cells[old.Index].Value;
            view.Columns.Remove(old);
            old.Dispose();
        }
    }
}

namespace Xceed.Grid.Editors
{
    public class CellEditorManager
    {
    }

    /// <summary>Edits a cell with a drop-down of the combo's items.</summary>
    public class ComboBoxEditor : CellEditorManager
    {
        public ComboBoxEditor(Xceed.Editors.WinComboBox templateControl)
        {
            TemplateControl = templateControl;
        }

        public Xceed.Editors.WinComboBox TemplateControl { get; private set; }
    }
}
