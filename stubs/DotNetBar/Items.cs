// Stand-in for DevComponents DotNetBar's items (BaseItem, ButtonItem, ItemContainer,
// ControlContainerItem, LabelItem, QatCustomizeItem, Office2007StartButton; not served by any
// registry): the called members only. Items are not controls; the RibbonControl and RibbonBar that
// hold them show them as WinForms buttons and raise the item's Click.
using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevComponents.DotNetBar
{
    public class BaseItem : Component
    {
        private string text;
        private bool visible = true;

        public BaseItem()
        {
            SubItems = new SubItemsCollection();
            SubItems.Changed += (s, e) => OnChanged();
        }

        public string Name { get; set; }
        public object Tag { get; set; }
        public SubItemsCollection SubItems { get; private set; }

        public string Text
        {
            get { return text; }
            set { text = value; OnChanged(); }
        }

        public bool Visible
        {
            get { return visible; }
            set { visible = value; OnChanged(); }
        }

        public event EventHandler Click;

        /// <summary>Raises Click, as a mouse click on the item does.</summary>
        public void RaiseClick()
        {
            if (Click != null) Click(this, EventArgs.Empty);
        }

        /// <summary>Raised when something shown of the item changes, so its host redraws it.</summary>
        internal event EventHandler Changed;

        protected void OnChanged()
        {
            if (Changed != null) Changed(this, EventArgs.Empty);
        }
    }

    public class SubItemsCollection : Collection<BaseItem>
    {
        internal event EventHandler Changed;

        public void AddRange(BaseItem[] items)
        {
            foreach (BaseItem item in items) Add(item);
        }

        protected override void InsertItem(int index, BaseItem item)
        {
            base.InsertItem(index, item);
            item.Changed += OnItemChanged;
            OnItemChanged(item, EventArgs.Empty);
        }

        protected override void RemoveItem(int index)
        {
            this[index].Changed -= OnItemChanged;
            base.RemoveItem(index);
            OnItemChanged(this, EventArgs.Empty);
        }

        protected override void ClearItems()
        {
            foreach (BaseItem item in this) item.Changed -= OnItemChanged;
            base.ClearItems();
            OnItemChanged(this, EventArgs.Empty);
        }

        private void OnItemChanged(object sender, EventArgs e)
        {
            if (Changed != null) Changed(sender, e);
        }
    }

    public class ButtonItem : BaseItem
    {
        public eButtonStyle ButtonStyle { get; set; }
        public eButtonColor ColorTable { get; set; }
        public Icon Icon { get; set; }
        public Image Image { get; set; }
        public int ImagePaddingHorizontal { get; set; }
        public int ImagePaddingVertical { get; set; }
        public eImagePosition ImagePosition { get; set; }
        public bool SplitButton { get; set; }
        public int SubItemsExpandWidth { get; set; }

        /// <summary>The picture shown on the button: the icon, else the image.</summary>
        internal Image Picture
        {
            get { return Icon != null ? Icon.ToBitmap() : Image; }
        }
    }

    /// <summary>The ribbon's File button: shows its sub-items' buttons as a menu.</summary>
    public class Office2007StartButton : ButtonItem
    {
        public bool AutoExpandOnClick { get; set; }
        public bool CanCustomize { get; set; }
        public eHotTrackingStyle HotTrackingStyle { get; set; }
        public Size ImageFixedSize { get; set; }
        public bool ShowSubItems { get; set; }
    }

    public class QatCustomizeItem : BaseItem
    {
    }

    public class LabelItem : BaseItem
    {
    }

    /// <summary>Groups items; a vertical container stacks its items in its host.</summary>
    public class ItemContainer : BaseItem
    {
        public ItemContainer()
        {
            BackgroundStyle = new ElementStyle();
            TitleStyle = new ElementStyle();
            TitleMouseOverStyle = new ElementStyle();
        }

        public ElementStyle BackgroundStyle { get; private set; }
        public ElementStyle TitleStyle { get; private set; }
        public ElementStyle TitleMouseOverStyle { get; private set; }
        public eHorizontalItemsAlignment HorizontalItemAlignment { get; set; }
        public int ItemSpacing { get; set; }
        public eOrientation LayoutOrientation { get; set; }
        public Size MinimumSize { get; set; }
    }

    /// <summary>Hosts a control in its container; the control stays where the designer put it.</summary>
    public class ControlContainerItem : BaseItem
    {
        public bool AllowItemResize { get; set; }
        public Control Control { get; set; }
        public eMenuVisibility MenuVisibility { get; set; }
    }
}
