/*
 * Panel that, as an extender provider, gives each of its direct child controls BorderWidth,
 * BorderColor and BorderDirection properties and paints a gradient frame around each child. Each
 * child's settings live in a Border object, stored in a Hashtable keyed by the control and created
 * on first get or set by EnsureBorderExists. OnPaint fills each stored child's bounds, grown by
 * the width on each side; the child paints over the middle, so only the margin shows. Removing a
 * child drops its entry, and every setter repaints.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Drawing.Drawing2D;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    [ProvideProperty("BorderWidth", typeof(System.Windows.Forms.Control))]
    [ProvideProperty("BorderColor", typeof(System.Windows.Forms.Control))]
    [ProvideProperty("BorderDirection", typeof(System.Windows.Forms.Control))]
    public class KryptonBorderPanel : KryptonPanel, IExtenderProvider
    {
        #region Membri privati

        /// <summary>
        /// Maps each child Control to its Border. It is null only after the finalizer has run.
        /// </summary>
        private Hashtable properties = null;

        #endregion

        #region Proprietà private

        /// <summary>
        /// Defaults are two Color.Empty stops at positions 0 and 1, a vertical gradient and width
        /// 0, which fills just the child's own bounds.
        /// </summary>
        private class Border
        {
            public Properties.ColorBlendItemsProperty Color;
            public LinearGradientMode Direction;
            public int Width;

            public Border()
            {
                Color = new Properties.ColorBlendItemsProperty(
                    new System.Drawing.Color[] { System.Drawing.Color.Empty, System.Drawing.Color.Empty },
                    new float[] { 0.0f, 1.0f }
                    );

                Direction = LinearGradientMode.Vertical;
                Width = 0;
            }
        }

        #endregion

        #region Metodi pubblici

        public KryptonBorderPanel()
        {
            properties = new Hashtable();
        }

        ~KryptonBorderPanel()
        {
            if (properties == null) return;

            properties.Clear();
            properties = null;
        }

        #endregion

        #region Metodi privati

        /// <summary>
        /// Getters add an entry as well as setters, so merely reading a property registers the
        /// control for painting. With no table, a fresh unstored Border is returned, so writes to
        /// it are lost.
        /// </summary>
        private Border EnsureBorderExists(object key)
        {
            if (properties == null)
                return new Border();
            else
            {
                Border border = (Border)properties[key];
                if (border == null)
                {
                    border = new Border();
                    properties[key] = border;
                }
                return border;
            }
        }

        #endregion

        #region IExtendedProvider Membri

        /// <summary>
        /// Only controls already inside this panel are extended; null or non-Control objects are
        /// refused.
        /// </summary>
        public bool CanExtend(object extendee)
        {
            if (extendee == null) return false;
            if (!typeof(System.Windows.Forms.Control).IsAssignableFrom(extendee.GetType())) return false;

            return Controls.Contains((Control)extendee);
        }

        [Category("Border"), Description("Gets or sets the border blend colors."), Editor(typeof(Properties.BlendTypeEditor), typeof(System.Drawing.Design.UITypeEditor))]
        public Properties.ColorBlendItemsProperty GetBorderColor(Control extendee)
        {
            return EnsureBorderExists(extendee).Color;
        }

        public void SetBorderColor(Control extendee, Properties.ColorBlendItemsProperty cShadow)
        {
            // A null blend is ignored, so the stored value never becomes null.
            if (cShadow == null) return;

            EnsureBorderExists(extendee).Color = cShadow;
            Invalidate();
        }

        [Category("Border"), Description("Gets or sets the border colors direction.")]
        public LinearGradientMode GetBorderDirection(Control extendee)
        {
            return EnsureBorderExists(extendee).Direction;
        }

        public void SetBorderDirection(Control extendee, LinearGradientMode dShadow)
        {
            EnsureBorderExists(extendee).Direction = dShadow;
            Invalidate();
        }

        [Category("Border"), Description("Gets or sets the border width.")]
        public int GetBorderWidth(Control extendee)
        {
            return EnsureBorderExists(extendee).Width;
        }

        public void SetBorderWidth(Control extendee, int iWidth)
        {
            // Negative widths are ignored. Zero is allowed and adds no margin around the child.
            if (iWidth < 0) return;
            EnsureBorderExists(extendee).Width = iWidth;
            Invalidate();
        }

        #endregion

        #region Draw function

        protected override void OnControlRemoved(ControlEventArgs e)
        {
            base.OnControlRemoved(e);
            // Dropping the entry stops the removed control's frame from being painted.
            if (properties != null) properties.Remove(e.Control);
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (properties == null) return;

            Graphics g = e.Graphics;

            // Each key is already in the table, so EnsureBorderExists only finds existing entries
            // here and the table is not changed while it is enumerated.
            foreach (Control key in properties.Keys)
            {
                if (key == null)
                    continue;

                GraphicsState state = g.Save();
                int width = EnsureBorderExists(key).Width;

                // Example: child bounds (10, 10, 100, 50) with width 3 give (7, 7, 106, 56).
                Rectangle rect = new Rectangle(key.Bounds.X - width, key.Bounds.Y - width, key.Bounds.Width + width * 2, key.Bounds.Height + width * 2);
                Properties.ColorBlendItemsProperty cbc = EnsureBorderExists(key).Color;
                LinearGradientMode linear = EnsureBorderExists(key).Direction;

                // Zero-size rectangles are skipped because LinearGradientBrush cannot be built
                // from them.
                if (cbc != null && rect.Width > 0 && rect.Height > 0)
                {
                    using (LinearGradientBrush brush = GetLinearBrush(cbc, linear, rect))
                    {
                        g.FillRectangle(brush, rect);
                    }
                }

                cbc = null;
                g.Restore(state);
            }

            g = null;
        }

        /// <summary>
        /// The two white end colours are overridden by InterpolationColors from the blend. The
        /// caller owns the returned brush and disposes it.
        /// </summary>
        private LinearGradientBrush GetLinearBrush(Properties.ColorBlendItemsProperty cbColorBlend, System.Drawing.Drawing2D.LinearGradientMode linear, Rectangle rect)
        {
            LinearGradientBrush brush = new LinearGradientBrush(rect, Color.White, Color.White, linear);

            if (cbColorBlend == null) return brush;
            brush.InterpolationColors = cbColorBlend.GetColorBlend();

            return brush;
        }

        #endregion
    }
}
