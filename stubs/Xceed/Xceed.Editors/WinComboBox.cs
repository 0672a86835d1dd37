// Stand-in for Xceed.Editors.WinComboBox (Xceed Editors, not served by any registry): the called
// members only. Each item is a row of column values; the first value is the one shown and chosen.
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Xceed.Editors
{
    public class WinComboBox : Control
    {
        public WinComboBox()
        {
            Items = new ComboBoxItemList();
        }

        public ComboBoxItemList Items { get; private set; }
        public Size DropDownSize { get; set; }
    }

    public class ComboBoxItemList : List<object[]>
    {
        /// <summary>The first value of each item: what the combo shows and puts in the cell.</summary>
        public List<object> FirstValues()
        {
            List<object> values = new List<object>();
            foreach (object[] item in this)
                if (item != null && item.Length > 0) values.Add(item[0]);
            return values;
        }
    }
}
