// Stands in for the Krypton toolkit: the enumerations the code base names.
using System;

namespace ComponentFactory.Krypton.Toolkit
{
    public enum LabelStyle { NormalControl, NormalPanel, TitleControl, TitlePanel, AlternateControl, AlternatePanel, BoldControl, BoldPanel, ItalicControl, ItalicPanel, SealedPanel, SuperTip, PanelCaption }

    public enum PaletteBackStyle
    {
        ButtonStandalone, ButtonAlternate, ButtonLowProfile, ButtonCommon, ButtonCommonAlternate, ButtonListItem,
        ContextMenuSeparator, ControlClient, ControlRibbon, ControlToolTip, FormCheckBuffer, GridBackgroundList,
        GridHeaderColumnList, HeaderAPI, HeaderAPI2, HeaderSecondary, InputControlFormLowProfile, InputControlRibbon,
        InputControlStandalone, PanelAlternate, PanelBreadCrumb, PanelClient, TextLabelInherit
    }

    public enum PaletteContentStyle
    {
        ButtonStandalone, ButtonAlternate, ButtonButtonSpec, ButtonCheckItem, ButtonCommand, ButtonCommon, ButtonInputControl,
        ButtonLowProfile, ButtonNavigatorStack, ButtonSplitSecondary, ButtonStandaloneProfile, HeaderForm, ItemGalleryText,
        LabelAlternatePanel, LabelItalicMediumGrey, LabelNormalControl, LabelNormalStatus, LabelPanelCaption, LabelSmaller, LabelSuperTip
    }

    public enum PaletteState { Normal, Disabled, Tracking, Pressed, CheckedNormal, CheckedTracking }
    public enum PaletteRelativeAlign { Inherit, Near, Center, Far }
    [Flags] public enum PaletteDrawBorders { Inherit = 16, None = 0, Top = 1, Bottom = 2, Left = 4, Right = 8, All = 15 }
    public enum PaletteImageStyle { Inherit, CenterMiddle, Tile }
    public enum PaletteColorStyle { Inherit, Solid, Linear, HighlightForm, SolidVerticalLowProfile }
    public enum PaletteTextHint { Inherit, AntiAlias }
    public enum PaletteTextTrim { Inherit, Hide }
    public enum PaletteRectangleAlign { Inherit, Local }
    public enum InheritBool { Inherit, True, False }
    public enum PaletteMode { Global, ProfessionalSystem, ProfessionalOffice2003, Office2007Blue, Office2007Silver, Office2007Black, Office2010Blue, Office2010Silver, Office2010Black, SparkleBlue, Custom }
    public enum PaletteModeManager { ProfessionalSystem, ProfessionalOffice2003, Office2007Blue, Office2007Silver, Office2007Black, Office2010Blue, Office2010Silver, Office2010Black, SparkleBlue, Custom }
    public enum PaletteButtonStyle { Inherit, Standalone, LowProfile, NavigatorOverflow }
    public enum PaletteButtonSpecStyle { Generic, DropDown, FormMaximise, FormRestore, CustomStandalone4 }
    public enum ButtonEnabled { Container, True, False }
    public enum ButtonCheckState { NotCheckButton, Unchecked, Checked }
    public enum ButtonStyle { Standalone, Alternate, LowProfile }
    public enum HeaderStyle { Primary, Secondary, Form }
    public enum SeparatorStyle { LowProfile, HighProfile }
    public enum VisualOrientation { Top, Bottom, Left, Right }
    public enum GridStyle { List, Sheet }
    public enum DataGridViewStyle { List, Sheet }
    public enum ColorScheme { None, OfficeStandard, OfficeThemes }
    public enum KryptonContextMenuPositionH { After, Before, Left, Right }
    public enum KryptonContextMenuPositionV { Above, Below, Top, Bottom }
}
