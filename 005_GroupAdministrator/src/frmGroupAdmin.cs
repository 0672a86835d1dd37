/*
 * Maintains names, groups, name-to-group links and wildcard rules for four entities (Feature,
 * Server, User and Host) in one shared grid. Each ribbon button calls ShowView with an entity and
 * one of five views. ShowView fetches that view's list through objGroupAdminData, builds one
 * column per ViewFields entry plus hidden copies of the KeyFields, and fills the rows. Cell
 * changes made outside loading are collected in editedRows. Save sends those rows, Delete the
 * selected ones, the wildcard button every rule match, and the options-file button the GROUP and
 * HOST_GROUP lines. Each batch runs through RunInTransaction and is followed by a reload of the
 * same view, and the hidden columns give the save and delete calls each row's values as loaded.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Drawing;
using System.IO;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Xceed.Grid;
using Xceed.Grid.Editors;

namespace Group_Administrator
{
    public partial class frmGroupAdmin : Office2007Form
    {
        /// <summary>
        /// Components owned by the form, released in Dispose.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DevComponents.DotNetBar.ButtonItem buttonItem1;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem4;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem3;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem2;
        private DevComponents.DotNetBar.RibbonTabItem ribbonTabItem1;
        private DevComponents.DotNetBar.QatCustomizeItem qatCustomizeItem1;
        private DevComponents.DotNetBar.ButtonItem buttonItem2;
        private DevComponents.DotNetBar.RibbonControl ribbonControl1;
        private DevComponents.DotNetBar.RibbonPanel ribPanelHost;
        private DevComponents.DotNetBar.RibbonBar ribBarHost;
        private DevComponents.DotNetBar.ButtonItem btnHost;
        private DevComponents.DotNetBar.ButtonItem btnHostGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer35;
        private DevComponents.DotNetBar.ButtonItem btnHostAndGroup;
        private DevComponents.DotNetBar.ButtonItem btnHostAndGroupFiltered;
        private DevComponents.DotNetBar.ButtonItem btnWildCardHost;
        private DevComponents.DotNetBar.ButtonItem btnHostReadFromOptionFile;
        private DevComponents.DotNetBar.RibbonPanel ribPanelUser;
        private DevComponents.DotNetBar.RibbonBar ribBarUser;
        private DevComponents.DotNetBar.ButtonItem btnUser;
        private DevComponents.DotNetBar.ButtonItem btnUserGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer34;
        private DevComponents.DotNetBar.ButtonItem btnUserAndGroup;
        private DevComponents.DotNetBar.ButtonItem btnUserAndGroupFiltered;
        private DevComponents.DotNetBar.ButtonItem btnWildCardUser;
        private DevComponents.DotNetBar.ButtonItem btnUserReadFromOptionFile;
        private DevComponents.DotNetBar.RibbonPanel ribPanelServer;
        private DevComponents.DotNetBar.RibbonBar ribBarServer;
        private DevComponents.DotNetBar.ButtonItem btnServer;
        private DevComponents.DotNetBar.ButtonItem btnServerGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer33;
        private DevComponents.DotNetBar.ButtonItem btnServerAndGroup;
        private DevComponents.DotNetBar.ButtonItem btnServerAndGroupFiltered;
        private DevComponents.DotNetBar.ButtonItem btnWildCardServer;
        private DevComponents.DotNetBar.RibbonPanel ribPanelFeature;
        private DevComponents.DotNetBar.RibbonBar ribBarFeature;
        private DevComponents.DotNetBar.ButtonItem btnFeature;
        private DevComponents.DotNetBar.ButtonItem btnFeatureGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer32;
        private DevComponents.DotNetBar.ButtonItem btnFeatureAndGroup;
        private DevComponents.DotNetBar.ButtonItem btnFeatureAndGroupFiltered;
        private DevComponents.DotNetBar.ButtonItem btnWildCardFeature;
        private DevComponents.DotNetBar.RibbonPanel ribPanelHostAndGroupList;
        private DevComponents.DotNetBar.RibbonBar ribBarHostRFOptionFile;
        private DevComponents.DotNetBar.ButtonItem btnHostListRFOptionFile;
        private DevComponents.DotNetBar.RibbonBar ribBarHostGroup;
        private DevComponents.DotNetBar.LabelX lblHGWidth;
        private DevComponents.Editors.IntegerInput IntInputHostGroup;
        private System.Windows.Forms.ListBox lBoxHostGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer26;
        private DevComponents.DotNetBar.ItemContainer itemContainer27;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem22;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem23;
        private DevComponents.DotNetBar.ItemContainer itemContainer28;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem24;
        private DevComponents.DotNetBar.RibbonBar ribBarHostName;
        private DevComponents.DotNetBar.LabelX lblHostWidth;
        private DevComponents.Editors.IntegerInput IntInputHostName;
        private System.Windows.Forms.ListBox lBoxHostName;
        private DevComponents.DotNetBar.ItemContainer itemContainer29;
        private DevComponents.DotNetBar.ItemContainer itemContainer30;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem25;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem26;
        private DevComponents.DotNetBar.ItemContainer itemContainer31;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem27;
        private DevComponents.DotNetBar.RibbonPanel ribPanelUserAndGroupList;
        private DevComponents.DotNetBar.RibbonBar ribBarUserRFOptionFile;
        private DevComponents.DotNetBar.ButtonItem btnUserListRFOptionFile;
        private DevComponents.DotNetBar.RibbonBar ribBarUserGroup;
        private DevComponents.DotNetBar.LabelX lblUGWidth;
        private DevComponents.Editors.IntegerInput IntInputUserGroup;
        private System.Windows.Forms.ListBox lBoxUserGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer20;
        private DevComponents.DotNetBar.ItemContainer itemContainer21;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem16;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem17;
        private DevComponents.DotNetBar.ItemContainer itemContainer22;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem18;
        private DevComponents.DotNetBar.RibbonBar ribBarUserName;
        private DevComponents.DotNetBar.LabelX lblUserWidth;
        private DevComponents.Editors.IntegerInput IntInputUserName;
        private System.Windows.Forms.ListBox lBoxUserName;
        private DevComponents.DotNetBar.ItemContainer itemContainer23;
        private DevComponents.DotNetBar.ItemContainer itemContainer24;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem19;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem20;
        private DevComponents.DotNetBar.ItemContainer itemContainer25;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem21;
        private DevComponents.DotNetBar.RibbonPanel ribPanelServerAndGroupList;
        private DevComponents.DotNetBar.RibbonBar ribBarServerGroup;
        private DevComponents.DotNetBar.LabelX lblSGWidth;
        private DevComponents.Editors.IntegerInput IntInputServerGroup;
        private System.Windows.Forms.ListBox lBoxServerGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer14;
        private DevComponents.DotNetBar.ItemContainer itemContainer15;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem10;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem11;
        private DevComponents.DotNetBar.ItemContainer itemContainer16;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem12;
        private DevComponents.DotNetBar.RibbonBar ribBarServerName;
        private DevComponents.DotNetBar.LabelX lblServerWidth;
        private DevComponents.Editors.IntegerInput IntInputServerName;
        private System.Windows.Forms.ListBox lBoxServerName;
        private DevComponents.DotNetBar.ItemContainer itemContainer17;
        private DevComponents.DotNetBar.ItemContainer itemContainer18;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem13;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem14;
        private DevComponents.DotNetBar.ItemContainer itemContainer19;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem15;
        private DevComponents.DotNetBar.RibbonPanel ribPanelFeatureAndGroup;
        private DevComponents.DotNetBar.RibbonBar ribBarFeatureGroup;
        private DevComponents.DotNetBar.LabelX lblFGWidth;
        private DevComponents.Editors.IntegerInput IntInputFeatureGroup;
        private System.Windows.Forms.ListBox lBoxFeatureGroup;
        private DevComponents.DotNetBar.ItemContainer itemContainer11;
        private DevComponents.DotNetBar.ItemContainer itemContainer12;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem7;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem8;
        private DevComponents.DotNetBar.ItemContainer itemContainer13;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem9;
        private DevComponents.DotNetBar.RibbonBar ribBarFeatureName;
        private DevComponents.DotNetBar.LabelX lblFeatureWidth;
        private DevComponents.Editors.IntegerInput IntInputFeatureName;
        private System.Windows.Forms.ListBox lBoxFeatureName;
        private DevComponents.DotNetBar.ItemContainer itemContainer8;
        private DevComponents.DotNetBar.ItemContainer itemContainer9;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem4;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem5;
        private DevComponents.DotNetBar.ItemContainer itemContainer10;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem6;
        private DevComponents.DotNetBar.RibbonTabItem tabFeature;
        private DevComponents.DotNetBar.RibbonTabItemGroup ribTabFeatureGroup;
        private DevComponents.DotNetBar.RibbonTabItem tabFeatureAndGroup;
        private DevComponents.DotNetBar.RibbonTabItem tabServer;
        private DevComponents.DotNetBar.RibbonTabItemGroup ribTabServerGroup;
        private DevComponents.DotNetBar.RibbonTabItem tabServerAndGroupList;
        private DevComponents.DotNetBar.RibbonTabItem tabUser;
        private DevComponents.DotNetBar.RibbonTabItemGroup ribTabUserGroup;
        private DevComponents.DotNetBar.RibbonTabItem tabUserAndGroupList;
        private DevComponents.DotNetBar.RibbonTabItem tabHost;
        private DevComponents.DotNetBar.RibbonTabItemGroup ribTabHostGroup;
        private DevComponents.DotNetBar.RibbonTabItem tabHostAndGroupList;
        private DevComponents.DotNetBar.Office2007StartButton office2007StartButton1;
        private DevComponents.DotNetBar.ItemContainer itemContainer1;
        private DevComponents.DotNetBar.ItemContainer itemContainer2;
        private DevComponents.DotNetBar.ItemContainer itemContainer3;
        private DevComponents.DotNetBar.LabelItem labelItem1;
        private DevComponents.DotNetBar.ItemContainer itemContainer4;
        private DevComponents.DotNetBar.ButtonItem btnExit;
        private DevComponents.DotNetBar.QatCustomizeItem qatCustomizeItem2;
        private DevComponents.DotNetBar.ItemContainer itemContainer5;
        private DevComponents.DotNetBar.ItemContainer itemContainer6;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem1;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem2;
        private DevComponents.DotNetBar.ItemContainer itemContainer7;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem3;
        private DevComponents.DotNetBar.ItemContainer itemContainer131;
        private DevComponents.DotNetBar.ItemContainer itemContainer132;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem140;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem141;
        private DevComponents.DotNetBar.ItemContainer itemContainer133;
        private DevComponents.DotNetBar.ControlContainerItem controlContainerItem142;
        private DevComponents.DotNetBar.ButtonItem buttonItem18;
        private DevComponents.DotNetBar.Controls.GroupPanel grpPanelAdministrator;
        /// <summary>
        /// The one grid every view is drawn into; ShowView rebuilds its columns and rows on each
        /// call.
        /// </summary>
        private Xceed.Grid.GridControl gridGroupAdmin;
        private Xceed.Grid.DataRow dataRowTemplate1;
        private Xceed.Grid.ColumnManagerRow columnManagerRow1;
        private System.Windows.Forms.Panel panelAdministrator;
        private DevComponents.DotNetBar.ButtonX btnWildcard;
        private DevComponents.DotNetBar.ButtonX btnDelete;
        private DevComponents.DotNetBar.ButtonX btnSave;
        private System.Windows.Forms.Panel GrpPanel;
        private DevComponents.DotNetBar.ExpandableSplitter expandableSplitter1;
        private DevComponents.DotNetBar.StyleManager styleManager1;

        /// <summary>
        /// Caption of every message box the form shows, except the delete confirmation.
        /// </summary>
        private const string strTitle = "FENROTOR FlexReport Group Administrator";
        /// <summary>
        /// Every list, save, delete and link call goes through this object, which
        /// frmGroupAdmin_Load creates.
        /// </summary>
        private clsGroupAdminData objGroupAdminData;
        /// <summary>
        /// Set by any cell change made outside loading, and cleared when a view loads or when Save
        /// finds nothing to send; frmGroupAdmin_FormClosing asks to save only while it is true.
        /// </summary>
        private bool isEdited;
        /// <summary>
        /// True while ShowView fills the grid, so the cell writes made during loading are not taken
        /// for user edits.
        /// </summary>
        private bool isLoading;
        /// <summary>
        /// Filled once by SetGridStyle; the data-row indexes used there rely on it starting with no
        /// row styles.
        /// </summary>
        private StyleSheet styleSheet = new StyleSheet();
        /// <summary>
        /// Reused by every view: GridSizeCall puts this same instance back as the grid's only
        /// footer row.
        /// </summary>
        private InsertionRow insertionRow = new InsertionRow();
        // Rows added or changed since the view was loaded; Save sends only these.
        private readonly List<Xceed.Grid.DataRow> editedRows = new List<Xceed.Grid.DataRow>();
        // The grid's view: strEntity is Feature, Server, User or Host; strView is Name, Group,
        // NameAndGroup, NotInGroup or Wildcard.
        private string strEntity = "Feature";
        private string strView = "Name";

        public frmGroupAdmin()
        {
            InitializeComponent();
            // SetGridStyle works on gridGroupAdmin, so it can only run after InitializeComponent.
            SetGridStyle();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Grid

        /// <summary>
        /// Builds the grid's style sheet and applies it once, from the constructor; on a failure
        /// the error is shown and the grid keeps its default look.
        /// </summary>
        private void SetGridStyle()
        {
            try
            {
                styleSheet.Grid.BorderStyle = BorderStyle.None;
                styleSheet.Grid.BackColor = Color.White;
                styleSheet.Grid.ForeColor = Color.Black;
                styleSheet.Grid.Font = new Font("Verdana", 8.25f);
                styleSheet.Grid.SelectionBackColor = Color.FromArgb(87, 104, 169);
                styleSheet.Grid.SelectionForeColor = Color.Black;
                styleSheet.Grid.InactiveSelectionBackColor = Color.FromArgb(176, 183, 214);
                styleSheet.Grid.InactiveSelectionForeColor = Color.Black;
                styleSheet.Grid.GridLineColor = Color.LightGray;
                styleSheet.ColumnManagerRow.BackColor = Color.FromArgb(232, 233, 239);
                styleSheet.ColumnManagerRow.ForeColor = Color.FromArgb(136, 53, 1);
                styleSheet.ColumnManagerRow.Font = new Font(styleSheet.Grid.Font, FontStyle.Bold);
                styleSheet.RowSelectorPane.BackColor = styleSheet.ColumnManagerRow.BackColor;
                // Two data-row styles are added to a fresh sheet, so indexes 0 and 1 below refer
                // to them; this holds because the constructor is the only caller.
                styleSheet.DataRows.Add(new VisualGridElementStyle());
                styleSheet.DataRows[0].ForeColor = Color.FromArgb(23, 40, 111);
                styleSheet.DataRows[0].BackColor = Color.FromArgb(254, 235, 200);
                styleSheet.DataRows.Add(new VisualGridElementStyle());
                styleSheet.DataRows[1].ForeColor = Color.FromArgb(29, 50, 139);
                gridGroupAdmin.ApplyStyleSheet(styleSheet);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Runs on every ShowView, after the constructor applied the style sheet, and sets the
        /// selection colours directly on the grid.
        /// </summary>
        private void GroupAdminGridStyle()
        {
            try
            {
                // The selection colours are skipped on Windows NT major versions 3, 4 and 5, and
                // on non-NT platforms.
                if (Environment.OSVersion.Platform == PlatformID.Win32NT && Environment.OSVersion.Version.Major != 3 && Environment.OSVersion.Version.Major != 4 && Environment.OSVersion.Version.Major != 5)
                {
                    // For example, major version 10 passes the test and gets these colours, while
                    // major 5 keeps the style sheet's colours.
                    gridGroupAdmin.SelectionBackColor = Color.Snow;
                    gridGroupAdmin.SelectionForeColor = Color.Black;
                    gridGroupAdmin.SelectionVisualStyle.BackColor = Color.Snow;
                    gridGroupAdmin.SelectionVisualStyle.ForeColor = Color.Blue;
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Shows one view of one entity in the grid: a column per field of the view, a hidden
        /// column holding each key field's loaded value (the "Hidden" argument of the save and
        /// delete methods), and the insertion row for new rows.
        /// </summary>
        private void ShowView(string entity, string view, string caption)
        {
            try
            {
                // The data is fetched before any state changes, so a query that throws leaves
                // strEntity, strView and the grid showing the previous view.
                DataSet ds = GetViewData(entity, view);
                // ViewFields and KeyFields read these two fields, so they must be set before the
                // columns are built.
                strEntity = entity;
                strView = view;
                grpPanelAdministrator.Text = caption;
                // Set before the first cell is written; the finally block clears it even when
                // filling fails.
                isLoading = true;
                // The old rows and columns go first; editedRows entries that pointed at those rows
                // are dropped in the finally block.
                gridGroupAdmin.DataRows.Clear();
                gridGroupAdmin.Columns.Clear();

                // For example, the Feature Name view yields AppName, Description and MaxLic.
                string[] fields = ViewFields();
                foreach (string field in fields)
                {
                    // MaxLic is the only integer column; every other field, descriptions and
                    // addresses included, is a string column.
                    Column column = new Column(field, field == "MaxLic" ? typeof(int) : typeof(string));
                    column.Title = ColumnTitle(field);
                    gridGroupAdmin.Columns.Add(column);
                    // Visible columns appear in the order ViewFields returns them.
                    column.VisibleIndex = column.Index;
                }
                foreach (string field in KeyFields())
                {
                    // For example, the Host Name view gets HostNameHidden, HostIPv4Hidden and
                    // HostIPv6Hidden, and a junction view gets one hidden copy of its group field.
                    Column column = new Column(field + "Hidden", typeof(string));
                    column.Visible = false;
                    gridGroupAdmin.Columns.Add(column);
                }
                // Called once the columns exist, on every view.
                GroupAdminGridStyle();

                // Junction views are NameAndGroup and NotInGroup; their rows are links between a
                // name and a group.
                bool isJunction = view == "NameAndGroup" || view == "NotInGroup";
                for (int i = 0; i < ds.Tables[0].Rows.Count; i++)
                {
                    System.Data.DataRow dr = ds.Tables[0].Rows[i];
                    gridGroupAdmin.BeginInit();
                    // AddNew appends to a grid emptied above, so the new row is DataRows[i],
                    // matching table row i.
                    gridGroupAdmin.DataRows.AddNew();
                    gridGroupAdmin.DataRows[i].BeginEdit();
                    foreach (string field in fields)
                    {
                        // DBNull becomes null, so the cell shows empty.
                        object value = dr[field] == DBNull.Value ? null : dr[field];
                        // A name in no group shows "None", the combo's choice for no group.
                        if (isJunction && field == GroupField(entity) && (value == null || value.ToString() == string.Empty))
                            value = "None";
                        gridGroupAdmin.DataRows[i].Cells[field].Value = value;
                    }
                    // Loaded keys are stored as strings, with DBNull as empty; Hidden and
                    // DeleteRow then treat an empty key like a row that was never saved.
                    foreach (string field in KeyFields())
                        gridGroupAdmin.DataRows[i].Cells[field + "Hidden"].Value = dr[field] == DBNull.Value ? string.Empty : dr[field].ToString();
                    gridGroupAdmin.DataRows[i].EndEdit();
                    // A loaded link keeps its name; only its group is chosen.
                    if (isJunction)
                        gridGroupAdmin.DataRows[i].Cells[NameField(entity)].ReadOnly = true;
                    gridGroupAdmin.EndInit();
                }

                if (isJunction)
                {
                    // The combo lists every group of the entity and then "None", so a link can be
                    // set to no group.
                    List<string> groups = GetGroupNames(entity);
                    groups.Add("None");
                    SetComboEditor(gridGroupAdmin.Columns[GroupField(entity)], groups);
                }
                else if (view == "Wildcard")
                {
                    // The wildcard group combo offers only real groups, with no "None" entry.
                    SetComboEditor(gridGroupAdmin.Columns["ItemGroup"], GetGroupNames(entity));
                    // Host rules match the host name or one of its addresses; the other entities'
                    // rules have the entity as their type.
                    if (entity == "Host")
                        SetComboEditor(gridGroupAdmin.Columns["ItemType"], new List<string> { "Host", "HostIPv4", "HostIPv6" });
                    else
                        gridGroupAdmin.Columns["ItemType"].ReadOnly = true;
                }

                // GridSizeCall then puts the insertion row back as the single footer and hooks the
                // width handlers, and the resize call shares the width among the new columns.
                gridGroupAdmin.FooterRows.Clear();
                GridSizeCall();
                gridGroupAdmin_Resize(gridGroupAdmin, EventArgs.Empty);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            finally
            {
                // Reached on success and on failure alike, so every view starts with no tracked
                // edits.
                isLoading = false;
                editedRows.Clear();
                isEdited = false;
            }
        }

        /// <summary>
        /// Replaces a column's cell editor with a drop-down that lists the items in the given
        /// order.
        /// </summary>
        private void SetComboEditor(Column column, List<string> items)
        {
            // A new combo is made on each call, and each item is added as a one-value array.
            Xceed.Editors.WinComboBox combo = new Xceed.Editors.WinComboBox();
            foreach (string item in items)
            {
                combo.Items.Add(new object[] { item });
            }
            // The drop-down is as wide as the column is at this moment, and 98 pixels high.
            combo.DropDownSize = new Size(column.Width, 98);
            column.CellEditorManager = new ComboBoxEditor(combo);
        }

        /// <summary>
        /// Called from ShowView after the columns are built; it hooks column_WidthChangedGrid to
        /// the columns.
        /// </summary>
        private void GridSizeCall()
        {
            try
            {
                // The single insertion row in the footer is where new rows are typed.
                insertionRow.Height = 20;
                gridGroupAdmin.FooterRows.Clear();
                gridGroupAdmin.FooterRows.Add(insertionRow);
                gridGroupAdmin.Refresh();

                foreach (Column column in gridGroupAdmin.Columns)
                {
                    if (column.VisibleIndex != gridGroupAdmin.Columns.Count)
                    {
                        // Detaching before attaching keeps a single subscription per column,
                        // however often this runs.
                        column.WidthChanged -= new EventHandler(column_WidthChangedGrid);
                        column.WidthChanged += new EventHandler(column_WidthChangedGrid);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void gridGroupAdmin_InitializingNewDataRow(object sender, InitializingNewDataRowEventArgs e)
        {
            try
            {
                // A new row is being added through the insertion row; the grid is refreshed so it
                // shows at once.
                gridGroupAdmin.EndInit();
                gridGroupAdmin.Refresh();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Shares the grid's width evenly among the visible columns; ShowView and FitGrid also call
        /// it directly.
        /// </summary>
        private void gridGroupAdmin_Resize(object sender, EventArgs e)
        {
            try
            {
                // With no columns, no view has been built yet and nothing is sized.
                if (gridGroupAdmin.Columns != null && gridGroupAdmin.Columns.Count > 0)
                {
                    // Width handlers are detached while the widths are set, so that setting Width
                    // does not re-enter column_WidthChangedGrid.
                    foreach (Column column in gridGroupAdmin.Columns)
                    {
                        column.WidthChanged -= new EventHandler(column_WidthChangedGrid);
                    }

                    // The visible columns share the grid's width, less the row selectors and the
                    // scroll bar.
                    int visible = VisibleColumnCount();
                    // Example: a 634-pixel grid leaves 600, so with 4 visible columns each gets
                    // 150; with 25 columns each would get 24, which is raised to the 30-pixel
                    // floor.
                    int gridwidth = gridGroupAdmin.Size.Width - 34;
                    foreach (Column column in gridGroupAdmin.Columns)
                    {
                        // Hidden key columns keep their width and are not counted in visible; if
                        // no column is visible, no width is set.
                        if (column.Visible && visible > 0)
                        {
                            column.Width = Math.Max(gridwidth / visible, 30);
                        }
                    }

                    foreach (Column column in gridGroupAdmin.Columns)
                    {
                        // Reattached to every column, hidden ones included.
                        column.WidthChanged += new EventHandler(column_WidthChangedGrid);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Keeps the row filled after the user drags one column's edge.
        /// </summary>
        private void column_WidthChangedGrid(object sender, EventArgs e)
        {
            try
            {
                // sender is the column whose width changed, and its new width is kept as it is.
                Column column = (Column)sender;
                if (gridGroupAdmin.Columns != null && gridGroupAdmin.Columns.Count > 0)
                {
                    foreach (Column col in gridGroupAdmin.Columns)
                    {
                        col.WidthChanged -= new EventHandler(column_WidthChangedGrid);
                    }

                    // The column the user dragged keeps its new width; the other visible columns
                    // share what is left.
                    int others = VisibleColumnCount() - 1;
                    // Example: a 634-pixel grid with one column dragged to 200 leaves 400, so 3
                    // other visible columns get 133 each (integer division), never less than 30.
                    // With a single visible column, others is 0 and nothing else changes.
                    int rest = gridGroupAdmin.Size.Width - 34 - column.Width;
                    foreach (Column col in gridGroupAdmin.Columns)
                    {
                        if (col.Index != column.Index && col.Visible && others > 0)
                        {
                            col.Width = Math.Max(rest / others, 30);
                        }
                    }

                    foreach (Column col in gridGroupAdmin.Columns)
                    {
                        col.WidthChanged += new EventHandler(column_WidthChangedGrid);
                    }
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Counts only the shown columns, so the hidden key columns that ShowView adds take no
        /// share of the width.
        /// </summary>
        private int VisibleColumnCount()
        {
            int visible = 0;
            foreach (Column column in gridGroupAdmin.Columns)
            {
                if (column.Visible) visible++;
            }
            return visible;
        }

        private void dataRowTemplate1_CellValueChanged(object sender, EventArgs e)
        {
            // Cell writes made by ShowView while it loads are ignored.
            if (isLoading) return;
            // Any other change marks the form edited, even when its row cannot be found.
            isEdited = true;
            Cell cell = sender as Cell;
            // A cell that is not in a data row gives a null row: the form is still marked edited,
            // but nothing is added for Save.
            Xceed.Grid.DataRow row = cell == null ? null : cell.ParentRow as Xceed.Grid.DataRow;
            // Each row is listed once, however many of its cells change.
            if (row != null && !editedRows.Contains(row))
            {
                editedRows.Add(row);
            }
        }

        /// <summary>Keeps the grid fitted to the space the ribbon and the buttons leave.</summary>
        private void FitGrid()
        {
            // Layout runs first so that the width gridGroupAdmin_Resize reads already reflects the
            // new space.
            GrpPanel.PerformLayout();
            gridGroupAdmin_Resize(gridGroupAdmin, EventArgs.Empty);
        }

        #endregion

        #region Views

        /// <summary>
        /// Maps an entity to its name column; any entity other than Feature, Server or User, Host
        /// included, gets HostName.
        /// </summary>
        private static string NameField(string entity)
        {
            switch (entity)
            {
                case "Feature": return "AppName";
                case "Server": return "ServerName";
                case "User": return "UserName";
                default: return "HostName";
            }
        }

        /// <summary>
        /// Maps an entity to its group column; the User group column is GroupName, and any other
        /// entity falls to HostGroupName.
        /// </summary>
        private static string GroupField(string entity)
        {
            switch (entity)
            {
                case "Feature": return "AppGroupName";
                case "Server": return "ServerGroupName";
                case "User": return "GroupName";
                default: return "HostGroupName";
            }
        }

        /// <summary>The fields the current view shows, as its list method names them.</summary>
        private string[] ViewFields()
        {
            // The first field returned is the name that btnSave_Click requires and SaveRow sends.
            // In the Wildcard view that first field is ItemType, and Save requires Wildcard
            // instead.
            switch (strView)
            {
                case "Name":
                    switch (strEntity)
                    {
                        case "Feature": return new[] { "AppName", "Description", "MaxLic" };
                        case "Server": return new[] { "ServerName", "Description", "MaxLic" };
                        case "User": return new[] { "UserName", "UserDescription1", "UserDescription2", "UserDescription3" };
                        default: return new[] { "HostName", "HostDescription1", "HostDescription2", "HostIPv4", "HostIPv6" };
                    }
                case "Group":
                    switch (strEntity)
                    {
                        case "Feature": return new[] { "AppGroupName", "Description", "MaxLic" };
                        case "Server": return new[] { "ServerGroupName", "Description", "MaxLic" };
                        case "User": return new[] { "GroupName", "GroupDescription", "MaxLic" };
                        default: return new[] { "HostGroupName", "HostGroupDescription", "MaxLic" };
                    }
                case "Wildcard":
                    return new[] { "ItemType", "Wildcard", "ItemGroup" };
                // NameAndGroup, NotInGroup and any other view show two columns, the name and its
                // group.
                default:
                    return new[] { NameField(strEntity), GroupField(strEntity) };
            }
        }

        /// <summary>The fields whose loaded values identify a row to its save and delete methods.</summary>
        private string[] KeyFields()
        {
            // DeleteRow uses only the first key. For example, Host Name rows are identified by
            // HostName, and Wildcard rows by ItemType, with Wildcard and ItemGroup passed as well.
            switch (strView)
            {
                case "Name":
                    // Hosts are keyed by their name and both addresses; the other Name views use
                    // the name alone.
                    return strEntity == "Host" ? new[] { "HostName", "HostIPv4", "HostIPv6" } : new[] { NameField(strEntity) };
                case "Group":
                    return new[] { GroupField(strEntity) };
                case "Wildcard":
                    return new[] { "ItemType", "Wildcard", "ItemGroup" };
                // Junction views keep only the loaded group. The name is read from its cell, which
                // is read-only on loaded rows.
                default:
                    return new[] { GroupField(strEntity) };
            }
        }

        /// <summary>
        /// Header text for a field; fields not listed, such as Description and Wildcard, show their
        /// own name.
        /// </summary>
        private static string ColumnTitle(string field)
        {
            switch (field)
            {
                case "AppName": return "Feature";
                case "AppGroupName": return "Feature Group";
                case "ServerName": return "Server";
                case "ServerGroupName": return "Server Group";
                case "UserName": return "User";
                case "GroupName": return "User Group";
                case "HostName": return "Host";
                case "HostGroupName": return "Host Group";
                case "UserDescription1":
                case "HostDescription1": return "Description 1";
                case "UserDescription2":
                case "HostDescription2": return "Description 2";
                case "UserDescription3": return "Description 3";
                case "GroupDescription":
                case "HostGroupDescription": return "Description";
                case "HostIPv4": return "IPv4 Address";
                case "HostIPv6": return "IPv6 Address";
                case "MaxLic": return "Max Licenses";
                case "ItemType": return "Item Type";
                case "ItemGroup": return "Group";
                default: return field;
            }
        }

        /// <summary>
        /// Picks the data call for an entity and a view. NotInGroup, and any view not named above,
        /// falls to the Filtered lists, and an entity other than Feature, Server or User goes to
        /// the host calls.
        /// </summary>
        private DataSet GetViewData(string entity, string view)
        {
            switch (view)
            {
                case "Name": return GetNameList(entity);
                case "Group": return GetGroupList(entity);
                // One wildcard list call serves every entity, which it receives as an argument.
                case "Wildcard": return objGroupAdminData.GetWildcardList(entity);
                case "NameAndGroup":
                    switch (entity)
                    {
                        case "Feature": return objGroupAdminData.GetAppGroupJunctionList();
                        case "Server": return objGroupAdminData.GetServerGroupJunctionList();
                        case "User": return objGroupAdminData.GetUserNameGroupList();
                        default: return objGroupAdminData.GetUserNameHostGroupList();
                    }
                default:
                    switch (entity)
                    {
                        case "Feature": return objGroupAdminData.GetAppGroupJunctionListFiltered();
                        case "Server": return objGroupAdminData.GetServerGroupJunctionListFiltered();
                        case "User": return objGroupAdminData.GetUserNameGroupListFiltered();
                        default: return objGroupAdminData.GetUserNameHostGroupListFiltered();
                    }
            }
        }

        /// <summary>
        /// The name list of an entity; btnWildcard_Click and btnDelete_Click call it as well.
        /// </summary>
        private DataSet GetNameList(string entity)
        {
            switch (entity)
            {
                case "Feature": return objGroupAdminData.GetAppNameList();
                case "Server": return objGroupAdminData.GetServerNameList();
                case "User": return objGroupAdminData.GetUserList();
                default: return objGroupAdminData.GetHostList();
            }
        }

        /// <summary>
        /// The group list of an entity, and the source of GetGroupNames.
        /// </summary>
        private DataSet GetGroupList(string entity)
        {
            switch (entity)
            {
                case "Feature": return objGroupAdminData.GetAppGroupList();
                case "Server": return objGroupAdminData.GetServerGroupList();
                case "User": return objGroupAdminData.GetUserGroupList();
                default: return objGroupAdminData.GetHostGroupList();
            }
        }

        /// <summary>
        /// Group names for a combo, taken from the group list; a null name becomes an empty string
        /// through DBNull's ToString.
        /// </summary>
        private List<string> GetGroupNames(string entity)
        {
            List<string> groups = new List<string>();
            foreach (System.Data.DataRow dr in GetGroupList(entity).Tables[0].Rows)
            {
                groups.Add(dr[GroupField(entity)].ToString());
            }
            return groups;
        }

        private void btnFeature_Click(object sender, EventArgs e)
        {
            // Each button shows one entity in one view; the Name, Group and Wildcard buttons use
            // their Text as the caption.
            ShowView("Feature", "Name", btnFeature.Text);
        }

        private void btnFeatureGroup_Click(object sender, EventArgs e)
        {
            ShowView("Feature", "Group", btnFeatureGroup.Text);
        }

        private void btnFeatureAndGroup_Click(object sender, EventArgs e)
        {
            // NameAndGroup captions come from the button's Tag, which this cast requires to be a
            // string or null.
            ShowView("Feature", "NameAndGroup", (string)btnFeatureAndGroup.Tag);
        }

        private void btnFeatureAndGroupFiltered_Click(object sender, EventArgs e)
        {
            // NotInGroup captions join Tag and Text. For example, a Tag of "Feature and Group" and
            // a Text of "Not in Group" give "Feature and Group - Not in Group".
            ShowView("Feature", "NotInGroup", btnFeatureAndGroupFiltered.Tag + " - " + btnFeatureAndGroupFiltered.Text);
        }

        private void btnWildCardFeature_Click(object sender, EventArgs e)
        {
            ShowView("Feature", "Wildcard", btnWildCardFeature.Text);
        }

        private void btnServer_Click(object sender, EventArgs e)
        {
            ShowView("Server", "Name", btnServer.Text);
        }

        private void btnServerGroup_Click(object sender, EventArgs e)
        {
            ShowView("Server", "Group", btnServerGroup.Text);
        }

        private void btnServerAndGroup_Click(object sender, EventArgs e)
        {
            ShowView("Server", "NameAndGroup", (string)btnServerAndGroup.Tag);
        }

        private void btnServerAndGroupFiltered_Click(object sender, EventArgs e)
        {
            ShowView("Server", "NotInGroup", btnServerAndGroupFiltered.Tag + " - " + btnServerAndGroupFiltered.Text);
        }

        private void btnWildCardServer_Click(object sender, EventArgs e)
        {
            ShowView("Server", "Wildcard", btnWildCardServer.Text);
        }

        private void btnUser_Click(object sender, EventArgs e)
        {
            ShowView("User", "Name", btnUser.Text);
        }

        private void btnUserGroup_Click(object sender, EventArgs e)
        {
            ShowView("User", "Group", btnUserGroup.Text);
        }

        private void btnUserAndGroup_Click(object sender, EventArgs e)
        {
            ShowView("User", "NameAndGroup", (string)btnUserAndGroup.Tag);
        }

        private void btnUserAndGroupFiltered_Click(object sender, EventArgs e)
        {
            ShowView("User", "NotInGroup", btnUserAndGroupFiltered.Tag + " - " + btnUserAndGroupFiltered.Text);
        }

        private void btnWildCardUser_Click(object sender, EventArgs e)
        {
            ShowView("User", "Wildcard", btnWildCardUser.Text);
        }

        private void btnHost_Click(object sender, EventArgs e)
        {
            ShowView("Host", "Name", btnHost.Text);
        }

        private void btnHostGroup_Click(object sender, EventArgs e)
        {
            ShowView("Host", "Group", btnHostGroup.Text);
        }

        private void btnHostAndGroup_Click(object sender, EventArgs e)
        {
            ShowView("Host", "NameAndGroup", (string)btnHostAndGroup.Tag);
        }

        private void btnHostAndGroupFiltered_Click(object sender, EventArgs e)
        {
            ShowView("Host", "NotInGroup", btnHostAndGroupFiltered.Tag + " - " + btnHostAndGroupFiltered.Text);
        }

        private void btnWildCardHost_Click(object sender, EventArgs e)
        {
            ShowView("Host", "Wildcard", btnWildCardHost.Text);
        }

        #endregion

        #region Save, Delete, Wildcards, Options File

        /// <summary>A cell's value as entered, trimmed; empty for none.</summary>
        private static string Input(Xceed.Grid.DataRow row, string field)
        {
            object value = row.Cells[field].Value;
            // Unlike Hidden, the value is trimmed, so "  Solver " is sent as "Solver" and a cell
            // holding only spaces counts as empty.
            return value == null ? string.Empty : value.ToString().Trim();
        }

        /// <summary>A key field's value as loaded; empty for a new row.</summary>
        private static string Hidden(Xceed.Grid.DataRow row, string field)
        {
            // The loaded copy is not trimmed, so it stays exactly as the list returned it.
            object value = row.Cells[field + "Hidden"].Value;
            return value == null ? string.Empty : value.ToString();
        }

        private static int MaxLic(Xceed.Grid.DataRow row)
        {
            int value;
            // Empty, non-numeric or out-of-range input gives 0. " 7 " gives 7 because Input trims
            // it, while "abc" and "99999999999" both give 0.
            return int.TryParse(Input(row, "MaxLic"), out value) ? value : 0;
        }

        /// <summary>Runs work on one connection in one transaction: committed if it all succeeds,
        /// rolled back and reported otherwise.</summary>
        private bool RunInTransaction(Action<Database, DbTransaction> work)
        {
            // The database comes from the Enterprise Library default configuration, and the
            // connection is disposed when the using block ends.
            Database db = DatabaseFactory.CreateDatabase();
            using (DbConnection connection = db.CreateConnection())
            {
                connection.Open();
                // Every data call made by work receives db and this transaction, so a batch is
                // kept whole or not at all.
                DbTransaction transaction = connection.BeginTransaction();
                try
                {
                    work(db, transaction);
                    transaction.Commit();
                    return true;
                }
                catch (Exception ex)
                {
                    // The failure is reported here and not rethrown, so callers see only false and
                    // skip their reload and success message.
                    transaction.Rollback();
                    MessageBox.Show(this, ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return false;
                }
            }
        }

        /// <summary>
        /// Saves the edited rows of the current view in one transaction, then reloads the view.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            try
            {
                List<Xceed.Grid.DataRow> rows = new List<Xceed.Grid.DataRow>();
                // Only rows that were both edited and hold the required value are kept, in grid
                // order.
                foreach (Xceed.Grid.DataRow row in gridGroupAdmin.DataRows)
                {
                    // Rows without their name, group or wildcard are left out.
                    if (editedRows.Contains(row) && Input(row, strView == "Wildcard" ? "Wildcard" : ViewFields()[0]) != string.Empty)
                    {
                        rows.Add(row);
                    }
                }
                // Rows edited but left without that value count as no change; isEdited is cleared,
                // so closing does not ask about them.
                if (rows.Count == 0)
                {
                    isEdited = false;
                    MessageBox.Show(this, "There are no changes to save.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }

                // All rows go in one transaction, so if any SaveRow throws, none of them stays
                // saved.
                if (RunInTransaction((db, transaction) =>
                {
                    foreach (Xceed.Grid.DataRow row in rows)
                    {
                        SaveRow(db, transaction, row);
                    }
                }))
                {
                    // The reload shows what the database now holds and, through ShowView, clears
                    // editedRows and isEdited. On failure both stay as they are, so the changes
                    // remain pending.
                    ShowView(strEntity, strView, grpPanelAdministrator.Text);
                    MessageBox.Show(this, "Successfully Saved.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>Sends one new or changed row to the view's AddUpdate method.</summary>
        private void SaveRow(Database db, DbTransaction transaction, Xceed.Grid.DataRow row)
        {
            // name is the first view field, which in the Wildcard view is ItemType.
            string name = Input(row, ViewFields()[0]);
            switch (strView)
            {
                case "Name":
                    switch (strEntity)
                    {
                        case "Feature":
                            // Each AddUpdate call gets the entered values first, then the loaded
                            // keys, which are empty for a row typed into the insertion row.
                            objGroupAdminData.AddUpdateAppName(db, transaction, name, Input(row, "Description"), MaxLic(row), Hidden(row, "AppName"));
                            break;
                        case "Server":
                            objGroupAdminData.AddUpdateServerName(db, transaction, name, Input(row, "Description"), MaxLic(row), Hidden(row, "ServerName"));
                            break;
                        case "User":
                            objGroupAdminData.AddUpdateUserName(db, transaction, name, Input(row, "UserDescription1"), Input(row, "UserDescription2"),
                                Input(row, "UserDescription3"), Hidden(row, "UserName"));
                            break;
                        default:
                            // Hosts send both addresses as entered and as loaded, matching the
                            // three key columns of the Host Name view.
                            objGroupAdminData.AddUpdateHostName(db, transaction, name, Input(row, "HostDescription1"), Input(row, "HostDescription2"),
                                Input(row, "HostIPv4"), Input(row, "HostIPv6"), Hidden(row, "HostName"), Hidden(row, "HostIPv4"), Hidden(row, "HostIPv6"));
                            break;
                    }
                    break;
                case "Group":
                    switch (strEntity)
                    {
                        case "Feature":
                            objGroupAdminData.AddUpdateAppGroupName(db, transaction, name, Input(row, "Description"), MaxLic(row), Hidden(row, "AppGroupName"));
                            break;
                        case "Server":
                            objGroupAdminData.AddUpdateServerGroupName(db, transaction, name, Input(row, "Description"), MaxLic(row), Hidden(row, "ServerGroupName"));
                            break;
                        case "User":
                            objGroupAdminData.AddUpdateUserGroupName(db, transaction, name, Input(row, "GroupDescription"), MaxLic(row), Hidden(row, "GroupName"));
                            break;
                        default:
                            objGroupAdminData.AddUpdateUserHostGroupName(db, transaction, name, Input(row, "HostGroupDescription"), MaxLic(row), Hidden(row, "HostGroupName"));
                            break;
                    }
                    break;
                case "Wildcard":
                    // A new rule of a Feature, Server or User view has the entity as its type.
                    string itemType = name == string.Empty ? strEntity : name;
                    // The arguments are the type, pattern and group as entered, then the group,
                    // pattern and type as loaded. For example, a new Server rule has an empty,
                    // read-only ItemType and is sent with the type "Server".
                    objGroupAdminData.AddWildcardFeatureList(db, transaction, itemType, Input(row, "Wildcard"), Input(row, "ItemGroup"),
                        Hidden(row, "ItemGroup"), Hidden(row, "Wildcard"), Hidden(row, "ItemType"));
                    break;
                default:
                    // An emptied group cell is sent as "None", the combo's choice for no group,
                    // and the loaded group goes as the previous one.
                    string group = Input(row, GroupField(strEntity));
                    SaveLink(db, transaction, strEntity, name, group == string.Empty ? "None" : group, Hidden(row, GroupField(strEntity)));
                    break;
            }
        }

        /// <summary>Links a name to a group ("None" for no group) in place of its previous group.</summary>
        private void SaveLink(Database db, DbTransaction transaction, string entity, string name, string group, string previousGroup)
        {
            // Picks the junction call for the entity; anything other than Feature, Server or User
            // goes to the host call.
            switch (entity)
            {
                case "Feature":
                    objGroupAdminData.AddUpdateAppGroupsJunction(db, transaction, name, group, previousGroup);
                    break;
                case "Server":
                    objGroupAdminData.AddUpdateServerGroupsJunction(db, transaction, name, group, previousGroup);
                    break;
                case "User":
                    objGroupAdminData.AddUpdateUserNameGroupJunction(db, transaction, name, group, previousGroup);
                    break;
                default:
                    objGroupAdminData.AddUpdateUserNameHostGroupJunction(db, transaction, name, group, previousGroup);
                    break;
            }
        }

        /// <summary>
        /// Deletes the selected rows of the current view in one transaction after the user
        /// confirms, then reloads the view.
        /// </summary>
        private void btnDelete_Click(object sender, EventArgs e)
        {
            try
            {
                // With no selection, the method stops before asking anything.
                if (gridGroupAdmin.SelectedRows.Count == 0)
                {
                    MessageBox.Show(this, "Please select the rows to delete.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                    return;
                }
                // Any answer other than Yes leaves the data untouched.
                if (MessageBox.Show(this, "Do you want to delete the selected rows?", "Confirm Action", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                {
                    return;
                }

                // The rows are copied first, because the reload after success clears the grid they
                // belong to.
                List<Xceed.Grid.DataRow> rows = new List<Xceed.Grid.DataRow>(gridGroupAdmin.SelectedRows);
                // The link delete methods look the names' ids up in the name list last loaded.
                if (strView == "NameAndGroup" || strView == "NotInGroup")
                {
                    GetNameList(strEntity);
                }
                // All selected rows are deleted in one transaction, so a single failure keeps
                // every row.
                if (RunInTransaction((db, transaction) =>
                {
                    foreach (Xceed.Grid.DataRow row in rows)
                    {
                        DeleteRow(db, transaction, row);
                    }
                }))
                {
                    // The reload removes the deleted rows from view; unsaved edits in other rows
                    // are replaced by the reloaded data.
                    ShowView(strEntity, strView, grpPanelAdministrator.Text);
                    MessageBox.Show(this, "Successfully Deleted.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>Sends one selected row, as loaded, to the view's Delete method; rows not yet
        /// saved have nothing to delete.</summary>
        private void DeleteRow(Database db, DbTransaction transaction, Xceed.Grid.DataRow row)
        {
            // This is the loaded value of the first key field: the name in Name views, the group
            // in Group and junction views, and ItemType in the Wildcard view.
            string key = Hidden(row, KeyFields()[0]);
            // An empty key means a row typed but never saved, or a loaded row whose key was null,
            // such as a junction row whose group loaded empty.
            if (key == string.Empty) return;
            switch (strView)
            {
                case "Name":
                    switch (strEntity)
                    {
                        case "Feature": objGroupAdminData.DeleteAppName(db, transaction, key); break;
                        case "Server": objGroupAdminData.DeleteServerName(db, transaction, key); break;
                        case "User": objGroupAdminData.DeleteUserName(db, transaction, key); break;
                        default: objGroupAdminData.DeleteHostName(db, transaction, key); break;
                    }
                    break;
                case "Group":
                    switch (strEntity)
                    {
                        case "Feature": objGroupAdminData.DeleteAppGroup(db, transaction, key); break;
                        case "Server": objGroupAdminData.DeleteServerGroup(db, transaction, key); break;
                        case "User": objGroupAdminData.DeleteUserGroupName(db, transaction, key); break;
                        default: objGroupAdminData.DeleteHostGroupName(db, transaction, key); break;
                    }
                    break;
                case "Wildcard":
                    // Wildcard rows are removed by their loaded type, pattern and group.
                    objGroupAdminData.DeleteWildcardFeatureList(db, transaction, key, Hidden(row, "Wildcard"), Hidden(row, "ItemGroup"));
                    break;
                default:
                    // The name comes from its cell. Loaded junction rows keep that cell read-only,
                    // so it still holds the loaded name.
                    string name = Input(row, NameField(strEntity));
                    switch (strEntity)
                    {
                        case "Feature": objGroupAdminData.DeleteAppGroupsJunction(db, transaction, name, key); break;
                        case "Server": objGroupAdminData.DeleteServerGroupsJunction(db, transaction, name, key); break;
                        case "User": objGroupAdminData.DeleteUserNameGroupList(db, transaction, name, key); break;
                        default: objGroupAdminData.DeleteHostNameGroupList(db, transaction, name, key); break;
                    }
                    break;
            }
        }

        /// <summary>A wildcard as a pattern: * stands for any text, ? for one character; case is ignored.</summary>
        private static Regex WildcardPattern(string wildcard)
        {
            // Example: "eng?" becomes ^eng.$ and matches "ENG1" but not "eng12", while "ws*"
            // becomes ^ws.*$ and matches "ws" and "WS01" but not "myws01". Other regex characters
            // stay literal through Escape.
            string pattern = Regex.Escape(wildcard).Replace("\\*", ".*").Replace("\\?", ".");
            return new Regex("^" + pattern + "$", RegexOptions.IgnoreCase);
        }

        /// <summary>Links every name of the view's entity that a wildcard rule matches to the
        /// rule's group. Host rules of type HostIPv4 or HostIPv6 match the host's address.</summary>
        private void btnWildcard_Click(object sender, EventArgs e)
        {
            try
            {
                // Rules and names are read before the transaction opens, so a failure here reaches
                // the outer catch, with no rollback involved.
                DataTable rules = objGroupAdminData.GetWildcardList(strEntity).Tables[0];
                // Names come from the entity's Name list, whichever view is shown.
                DataTable names = GetNameList(strEntity).Tables[0];
                string nameField = NameField(strEntity);
                int links = 0;
                if (RunInTransaction((db, transaction) =>
                {
                    foreach (System.Data.DataRow rule in rules.Rows)
                    {
                        // Each rule's pattern is built once and tried against every name.
                        Regex pattern = WildcardPattern(rule["Wildcard"].ToString());
                        string itemType = rule["ItemType"].ToString();
                        // HostIPv4 and HostIPv6 rules test that address column; every other type
                        // tests the name column.
                        string matchField = itemType == "HostIPv4" || itemType == "HostIPv6" ? itemType : nameField;
                        foreach (System.Data.DataRow name in names.Rows)
                        {
                            // A null value never matches.
                            if (name[matchField] != DBNull.Value && pattern.IsMatch(name[matchField].ToString()))
                            {
                                // No previous group is passed for these links.
                                SaveLink(db, transaction, strEntity, name[nameField].ToString(), rule["ItemGroup"].ToString(), string.Empty);
                                // links counts rule-name matches, so a name matched by two rules
                                // is linked twice and counted twice; the count is shown only if
                                // the transaction commits.
                                links++;
                            }
                        }
                    }
                }))
                {
                    // The current view is reloaded, whichever one it is.
                    ShowView(strEntity, strView, grpPanelAdministrator.Text);
                    MessageBox.Show(this, links + " names matched the wildcards and were linked to their groups.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Reads the user groups (GROUP lines) and host groups (HOST_GROUP lines) of a FlexLM
        /// options file: each line names the group, then its members; a line ending in \ goes on
        /// in the next line; # starts a comment line. Every member is added with its group and
        /// the link between them, all in one transaction.
        /// </summary>
        private void btnHostReadFromOptionFile_Click(object sender, EventArgs e)
        {
            try
            {
                OpenFileDialog dlgOptionFile = new OpenFileDialog();
                dlgOptionFile.Title = "Select the FlexLM Options File";
                dlgOptionFile.Filter = "Options Files (*.opt)|*.opt|All Files (*.*)|*.*";
                // FilterIndex is 1-based, so the dialog opens on All Files.
                dlgOptionFile.FilterIndex = 2;
                if (dlgOptionFile.ShowDialog(this) != DialogResult.OK)
                {
                    return;
                }

                // Physical lines are joined into logical lines first, outside the transaction.
                List<string> lines = new List<string>();
                string pending = string.Empty;
                foreach (string line in File.ReadAllLines(dlgOptionFile.FileName))
                {
                    string text = line.Trim();
                    // A # line is skipped only when no continuation is pending; inside a
                    // continuation it is joined in as text.
                    if (pending == string.Empty && text.StartsWith("#")) continue;
                    if (text.EndsWith("\\"))
                    {
                        // Example: "GROUP eng a \" followed by "b c" join to "GROUP eng a  b c",
                        // which splits into GROUP, eng, a, b and c.
                        pending += text.Substring(0, text.Length - 1) + " ";
                        continue;
                    }
                    lines.Add(pending + text);
                    pending = string.Empty;
                }
                // A file that ends inside a continuation still keeps its last joined line.
                if (pending != string.Empty) lines.Add(pending);

                int userGroups = 0, hostGroups = 0;
                // Every member of every group line is written in one transaction, so one failing
                // call leaves nothing from the file saved.
                if (RunInTransaction((db, transaction) =>
                {
                    foreach (string line in lines)
                    {
                        string[] words = line.Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
                        // Blank lines and groups without a member have fewer than three words and
                        // are skipped.
                        if (words.Length < 3) continue;
                        // The keyword matches in any letter case; lines with any other keyword are
                        // ignored.
                        bool isUserGroup = words[0].Equals("GROUP", StringComparison.OrdinalIgnoreCase);
                        bool isHostGroup = words[0].Equals("HOST_GROUP", StringComparison.OrdinalIgnoreCase);
                        if (!isUserGroup && !isHostGroup) continue;
                        // words[1] is the group and every later word is a member; each member is
                        // sent together with its group.
                        for (int i = 2; i < words.Length; i++)
                        {
                            if (isUserGroup)
                                objGroupAdminData.AddUpdateUserOptionFileData(db, transaction, words[i], words[1]);
                            else
                                objGroupAdminData.AddUpdateHostOptionFileData(db, transaction, words[i], words[1]);
                        }
                        // Counts are per line, so a group named on two lines counts twice.
                        if (isUserGroup) userGroups++; else hostGroups++;
                    }
                }))
                {
                    // Reloads the view that was shown before the file was read, whatever its
                    // entity.
                    ShowView(strEntity, strView, grpPanelAdministrator.Text);
                    MessageBox.Show(this, userGroups + " user groups and " + hostGroups + " host groups were read from the options file.", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        #endregion

        #region Lists

        /// <summary>
        /// Refills a list from the first table, adding one entry per row as the field's text.
        /// </summary>
        private static void FillList(ListBox list, DataSet ds, string field)
        {
            list.Items.Clear();
            foreach (System.Data.DataRow dr in ds.Tables[0].Rows)
            {
                list.Items.Add(dr[field].ToString());
            }
        }

        /// <summary>
        /// Both lists on the tab are read again on each click, so they show the current data.
        /// </summary>
        private void tabFeatureAndGroup_Click(object sender, EventArgs e)
        {
            try
            {
                FillList(lBoxFeatureName, objGroupAdminData.GetAppNameList(), "AppName");
                FillList(lBoxFeatureGroup, objGroupAdminData.GetAppGroupList(), "AppGroupName");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void tabServerAndGroupList_Click(object sender, EventArgs e)
        {
            try
            {
                FillList(lBoxServerName, objGroupAdminData.GetServerNameList(), "ServerName");
                FillList(lBoxServerGroup, objGroupAdminData.GetServerGroupList(), "ServerGroupName");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void tabUserAndGroupList_Click(object sender, EventArgs e)
        {
            try
            {
                FillList(lBoxUserName, objGroupAdminData.GetUserList(), "UserName");
                FillList(lBoxUserGroup, objGroupAdminData.GetUserGroupList(), "GroupName");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        private void tabHostAndGroupList_Click(object sender, EventArgs e)
        {
            try
            {
                FillList(lBoxHostName, objGroupAdminData.GetHostList(), "HostName");
                FillList(lBoxHostGroup, objGroupAdminData.GetHostGroupList(), "HostGroupName");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>A width input sizes its list and the ribbon bar around it.</summary>
        private static void SetListWidth(ListBox list, RibbonBar bar, int width)
        {
            list.Width = width;
            // The bar stays 10 pixels wider than its list; for example, an input of 200 gives a
            // 200-pixel list in a 210-pixel bar.
            bar.Width = width + 10;
        }

        private void IntInputFeatureName_ValueChanged_1(object sender, EventArgs e)
        {
            SetListWidth(lBoxFeatureName, ribBarFeatureName, IntInputFeatureName.Value);
        }

        private void IntInputFeatureGroup_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxFeatureGroup, ribBarFeatureGroup, IntInputFeatureGroup.Value);
        }

        private void IntInputServerName_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxServerName, ribBarServerName, IntInputServerName.Value);
        }

        private void IntInputServerGroup_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxServerGroup, ribBarServerGroup, IntInputServerGroup.Value);
        }

        private void IntInputUserName_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxUserName, ribBarUserName, IntInputUserName.Value);
        }

        private void IntInputUserGroup_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxUserGroup, ribBarUserGroup, IntInputUserGroup.Value);
        }

        private void IntInputHostName_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxHostName, ribBarHostName, IntInputHostName.Value);
        }

        private void IntInputHostGroup_ValueChanged(object sender, EventArgs e)
        {
            SetListWidth(lBoxHostGroup, ribBarHostGroup, IntInputHostGroup.Value);
        }

        #endregion

        #region Form

        private void frmGroupAdmin_Load(object sender, EventArgs e)
        {
            try
            {
                // If creating the data object throws, the error is shown and no view is loaded.
                objGroupAdminData = new clsGroupAdminData();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, strTitle, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The Feature Name view is shown first.
            btnFeature_Click(btnFeature, EventArgs.Empty);
        }

        /// <summary>
        /// FitGrid runs on each change that can alter the grid's space: form resize, tab change,
        /// ribbon size change and splitter moves.
        /// </summary>
        private void frmGroupAdmin_Resize(object sender, EventArgs e)
        {
            FitGrid();
        }

        private void ribbonControl1_SelectedRibbonTabChanged(object sender, EventArgs e)
        {
            FitGrid();
        }

        private void ribbonControl1_SizeChanged(object sender, EventArgs e)
        {
            FitGrid();
        }

        private void expandableSplitter1_SplitterMoved(object sender, SplitterEventArgs e)
        {
            FitGrid();
        }

        /// <summary>
        /// Asks about unsaved edits before the window closes.
        /// </summary>
        private void frmGroupAdmin_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Without tracked edits, the form closes without asking.
            if (!isEdited) return;
            DialogResult result = MessageBox.Show(this, "Do you want to save the changes?", strTitle, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
            if (result == DialogResult.Yes)
            {
                // Save runs as if it had been clicked; a success reloads the view, which clears
                // isEdited and lets the form close.
                btnSave_Click(btnSave, EventArgs.Empty);
                // A failed save keeps the window open with the changes.
                e.Cancel = isEdited;
            }
            else if (result == DialogResult.Cancel)
            {
                // Cancel keeps the form open, while No falls through and closes, dropping the
                // edits.
                e.Cancel = true;
            }
        }

        private void btnExit_Click(object sender, EventArgs e)
        {
            // Close goes through frmGroupAdmin_FormClosing, so unsaved edits are asked about here
            // too.
            Close();
        }

        #endregion
    }
}
