// Stands in for the Krypton toolkit: the context menu with its items, headings, separators and colour columns,
// shown as a Windows Forms context menu strip.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace ComponentFactory.Krypton.Toolkit
{
    public class ColorEventArgs : EventArgs
    {
        public ColorEventArgs(Color color) { Color = color; }
        public Color Color { get; }
    }

    public abstract class KryptonContextMenuItemBase : Component
    {
        public bool Visible { get; set; } = true;
        internal abstract IEnumerable<ToolStripItem> CreateItems();
    }

    public class KryptonContextMenuCollection : Collection<KryptonContextMenuItemBase> { }

    public class KryptonContextMenuSeparator : KryptonContextMenuItemBase
    {
        internal override IEnumerable<ToolStripItem> CreateItems() { yield return new ToolStripSeparator(); }
    }

    public class KryptonContextMenuHeading : KryptonContextMenuItemBase
    {
        public string Text { get; set; } = string.Empty;
        internal override IEnumerable<ToolStripItem> CreateItems()
        {
            yield return new ToolStripLabel(Text) { Font = new Font(Control.DefaultFont, FontStyle.Bold) };
        }
    }

    public class KryptonContextMenuItem : KryptonContextMenuItemBase
    {
        public string Text { get; set; } = string.Empty;
        public bool Checked { get; set; }
        public event EventHandler Click;

        internal override IEnumerable<ToolStripItem> CreateItems()
        {
            ToolStripMenuItem item = new ToolStripMenuItem(Text) { Checked = Checked };
            item.Click += (s, e) => Click?.Invoke(this, e);
            yield return item;
        }
    }

    public class KryptonContextMenuItems : KryptonContextMenuItemBase
    {
        public KryptonContextMenuCollection Items { get; } = new KryptonContextMenuCollection();

        internal override IEnumerable<ToolStripItem> CreateItems()
        {
            foreach (KryptonContextMenuItemBase i in Items)
                if (i.Visible)
                    foreach (ToolStripItem t in i.CreateItems()) yield return t;
        }
    }

    /// <summary>Colours offered as menu entries with a swatch; picking one sets SelectedColor.</summary>
    public class KryptonContextMenuColorColumns : KryptonContextMenuItemBase
    {
        private Color[][] _colors = new Color[0][];
        private Color _selected = Color.Empty;

        public event EventHandler<ColorEventArgs> SelectedColorChanged;
#pragma warning disable 67
        public event EventHandler<ColorEventArgs> TrackingColor;
#pragma warning restore 67

        /// <summary>Setting a scheme offers its colours: a row of standard colours, or the theme's base colours.</summary>
        public ColorScheme ColorScheme
        {
            get { return _scheme; }
            set
            {
                _scheme = value;
                if (value == ColorScheme.OfficeStandard)
                    _colors = new[] { new[] { Color.DarkRed, Color.Red, Color.Orange, Color.Yellow, Color.LightGreen, Color.Green, Color.LightBlue, Color.Blue, Color.DarkBlue, Color.Purple } };
                else if (value == ColorScheme.OfficeThemes)
                    _colors = new[] { new[] { Color.White, Color.Black, Color.Tan, Color.SteelBlue, Color.CornflowerBlue, Color.IndianRed, Color.OliveDrab, Color.MediumPurple, Color.CadetBlue, Color.SandyBrown } };
            }
        }
        private ColorScheme _scheme;

        public Color SelectedColor
        {
            get { return _selected; }
            set
            {
                if (_selected == value) return;
                _selected = value;
                SelectedColorChanged?.Invoke(this, new ColorEventArgs(value));
            }
        }

        public void SetCustomColors(Color[][] colors) { _colors = colors ?? new Color[0][]; }

        public bool ContainsColor(Color color)
        {
            foreach (Color[] column in _colors)
                foreach (Color c in column)
                    if (c.ToArgb() == color.ToArgb()) return true;
            return false;
        }

        internal override IEnumerable<ToolStripItem> CreateItems()
        {
            foreach (Color[] column in _colors)
                foreach (Color c in column)
                {
                    Bitmap swatch = new Bitmap(16, 16);
                    using (Graphics g = Graphics.FromImage(swatch)) g.Clear(c);
                    Color pick = c;
                    ToolStripMenuItem item = new ToolStripMenuItem(c.Name, swatch);
                    item.Click += (s, e) => SelectedColor = pick;
                    yield return item;
                }
        }
    }

    public class KryptonContextMenu : Component
    {
        public KryptonContextMenuCollection Items { get; } = new KryptonContextMenuCollection();
        public IPalette Palette { get; set; }
        public PaletteMode PaletteMode { get; set; } = PaletteMode.Global;

        public event ToolStripDropDownClosedEventHandler Closed;

        public bool Show(object caller, Rectangle screenRect, KryptonContextMenuPositionH horz, KryptonContextMenuPositionV vert)
        {
            ContextMenuStrip strip = new ContextMenuStrip();
            foreach (KryptonContextMenuItemBase i in Items)
                if (i.Visible)
                    foreach (ToolStripItem t in i.CreateItems()) strip.Items.Add(t);
            // Closed is raised after the clicked item has done its work, which the strip may
            // report only after it has closed.
            Control owner = caller as Control;
            strip.Closed += (s, e) =>
            {
                MethodInvoker closed = () => { Closed?.Invoke(this, e); strip.Dispose(); };
                if (owner != null && owner.IsHandleCreated) owner.BeginInvoke(closed);
                else closed();
            };
            Point at = vert == KryptonContextMenuPositionV.Above ? new Point(screenRect.Left, screenRect.Top - strip.GetPreferredSize(Size.Empty).Height)
                     : new Point(horz == KryptonContextMenuPositionH.Before || horz == KryptonContextMenuPositionH.Left ? screenRect.Left : screenRect.Right, screenRect.Bottom);
            strip.Show(at);
            return true;
        }
    }

    public class ContextPositionMenuArgs : CancelEventArgs
    {
        public ContextPositionMenuArgs(object item, KryptonContextMenu menu, KryptonContextMenuPositionH positionH, KryptonContextMenuPositionV positionV)
        {
            Item = item;
            KryptonContextMenu = menu;
            PositionH = positionH;
            PositionV = positionV;
        }

        public object Item { get; }
        public KryptonContextMenu KryptonContextMenu { get; set; }
        public KryptonContextMenuPositionH PositionH { get; set; }
        public KryptonContextMenuPositionV PositionV { get; set; }
    }

    public static class CommonHelper
    {
        /// <summary>True when the menu has at least one visible entry to show.</summary>
        public static bool ValidKryptonContextMenu(KryptonContextMenu menu)
        {
            if (menu == null) return false;
            foreach (KryptonContextMenuItemBase i in menu.Items)
                if (i.Visible) return true;
            return false;
        }
    }
}
