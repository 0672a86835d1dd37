// Stand-in for DevComponents DotNetBar's SuperTabControl (SuperTabControl, SuperTabItem,
// SuperTabControlPanel, SuperTabControlBox, SuperTabStripSelectedTabChangingEventArgs; not served
// by any registry) and its TextBoxX: the called members only, over WinForms. The control shows its
// tabs as buttons along its top; a click (or setting SelectedTab or SelectedTabIndex) raises
// SelectedTabChanging with the tab left and the tab chosen, and unless the handler cancels, selects
// the tab and shows the control attached to it (the panels fill the rest of the control).
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class SuperTabItem : BaseItem
    {
        public Control AttachedControl { get; set; }
        public bool GlobalItem { get; set; }
    }

    public class SuperTabControlPanel : Panel
    {
        public SuperTabItem TabItem { get; set; }
    }

    /// <summary>The close and menu boxes at the end of the tab strip; kept, not shown.</summary>
    public class SuperTabControlBox : BaseItem
    {
        public SuperTabControlBox()
        {
            CloseBox = new BaseItem();
            MenuBox = new BaseItem();
        }

        public BaseItem CloseBox { get; private set; }
        public BaseItem MenuBox { get; private set; }
    }

    public class SuperTabStripSelectedTabChangingEventArgs : CancelEventArgs
    {
        public SuperTabStripSelectedTabChangingEventArgs(BaseItem oldValue, BaseItem newValue)
        {
            OldValue = oldValue;
            NewValue = newValue;
        }

        public BaseItem OldValue { get; private set; }
        public BaseItem NewValue { get; private set; }
    }

    public class SuperTabControl : ContainerControl, ISupportInitialize
    {
        private const int StripHeight = 22;
        private readonly FlowLayoutPanel strip = new FlowLayoutPanel();
        private readonly Dictionary<SuperTabItem, Button> buttons = new Dictionary<SuperTabItem, Button>();
        private SuperTabItem selected;
        private int selectedIndex = -1;
        private bool initializing;
        private Font tabFont, selectedTabFont;

        public SuperTabControl()
        {
            ControlBox = new SuperTabControlBox();
            Tabs = new SubItemsCollection();
            Tabs.Changed += (s, e) => { if (!initializing) ShowTabs(); };
            Padding = new Padding(0, StripHeight, 0, 0);
            strip.Bounds = new Rectangle(0, 0, Width, StripHeight);
            strip.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
            strip.WrapContents = false;
            strip.Margin = Padding.Empty;
            Controls.Add(strip);
        }

        public SuperTabControlBox ControlBox { get; private set; }
        public SubItemsCollection Tabs { get; private set; }
        public bool ReorderTabsEnabled { get; set; }

        public event EventHandler<SuperTabStripSelectedTabChangingEventArgs> SelectedTabChanging;

        public Font TabFont
        {
            get { return tabFont ?? Font; }
            set { tabFont = value; ShowTabs(); }
        }

        public Font SelectedTabFont
        {
            get { return selectedTabFont ?? TabFont; }
            set { selectedTabFont = value; ShowTabs(); }
        }

        public SuperTabItem SelectedTab
        {
            get { return selected; }
            set { Select(value); }
        }

        public int SelectedTabIndex
        {
            get { return selected != null ? Tabs.IndexOf(selected) : selectedIndex; }
            set
            {
                selectedIndex = value;
                if (!initializing && value >= 0 && value < Tabs.Count) Select(Tabs[value] as SuperTabItem);
            }
        }

        public void BeginInit()
        {
            initializing = true;
        }

        /// <summary>Selects the tab the designer named, without raising SelectedTabChanging.</summary>
        public void EndInit()
        {
            initializing = false;
            if (selected == null && Tabs.Count > 0)
                selected = Tabs[selectedIndex >= 0 && selectedIndex < Tabs.Count ? selectedIndex : 0] as SuperTabItem;
            ShowTabs();
        }

        private void Select(SuperTabItem tab)
        {
            if (tab == selected) return;
            if (selected != null && !initializing)
            {
                SuperTabStripSelectedTabChangingEventArgs e = new SuperTabStripSelectedTabChangingEventArgs(selected, tab);
                if (SelectedTabChanging != null) SelectedTabChanging(this, e);
                if (e.Cancel) return;
            }
            selected = tab;
            ShowTabs();
        }

        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);
            strip.Width = Width;
        }

        /// <summary>One button per visible tab, the selected one in the selected font; only the
        /// selected tab's attached control is shown. The buttons live as long as their tabs, so a
        /// click's handler may select another tab.</summary>
        private void ShowTabs()
        {
            foreach (BaseItem item in Tabs)
            {
                SuperTabItem tab = item as SuperTabItem;
                if (tab == null) continue;
                Button b;
                if (!buttons.TryGetValue(tab, out b))
                {
                    b = new Button();
                    b.FlatStyle = FlatStyle.Flat;
                    b.AutoSize = true;
                    b.Margin = new Padding(1, 0, 1, 0);
                    b.Height = StripHeight;
                    b.Click += (s, e) => Select(tab);
                    buttons.Add(tab, b);
                    strip.Controls.Add(b);
                }
                b.Text = tab.Text;
                b.Visible = tab.Visible;
                b.FlatAppearance.BorderSize = tab == selected ? 1 : 0;
                b.BackColor = tab == selected ? SystemColors.Window : SystemColors.Control;
                b.Font = tab == selected ? SelectedTabFont : TabFont;
            }
            foreach (BaseItem item in Tabs)
            {
                SuperTabItem tab = item as SuperTabItem;
                if (tab != null && tab != selected && tab.AttachedControl != null && (selected == null || tab.AttachedControl != selected.AttachedControl))
                    tab.AttachedControl.Visible = false;
            }
            if (selected != null && selected.AttachedControl != null)
            {
                selected.AttachedControl.Visible = true;
                selected.AttachedControl.BringToFront();
            }
        }
    }
}

namespace DevComponents.DotNetBar.Controls
{
    public class TextBoxX : TextBox
    {
        public TextBoxX()
        {
            Border = new ElementStyle();
        }

        public ElementStyle Border { get; private set; }
    }

    public partial class GroupPanel
    {
        public ElementStyle BackgroundStyle { get; private set; } = new ElementStyle();
        public bool DrawTitleBox { get; set; }
    }
}
