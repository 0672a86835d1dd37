// Stand-in for Xceed Grid's StyleSheet and VisualGridElementStyle (Xceed Grid for WinForms, not
// served by any registry): the called members only; GridControl.ApplyStyleSheet puts the grid,
// column-title, row-selector and data-row styles on its DataGridView.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Grid
{
    public class VisualGridElementStyle
    {
        public Color BackColor { get; set; }
        public Color ForeColor { get; set; }
        public Font Font { get; set; }
    }

    public class GridStyle : VisualGridElementStyle
    {
        public BorderStyle BorderStyle { get; set; }
        public Color SelectionBackColor { get; set; }
        public Color SelectionForeColor { get; set; }
        public Color InactiveSelectionBackColor { get; set; }
        public Color InactiveSelectionForeColor { get; set; }
        public Color GridLineColor { get; set; }
    }

    public class GroupByRowStyle : VisualGridElementStyle
    {
        public Color CellBackColor { get; set; }
        public Color CellForeColor { get; set; }
        public Font CellFont { get; set; }
    }

    /// <summary>
    /// The header, footer and group styles, and the inactive selection colours, are only kept:
    /// ApplyStyleSheet reads none of them, while the real grid applies them.
    /// </summary>
    public class StyleSheet
    {
        public StyleSheet()
        {
            Grid = new GridStyle { BorderStyle = BorderStyle.FixedSingle };
            FixedFooter = new VisualGridElementStyle();
            FixedHeader = new VisualGridElementStyle();
            GridFooter = new VisualGridElementStyle();
            GridHeader = new VisualGridElementStyle();
            ColumnManagerRow = new VisualGridElementStyle();
            RowSelectorPane = new VisualGridElementStyle();
            GroupByRow = new GroupByRowStyle();
            GroupMargin = new VisualGridElementStyle();
            GroupManagerRow = new VisualGridElementStyle();
            DataRows = new List<VisualGridElementStyle>();
        }

        public GridStyle Grid { get; private set; }
        public VisualGridElementStyle FixedFooter { get; private set; }
        public VisualGridElementStyle FixedHeader { get; private set; }
        public VisualGridElementStyle GridFooter { get; private set; }
        public VisualGridElementStyle GridHeader { get; private set; }
        public VisualGridElementStyle ColumnManagerRow { get; private set; }
        public VisualGridElementStyle RowSelectorPane { get; private set; }
        public GroupByRowStyle GroupByRow { get; private set; }
        public VisualGridElementStyle GroupMargin { get; private set; }
        public VisualGridElementStyle GroupManagerRow { get; private set; }
        public List<VisualGridElementStyle> DataRows { get; private set; }
    }
}
