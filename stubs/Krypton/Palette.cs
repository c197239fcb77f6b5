// Stands in for the Krypton toolkit: palettes and the state holders that carry colours, fonts and borders.
// One palette built on the system colours; a palette set as the global one gives panels and buttons
// the back colours its panel, button and header styles set.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class PaletteLayoutEventArgs : EventArgs { }

    public interface IPalette
    {
        KryptonColorTable ColorTable { get; }
        Color GetBackColor1(PaletteBackStyle style, PaletteState state);
        Color GetBackColor2(PaletteBackStyle style, PaletteState state);
        Color GetContentShortTextColor1(PaletteContentStyle style, PaletteState state);
        Font GetContentShortTextFont(PaletteContentStyle style, PaletteState state);
        Font GetContentLongTextFont(PaletteContentStyle style, PaletteState state);
        event EventHandler<PaletteLayoutEventArgs> PalettePaint;
    }

    public class KryptonColorTable : ProfessionalColorTable
    {
        public virtual Color MenuItemText { get { return SystemColors.MenuText; } }
        public override Color ButtonCheckedGradientMiddle { get { return SystemColors.Highlight; } }
    }

    public class PaletteBack
    {
        public Color Color1 { get; set; } = Color.Empty;
        public Color Color2 { get; set; } = Color.Empty;
        public PaletteColorStyle ColorStyle { get; set; }
        public Image Image { get; set; }
        public PaletteImageStyle ImageStyle { get; set; }
        public PaletteRectangleAlign ImageAlign { get; set; }
        public InheritBool Draw { get; set; }

        public Color GetBackColor1(PaletteState state)
        {
            return Color1.IsEmpty ? SystemColors.Control : Color1;
        }
    }

    public class PaletteBorder
    {
        public Color Color1 { get; set; } = Color.Empty;
        public Color Color2 { get; set; } = Color.Empty;
        public PaletteDrawBorders DrawBorders { get; set; } = PaletteDrawBorders.Inherit;
        public int Width { get; set; } = -1;
        public int Rounding { get; set; } = -1;
        public PaletteImageStyle ImageStyle { get; set; }
        public InheritBool Draw { get; set; }
    }

    public class PaletteContentText
    {
        public Font Font { get; set; }
        public Color Color1 { get; set; } = Color.Empty;
        public Color Color2 { get; set; } = Color.Empty;
        public PaletteRelativeAlign TextH { get; set; }
        public PaletteRelativeAlign TextV { get; set; }
        public PaletteTextHint Hint { get; set; }
        public PaletteTextTrim Trim { get; set; }
        public PaletteImageStyle ImageStyle { get; set; }
        public PaletteRelativeAlign MultiLineH { get; set; }
    }

    public class PaletteImage
    {
        public PaletteRelativeAlign ImageH { get; set; }
        public PaletteRelativeAlign ImageV { get; set; }
    }

    public class PaletteContent
    {
        public PaletteContentText ShortText { get; } = new PaletteContentText();
        public PaletteContentText LongText { get; } = new PaletteContentText();
        public PaletteImage Image { get; } = new PaletteImage();
        public Padding Padding { get; set; } = new Padding(-1);
    }

    public class PaletteTriple
    {
        public PaletteBack Back { get; } = new PaletteBack();
        public PaletteBorder Border { get; } = new PaletteBorder();
        public PaletteContent Content { get; } = new PaletteContent();
    }

    /// <summary>Colours and fonts that every control of this stand-in reads: the system's own.</summary>
    public class KryptonPalette : Component, IPalette
    {
        public KryptonPalette() { }
        public KryptonPalette(IContainer container) { container?.Add(this); }

        public PaletteMode BasePaletteMode { get; set; } = PaletteMode.ProfessionalSystem;
        public KryptonColorTable ColorTable { get; } = new KryptonColorTable();
        public ButtonStyles ButtonStyles { get; } = new ButtonStyles();
        public HeaderStyles HeaderStyles { get; } = new HeaderStyles();
        public PanelStyles PanelStyles { get; } = new PanelStyles();

#pragma warning disable 67
        public event EventHandler<PaletteLayoutEventArgs> PalettePaint;
#pragma warning restore 67

        /// <summary>The back colour this palette's own styles give the style; empty where they give none.</summary>
        internal Color StyleBack(PaletteBackStyle style)
        {
            switch (style)
            {
                case PaletteBackStyle.PanelClient: return PanelStyles.PanelClient.StateCommon.Color1;
                case PaletteBackStyle.PanelAlternate: return PanelStyles.PanelAlternate.StateCommon.Color1;
                case PaletteBackStyle.ButtonStandalone: return ButtonStyles.ButtonStandalone.StateCommon.Back.Color1;
                case PaletteBackStyle.ButtonAlternate: return ButtonStyles.ButtonAlternate.StateCommon.Back.Color1;
                case PaletteBackStyle.HeaderSecondary: return HeaderStyles.HeaderSecondary.StateCommon.Back.Color1;
            }
            return Color.Empty;
        }

        /// <summary>The global palette's own colour for the style, or empty.</summary>
        internal static Color GlobalStyleBack(PaletteBackStyle style)
        {
            KryptonPalette palette = KryptonManager.CurrentGlobalPalette as KryptonPalette;
            return palette == null ? Color.Empty : palette.StyleBack(style);
        }

        public virtual Color GetBackColor1(PaletteBackStyle style, PaletteState state)
        {
            if (state == PaletteState.Disabled) return SystemColors.Control;
            if (!StyleBack(style).IsEmpty) return StyleBack(style);
            switch (style)
            {
                case PaletteBackStyle.InputControlStandalone:
                case PaletteBackStyle.InputControlRibbon:
                case PaletteBackStyle.InputControlFormLowProfile:
                case PaletteBackStyle.GridBackgroundList:
                case PaletteBackStyle.ControlClient:
                    return SystemColors.Window;
                case PaletteBackStyle.HeaderAPI:
                case PaletteBackStyle.HeaderAPI2:
                case PaletteBackStyle.HeaderSecondary:
                case PaletteBackStyle.GridHeaderColumnList:
                    return SystemColors.ControlDark;
                case PaletteBackStyle.ControlToolTip:
                    return SystemColors.Info;
                case PaletteBackStyle.PanelAlternate:
                    return SystemColors.ControlDarkDark;
            }
            if (state == PaletteState.Tracking || state == PaletteState.CheckedTracking) return SystemColors.ControlLight;
            if (state == PaletteState.Pressed || state == PaletteState.CheckedNormal) return SystemColors.ControlDark;
            return SystemColors.Control;
        }

        public virtual Color GetBackColor2(PaletteBackStyle style, PaletteState state)
        {
            return ControlPaint.Light(GetBackColor1(style, state));
        }

        public virtual Color GetContentShortTextColor1(PaletteContentStyle style, PaletteState state)
        {
            if (state == PaletteState.Disabled) return SystemColors.GrayText;
            return style == PaletteContentStyle.LabelItalicMediumGrey ? SystemColors.GrayText : SystemColors.ControlText;
        }

        public virtual Font GetContentShortTextFont(PaletteContentStyle style, PaletteState state)
        {
            return SystemFonts.DefaultFont ?? Control.DefaultFont;
        }

        public virtual Font GetContentLongTextFont(PaletteContentStyle style, PaletteState state)
        {
            return GetContentShortTextFont(style, state);
        }
    }

    public class KryptonPaletteButtonStyle { public PaletteTriple StateCommon { get; } = new PaletteTriple(); public PaletteTriple StateDisabled { get; } = new PaletteTriple(); public PaletteTriple StateTracking { get; } = new PaletteTriple(); public PaletteTriple OverrideFocus { get; } = new PaletteTriple(); public PaletteTriple OverrideDefault { get; } = new PaletteTriple(); }
    public class ButtonStyles
    {
        public KryptonPaletteButtonStyle ButtonStandalone { get; } = new KryptonPaletteButtonStyle();
        public KryptonPaletteButtonStyle ButtonAlternate { get; } = new KryptonPaletteButtonStyle();
        public KryptonPaletteButtonStyle ButtonCustom1 { get; } = new KryptonPaletteButtonStyle();
        public KryptonPaletteButtonStyle ButtonCalendarDay { get; } = new KryptonPaletteButtonStyle();
        public KryptonPaletteButtonStyle ButtonBreadCrumb { get; } = new KryptonPaletteButtonStyle();
    }
    public class KryptonPaletteHeaderStyle { public PaletteTriple StateCommon { get; } = new PaletteTriple(); }
    public class HeaderStyles
    {
        public KryptonPaletteHeaderStyle HeaderCalendar { get; } = new KryptonPaletteHeaderStyle();
        public KryptonPaletteHeaderStyle HeaderDockActive { get; } = new KryptonPaletteHeaderStyle();
        public KryptonPaletteHeaderStyle HeaderDockInactive { get; } = new KryptonPaletteHeaderStyle();
        public KryptonPaletteHeaderStyle HeaderPrimary { get; } = new KryptonPaletteHeaderStyle();
        public KryptonPaletteHeaderStyle HeaderSecondary { get; } = new KryptonPaletteHeaderStyle();
    }
    public class KryptonPalettePanelStyle { public PaletteBack StateCommon { get; } = new PaletteBack(); }
    public class PanelStyles
    {
        public KryptonPalettePanelStyle PanelAlternate { get; } = new KryptonPalettePanelStyle();
        public KryptonPalettePanelStyle PanelClient { get; } = new KryptonPalettePanelStyle();
        public KryptonPalettePanelStyle PanelCustom1 { get; } = new KryptonPalettePanelStyle();
        public KryptonPalettePanelStyle PanelRibbonInactive { get; } = new KryptonPalettePanelStyle();
    }

    /// <summary>Redirects palette requests to a target palette.</summary>
    public class PaletteRedirect
    {
        public IPalette Target { get; set; }
    }

    /// <summary>Holds the global palette; setting it raises GlobalPaletteChanged and repaints the open forms.</summary>
    public class KryptonManager : Component
    {
        private static readonly KryptonPalette _system = new KryptonPalette();
        private static IPalette _global;

        public KryptonManager() { }

        public static event EventHandler GlobalPaletteChanged;

        public static IPalette CurrentGlobalPalette { get { return _global ?? _system; } }

        public static IPalette GetPaletteForMode(PaletteMode mode) { return _system; }

        public IPalette GlobalPalette
        {
            get { return _global; }
            set
            {
                _global = value;
                GlobalPaletteChanged?.Invoke(this, EventArgs.Empty);
                foreach (Form form in Application.OpenForms) form.Refresh();
            }
        }

        public PaletteModeManager GlobalPaletteMode { get; set; } = PaletteModeManager.ProfessionalSystem;
    }
}
