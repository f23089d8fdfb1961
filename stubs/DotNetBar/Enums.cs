// Stand-in for DevComponents DotNetBar: the style and layout enumerations the suite's designers set.
namespace DevComponents.DotNetBar
{
    public enum eCornerType { Inherit, Square, Rounded, Diagonal }
    public enum eDotNetBarStyle { OfficeXP, Office2003, VS2005, Office2007, Office2010, Windows7, StyleManagerControlled, Metro, VS2010, Office2013, OfficeMobile2014, Office2016 }
    public enum eStyle { Office2007Blue, Office2007Silver, Office2007Black, Office2007VistaGlass, Office2010Silver, Office2010Blue, Office2010Black, Windows7Blue, VisualStudio2010Blue, Metro, Office2013, VisualStudio2012Light, VisualStudio2012Dark, Office2016 }
    /// <summary>
    /// DotNetBar's eShortcut also has letter, Alt and Shift combinations, which this stub does not
    /// define, so its member values need not match the library's.
    /// </summary>
    public enum eShortcut { None, F1, F2, F3, F4, F5, F6, F7, F8, F9, F10, F11, F12, CtrlF1, CtrlF2, CtrlF3, CtrlF4, CtrlF5, CtrlF6, CtrlF7, CtrlF8, CtrlF9, CtrlF10, CtrlF11, CtrlF12 }
    public enum eColorSchemePart { None, BarBackground, BarBackground2, BarDockedBorder, ItemText, ItemHotBackground, ItemHotBackground2, ItemPressedBackground, ItemPressedBackground2, PanelBackground, PanelBackground2, PanelBorder, PanelText, MenuBackground, ItemCheckedBackground }
    public enum eBorderType { None, Sunken, Raised, Etched, Bump, SingleLine, DoubleLine, RaisedInner }
    public enum eStyleBorderType { None, Solid, Dash, Dot, DashDot, DashDotDot, Double, Etched }
    public enum eBorderSide { None = 0, Left = 1, Right = 2, Top = 4, Bottom = 8, All = 15 }
    public enum eButtonStyle { Default, TextOnlyAlways, ImageAndText }
    public enum eButtonColor { None, Blue, BlueWithBackground, Magenta, MagentaWithBackground, Orange, OrangeWithBackground, Office2007WithBackground, Flat }
    public enum eCircularProgressType { Line, Dot, Donut, Spoke, Pie }
    public enum eDockSide { None, Left, Right, Top, Bottom, Document }
    public enum eDoubleClickBarBehavior { Always, Never, None }
    public enum eItemAlignment { Near, Center, Far }
    public enum eOrientation { Horizontal, Vertical }
    public enum eSplitterStyle { Default, Office2007, Mozilla }
    public enum eStyleTextAlignment { Near, Center, Far }
    public enum eTabItemColor { Default, Blue, Yellow, Green, Red, Purple, Cyan, Orange, Magenta }
    public enum eTabLayoutType { FitContainer, FixedWithNavigationBox, MultilineNoNavigationBox, MultilineWithNavigationBox }
    public enum eTooltipColor { Default, Blue, Yellow, Green, Red, Magenta, BlueMist, Lemon, Apple, Silver, Gray, Office2003, System }
}

namespace DevComponents.DotNetBar.Layout
{
    public enum eLayoutSizeType { Absolute, Percent }
}

namespace DevComponents.Editors
{
    public enum eTriggerType { Immediate, ValueCommit }
}

namespace DevComponents.AdvTree
{
    public enum eExpandButtonType { Ellipse, Rectangle, Triangle, Image }
}

namespace DevComponents.Tree
{
    public enum eCornerType { Inherit, Square, Rounded, Diagonal }
    public enum eStyleBorderType { None, Solid, Dash, Dot, DashDot, DashDotDot, Double, Etched }
    public enum eColorSchemePart { None, BarBackground, BarBackground2, BarDockedBorder, ItemText, ItemHotBackground, ItemHotBackground2, PanelBackground, PanelBackground2, PanelBorder }
    public enum eExpandButtonType { Ellipse, Rectangle, Image }
    public enum eStyleTextAlignment { Near, Center, Far }
}
