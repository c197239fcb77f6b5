/*
 * Exposes an easter egg with the key "448" that re-themes the application's Krypton controls.
 * Initialize needs a non-null form. It then creates a KryptonManager and installs a PantonePalette
 * as its global palette in Custom mode. The palette starts from the ProfessionalSystem base and
 * overrides the back and border colors of several button, header and panel styles. Dispose only
 * drops the reference to the manager.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.EasterEgg.Pantone
{
    /// <summary>
    /// Pantone 448 - Wasteland
    /// Theme for Application
    /// </summary>
    internal class Pantone : IEasterEgg, IDisposable
    {
        /// <summary>
        /// Holds the global palette. It is null until Initialize succeeds, and null again after
        /// Dispose.
        /// </summary>
        KryptonManager kManager = null;
        string key = "448";

        public string Key { get => key; }

        #region Events and Delegate definion
        /// <summary>
        /// Delegation used by the library to request data to the caller
        /// </summary>
        public event RefreshRequest OnRefreshRequest;
        #endregion

        public Pantone() { }
        /// <summary>
        /// Returns true once the palette is installed; the form is only null-checked and not
        /// otherwise used here. A second call builds a new manager and palette and replaces the
        /// field.
        /// </summary>
        public bool Initialize(Form form)
        {
            bool result = false;

            // Caller has to provide the form for form id, key and plugin finding!
            // Return false if can not.
            if (form == null)
            {
                return result;
            }

            kManager = new KryptonManager();
            KryptonPalette palette = new PantonePalette();
            // A GlobalPalette together with Custom mode makes this palette apply to Krypton
            // controls across the application.
            kManager.GlobalPalette = palette;
            kManager.GlobalPaletteMode = PaletteModeManager.Custom;
            result = true;
            return result;
        }
        /// <summary>
        /// Only clears the field; nothing else is released here.
        /// </summary>
        public void Dispose()
        {
            if (kManager == null) return;
            kManager = null;
        }
    }

    /// <summary>
    /// 448 Pantone CMYK colors
    /// 
    /// http://kb.componentfactory.com/visuals/toolkit/krypton_style.php
    /// </summary>
    class PantonePalette : KryptonPalette
    {
        /// <summary>
        /// Both constructors call SetPalette, so the palette is styled whether or not a container
        /// is supplied.
        /// </summary>
        public PantonePalette() : base()
        {
            SetPalette();
        }
        public PantonePalette(System.ComponentModel.IContainer container) : base(container)
        {
            SetPalette();
        }
        void SetPalette()
        {
            // Any style not set below keeps its ProfessionalSystem look.
            this.BasePaletteMode = PaletteMode.ProfessionalSystem;

            this.ButtonStyles.ButtonStandalone.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);
            // The border is 32 lower in every channel than the back color: (74,65,42) becomes
            // (42,33,10).
            this.ButtonStyles.ButtonStandalone.StateCommon.Border.Color1 = Color.FromArgb(42, 33, 10);

            this.ButtonStyles.ButtonCalendarDay.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);
            this.ButtonStyles.ButtonCalendarDay.StateCommon.Border.Color1 = Color.FromArgb(42, 33, 10);

            this.ButtonStyles.ButtonAlternate.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);
            this.ButtonStyles.ButtonAlternate.StateCommon.Border.Color1 = Color.FromArgb(42, 33, 10);

            this.ButtonStyles.ButtonBreadCrumb.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);

            this.ButtonStyles.ButtonCustom1.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);

            this.HeaderStyles.HeaderCalendar.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);

            this.HeaderStyles.HeaderDockActive.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);

            this.HeaderStyles.HeaderDockInactive.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);

            this.HeaderStyles.HeaderPrimary.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);
            // Color2 matches Color1, so a two-color header fill shows a single color.
            this.HeaderStyles.HeaderPrimary.StateCommon.Back.Color2 = Color.FromArgb(74, 65, 42);

            this.HeaderStyles.HeaderSecondary.StateCommon.Back.Color1 = Color.FromArgb(74, 65, 42);
            this.HeaderStyles.HeaderSecondary.StateCommon.Back.Color2 = Color.FromArgb(74, 65, 42);

            // Panel styles take the color directly on StateCommon, not through a Back property.
            this.PanelStyles.PanelAlternate.StateCommon.Color1 = Color.FromArgb(74, 65, 42);
            this.PanelStyles.PanelClient.StateCommon.Color1 = Color.FromArgb(74, 65, 42);
            this.PanelStyles.PanelCustom1.StateCommon.Color1 = Color.FromArgb(74, 65, 42);
            this.PanelStyles.PanelRibbonInactive.StateCommon.Color1 = Color.FromArgb(74, 65, 42);
        }
    }
}
