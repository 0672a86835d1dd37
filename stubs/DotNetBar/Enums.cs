// Stand-in for the enumerations of DevComponents DotNetBar (not served by any registry) that the
// ribbon forms set: only the values they name, plus a default first value.
namespace DevComponents.DotNetBar
{
    public enum eCornerType { Inherit, Square, Rounded }
    public enum eButtonStyle { Default, ImageAndText }
    public enum eButtonColor { Orange, OrangeWithBackground, Magenta, BlueWithBackground }
    public enum eColorSchemePart
    {
        None, BarBackground, ItemCheckedBackground, ItemPressedBackground2, ItemText,
        PanelBackground, PanelBackground2, PanelBorder, PanelText
    }
    public enum eDotNetBarStyle { Office2007, Office2010Silver, StyleManagerControlled }
    public enum eHorizontalItemsAlignment { Left, Center }
    public enum eHotTrackingStyle { Default, Image }
    public enum eImagePosition { Left, Top }
    public enum eMenuVisibility { VisibleAlways }
    public enum eOrientation { Horizontal, Vertical }
    public enum eSplitterStyle { Office2007, Office2010 }
    public enum eStyle { Office2007Blue, OfficeMobile2014 }
    public enum eStyleBorderType { None, Solid }
    public enum eStyleTextAlignment { Near, Center }
}
