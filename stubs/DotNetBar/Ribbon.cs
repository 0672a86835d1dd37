// Stand-in for DevComponents DotNetBar's ribbon (RibbonControl, RibbonTabItem, RibbonTabItemGroup,
// RibbonPanel, RibbonBar; not served by any registry): the called members only, over WinForms.
// The ribbon shows its tabs (under their group titles) as buttons; a click selects the tab, shows
// its panel and raises SelectedRibbonTabChanged and the tab's Click. A ribbon bar shows its
// ButtonItems as buttons raising the item's Click, its hosted controls where they stand, and its
// title at the bottom.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class RibbonTabItem : ButtonItem
    {
        private bool isChecked;

        public RibbonTabItemGroup Group { get; set; }
        public RibbonPanel Panel { get; set; }

        public bool Checked
        {
            get { return isChecked; }
            set { isChecked = value; OnChanged(); }
        }
    }

    public class RibbonTabItemGroup : Component
    {
        public RibbonTabItemGroup()
        {
            Style = new ElementStyle();
        }

        public string GroupTitle { get; set; }
        public string Name { get; set; }
        public ElementStyle Style { get; private set; }
    }

    public class RibbonTabItemGroupCollection : Collection<RibbonTabItemGroup>
    {
        public void AddRange(RibbonTabItemGroup[] groups)
        {
            foreach (RibbonTabItemGroup g in groups) Add(g);
        }
    }

    /// <summary>The texts of the ribbon's own menus and dialogs.</summary>
    public class RibbonSystemText
    {
        public string MaximizeRibbonText { get; set; }
        public string MinimizeRibbonText { get; set; }
        public string QatAddItemText { get; set; }
        public string QatCustomizeMenuLabel { get; set; }
        public string QatCustomizeText { get; set; }
        public string QatDialogAddButton { get; set; }
        public string QatDialogCancelButton { get; set; }
        public string QatDialogCaption { get; set; }
        public string QatDialogCategoriesLabel { get; set; }
        public string QatDialogOkButton { get; set; }
        public string QatDialogPlacementCheckbox { get; set; }
        public string QatDialogRemoveButton { get; set; }
        public string QatPlaceAboveRibbonText { get; set; }
        public string QatPlaceBelowRibbonText { get; set; }
        public string QatRemoveItemText { get; set; }
    }

    public class RibbonPanel : Panel
    {
        public RibbonPanel()
        {
            Style = new ElementStyle();
            StyleMouseDown = new ElementStyle();
            StyleMouseOver = new ElementStyle();
        }

        public eDotNetBarStyle ColorSchemeStyle { get; set; }
        public ElementStyle Style { get; private set; }
        public ElementStyle StyleMouseDown { get; private set; }
        public ElementStyle StyleMouseOver { get; private set; }
    }

    public class RibbonControl : ContainerControl
    {
        private const int HeaderHeight = 57;
        private const int TabHeight = 24;
        private readonly Panel header = new Panel();
        private readonly Dictionary<BaseItem, Button> tabButtons = new Dictionary<BaseItem, Button>();
        private readonly Dictionary<RibbonTabItemGroup, Label> groupLabels = new Dictionary<RibbonTabItemGroup, Label>();
        private RibbonTabItem selected;

        public RibbonControl()
        {
            Items = new SubItemsCollection();
            Items.Changed += (s, e) => OnItemsChanged();
            QuickToolbarItems = new SubItemsCollection();
            TabGroups = new RibbonTabItemGroupCollection();
            SystemText = new RibbonSystemText();
            BackgroundStyle = new ElementStyle();
            // The tab strip takes the top; the docked panels fill the rest.
            Padding = new Padding(0, HeaderHeight, 0, 0);
            header.Bounds = new Rectangle(0, 0, Width, HeaderHeight);
            header.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            Controls.Add(header);
        }

        public SubItemsCollection Items { get; private set; }
        public SubItemsCollection QuickToolbarItems { get; private set; }
        public RibbonTabItemGroupCollection TabGroups { get; private set; }
        public RibbonSystemText SystemText { get; private set; }
        public ElementStyle BackgroundStyle { get; private set; }
        public bool CaptionVisible { get; set; }
        public Font KeyTipsFont { get; set; }
        public bool MouseWheelTabScrollEnabled { get; set; }
        public eDotNetBarStyle Style { get; set; }
        public int TabGroupHeight { get; set; }
        public bool TabGroupsVisible { get; set; }

        public event EventHandler SelectedRibbonTabChanged;

        /// <summary>The selected tab; setting it shows the tab's panel and hides the others.</summary>
        public RibbonTabItem SelectedRibbonTabItem
        {
            get { return selected; }
            set
            {
                if (value == selected) return;
                selected = value;
                foreach (BaseItem item in Items)
                {
                    RibbonTabItem tab = item as RibbonTabItem;
                    if (tab == null) continue;
                    if (tab != value && tab.Checked) tab.Checked = false;
                    if (tab.Panel != null) tab.Panel.Visible = tab == value;
                }
                if (value != null && !value.Checked) value.Checked = true;
                if (SelectedRibbonTabChanged != null) SelectedRibbonTabChanged(this, EventArgs.Empty);
            }
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            header.Width = Width;
        }

        private void OnItemsChanged()
        {
            RibbonTabItem check = null;
            foreach (BaseItem item in Items)
                if (item is RibbonTabItem && ((RibbonTabItem)item).Checked) check = (RibbonTabItem)item;
            if (check != null && check != selected) SelectedRibbonTabItem = check;
            BuildHeader();
        }

        /// <summary>Lays out the File button and the tabs, each group's title above its tabs. The
        /// buttons live as long as their items, so a click handler may change any item.</summary>
        private void BuildHeader()
        {
            foreach (BaseItem item in Items)
            {
                if (tabButtons.ContainsKey(item)) continue;
                Button b = new Button();
                b.FlatStyle = FlatStyle.Flat;
                b.AutoSize = true;
                b.AutoSizeMode = AutoSizeMode.GrowAndShrink;
                b.MinimumSize = new Size(0, TabHeight);
                BaseItem clicked = item;
                if (item is RibbonTabItem)
                    b.Click += (s, e) => { SelectedRibbonTabItem = (RibbonTabItem)clicked; clicked.RaiseClick(); };
                else if (item is Office2007StartButton)
                    b.Click += (s, e) => ShowStartMenu((ButtonItem)clicked, (Control)s);
                else
                    b.Click += (s, e) => clicked.RaiseClick();
                tabButtons.Add(item, b);
                header.Controls.Add(b);
            }
            foreach (Button b in tabButtons.Values) b.Visible = false;
            foreach (Label l in groupLabels.Values) l.Visible = false;
            int x = 2, y = HeaderHeight - TabHeight - 1;
            RibbonTabItemGroup lastGroup = null;
            foreach (BaseItem item in Items)
            {
                if (!item.Visible) continue;
                Button b = tabButtons[item];
                b.Visible = true;
                RibbonTabItem tab = item as RibbonTabItem;
                b.Text = item.Text;
                b.FlatAppearance.BorderSize = tab != null && tab == selected ? 1 : 0;
                b.BackColor = tab != null && tab == selected ? SystemColors.Window : SystemColors.Control;
                b.Location = new Point(x, y);
                int width = b.PreferredSize.Width;
                RibbonTabItemGroup group = tab != null ? tab.Group : null;
                if (group != null)
                {
                    Label label;
                    if (!groupLabels.TryGetValue(group, out label))
                    {
                        label = new Label();
                        label.TextAlign = ContentAlignment.MiddleCenter;
                        groupLabels.Add(group, label);
                        header.Controls.Add(label);
                    }
                    label.Text = group.GroupTitle;
                    label.BackColor = group.Style.BackColor.IsEmpty ? SystemColors.ControlDark : group.Style.BackColor;
                    label.ForeColor = group.Style.TextColor.IsEmpty ? SystemColors.ControlText : group.Style.TextColor;
                    if (group != lastGroup) label.Bounds = new Rectangle(x, y - 20, width, 18);
                    else label.Width = x + width - label.Left;
                    label.Visible = TabGroupsVisible;
                }
                lastGroup = group;
                x += width + 2;
            }
        }

        /// <summary>The File menu: the buttons found among the start button's sub-items.</summary>
        private static void ShowStartMenu(ButtonItem start, Control at)
        {
            ContextMenuStrip menu = new ContextMenuStrip();
            AddMenuItems(menu, start.SubItems);
            menu.Show(at, new Point(0, at.Height));
        }

        private static void AddMenuItems(ContextMenuStrip menu, SubItemsCollection items)
        {
            foreach (BaseItem item in items)
            {
                if (!item.Visible) continue;
                if (item is ButtonItem)
                {
                    BaseItem clicked = item;
                    menu.Items.Add(item.Text, ((ButtonItem)item).Picture, (s, e) => clicked.RaiseClick());
                }
                AddMenuItems(menu, item.SubItems);
            }
        }
    }

    public class RibbonBar : ContainerControl
    {
        private const int TitleHeight = 16;
        private readonly Dictionary<ButtonItem, Button> buttons = new Dictionary<ButtonItem, Button>();

        public RibbonBar()
        {
            Items = new SubItemsCollection();
            Items.Changed += (s, e) => BuildButtons();
            BackgroundStyle = new ElementStyle();
            BackgroundMouseOverStyle = new ElementStyle();
            TitleStyle = new ElementStyle();
            TitleStyleMouseOver = new ElementStyle();
        }

        public SubItemsCollection Items { get; private set; }
        public ElementStyle BackgroundStyle { get; private set; }
        public ElementStyle BackgroundMouseOverStyle { get; private set; }
        public ElementStyle TitleStyle { get; private set; }
        public ElementStyle TitleStyleMouseOver { get; private set; }
        public bool AutoOverflowEnabled { get; set; }
        public bool ContainerControlProcessDialogKey { get; set; }
        public bool DragDropSupport { get; set; }
        public string LicenseKey { get; set; }
        public bool ResizeItemsToFit { get; set; }
        public eDotNetBarStyle Style { get; set; }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            BuildButtons();
            Invalidate();
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            Rectangle title = new Rectangle(0, Height - TitleHeight, Width, TitleHeight);
            TextRenderer.DrawText(e.Graphics, Text, Font, title, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
            ControlPaint.DrawBorder(e.Graphics, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid);
        }

        /// <summary>Places a button for each visible ButtonItem: top-level items side by side,
        /// the items of a vertical container stacked in one column; the columns share the bar's
        /// width. The buttons live as long as their items, so a click handler may change any item.</summary>
        private void BuildButtons()
        {
            foreach (Button b in buttons.Values) b.Visible = false;
            List<List<ButtonItem>> columns = new List<List<ButtonItem>>();
            foreach (BaseItem item in Items)
            {
                if (!item.Visible) continue;
                if (item is ButtonItem)
                    columns.Add(new List<ButtonItem> { (ButtonItem)item });
                else if (item is ItemContainer && ((ItemContainer)item).LayoutOrientation == eOrientation.Vertical)
                {
                    List<ButtonItem> stack = new List<ButtonItem>();
                    foreach (BaseItem sub in item.SubItems)
                        if (sub is ButtonItem && sub.Visible) stack.Add((ButtonItem)sub);
                    if (stack.Count > 0) columns.Add(stack);
                }
            }
            if (columns.Count == 0) return;
            int height = Math.Max(Height - TitleHeight - 4, 20);
            int width = Math.Max((Width - 4) / columns.Count - 2, 30);
            for (int c = 0; c < columns.Count; c++)
                for (int i = 0; i < columns[c].Count; i++)
                    PlaceButton(columns[c][i], 3 + c * (width + 2), 2 + i * height / columns[c].Count, width, height / columns[c].Count);
        }

        private void PlaceButton(ButtonItem item, int x, int y, int width, int height)
        {
            Button b;
            if (!buttons.TryGetValue(item, out b))
            {
                b = new Button();
                b.Click += (s, e) => item.RaiseClick();
                buttons.Add(item, b);
                Controls.Add(b);
            }
            b.Text = item.Text;
            b.Image = height >= 48 ? item.Picture : null;
            b.TextImageRelation = item.ImagePosition == eImagePosition.Top ? TextImageRelation.ImageAboveText : TextImageRelation.ImageBeforeText;
            b.Bounds = new Rectangle(x, y, width, height);
            b.Visible = true;
        }
    }
}
