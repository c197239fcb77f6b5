using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using System.Drawing;
using TelneRel.Properties;

namespace TelneRel.Controls
{
    /// <summary>
    /// Extender provider: child controls get BorderWidth, BorderColor and BorderDirection
    /// properties in the designer, and the panel paints a gradient rectangle behind each one.
    /// </summary>
    [ProvideProperty /*ATTENTION: for IDE only */("BorderWidth", typeof(System.Windows.Forms.Control))]
    [ProvideProperty /*ATTENTION: for IDE only */("BorderColor", typeof(System.Windows.Forms.Control))]
    [ProvideProperty /*ATTENTION: for IDE only */("BorderDirection", typeof(System.Windows.Forms.Control))]
    public class BorderPanel : System.Windows.Forms.Panel, IExtenderProvider
    {
        //
        // The following structure collects all the properties values
        // related to a target control. This way we keep the different
        // information wich are related to each other close together.
        //
        private class Border
        {
            /// <summary>
            /// Colors start as two empty colors at positions 0 and 1, so a new entry has a valid
            /// two-stop blend.
            /// </summary>
            public ColorBlendItemsProperty Color;
            public LinearGradientMode Direction;
            public int Width;

            //
            // Set the properties default values.
            //
            public Border()
            {
                this.Color = new ColorBlendItemsProperty(
    new System.Drawing.Color[]{System.Drawing.Color.Empty,System.Drawing.Color.Empty}, new float[]{0F, 1F});
                this.Direction = LinearGradientMode.Vertical;
                this.Width = 0;
            }
        }

        //
        // We need an hashtable to collect all the properties values 
        // related to our target controls.
        // As each border belongs to a target control we can associate
        // border properties to the related control.
        //
        private Hashtable properties;

        //
        // Constructor.
        // Simply initialize the Hashtable object.
        //
        public BorderPanel()
        {
            this.properties = new Hashtable();
        }

        ~BorderPanel()
        {
            if (this.properties == null)
                return;

            this.properties.Clear();
            this.properties = null;
        }

        //
        // Check if there is already a properties structure item related to target.
        // If it is not exists we create one.
        //
        private Border EnsureBorderExists(Object key)
        {
            if (this.properties == null)
                return new Border();

            // Getters create entries too, so just reading a property for a control adds it to the
            // set that OnPaint walks.
            Border border = (Border)this.properties[key];
            if (border == null)
            {
                border = new Border();
                this.properties[key] = border;
            }
            return border;
        }

        /// <summary>
        /// Implementation for IExtenderProvider.CanExtend(). 
        /// For using inside the Visual Studio designer.
        /// </summary>
        /// <param name="extendee"></param>
        /// <returns></returns>
        public bool /*ATTENTION: for IDE only */ CanExtend(object extendee)
        {
            //
            // We accept all the controls which are child of the container.
            //
            if (extendee == null)
                return false;

            if (!typeof(Control).IsAssignableFrom(extendee.GetType()))
                return false;

            // Only direct children of this panel can take the border properties.
            return this.Controls.Contains((Control)extendee);
        }

        //
        // Implementation for getting the BorderColor property.
        //
        [Description("Gets or sets the border blend colors.")]
        [Category("Border")]
        [Editor(typeof(BlendTypeEditor), typeof(UITypeEditor))]
        public ColorBlendItemsProperty /*ATTENTION: for IDE only */ GetBorderColor(Control extendee)
        {
            return EnsureBorderExists(extendee).Color;
        }

        //
        // Implementation for setting the BorderColor property.
        //
        public void /*ATTENTION: for IDE only */ SetBorderColor(Control extendee, ColorBlendItemsProperty cShadow)
        {
            // A null color is ignored, so the stored blend is never null through this setter.
            if (cShadow == null)
                return;

            this.EnsureBorderExists((object)extendee).Color = cShadow;
            this.Invalidate();
        }

        //
        // Implementation for getting the BorderDirection property.
        //
        [Description("Gets or sets the border colors direction.")]
        [Category("Border")]
        public LinearGradientMode /*ATTENTION: for IDE only */ GetBorderDirection(Control extendee)
        {
            return EnsureBorderExists(extendee).Direction;
        }

        //
        // Implementation for setting the BorderDirection property.
        //
        public void /*ATTENTION: for IDE only */ SetBorderDirection(Control extendee, LinearGradientMode dShadow)
        {
            this.EnsureBorderExists((object)extendee).Direction = dShadow;
            this.Invalidate();
        }

        //
        // Implementation for getting the BorderWidth property.
        //
        [Description("Gets or sets the border width.")]
        [Category("Border")]
        public int /*ATTENTION: for IDE only */ GetBorderWidth(Control extendee)
        {
            return EnsureBorderExists(extendee).Width;
        }

        //
        // Implementation for setting the BorderWidth property.
        //
        public void /*ATTENTION: for IDE only */ SetBorderWidth(Control extendee, int iWidth)
        {
            // A negative width is ignored; 0 paints a fill the same size as the control, which the
            // control then covers.
            if (iWidth < 0)
                return;

            this.EnsureBorderExists((object)extendee).Width = iWidth;
            this.Invalidate();
        }

        //
        // The OnPaint override is where our custom code belongs.
        //
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            if (this.properties == null)
                return;

            Graphics g = e.Graphics;

            //
            // Now let's iterate over all the controls with border.
            //
            foreach (Control control in this.properties.Keys)
            {
                // Keys are the controls passed to the setters or getters; each is painted even if
                // it has since left the panel.
                if (control == null)
                    continue;

                // The graphics state is saved and restored around each control so one border's
                // drawing does not carry into the next.
                GraphicsState state = g.Save();
                int iWidth = EnsureBorderExists(control).Width;

                //
                // Calculate the bounds for the border.
                //
                Rectangle r = new Rectangle(
                       control.Bounds.X - iWidth,
                        control.Bounds.Y - iWidth,
                        control.Bounds.Width + (iWidth * 2),
                        control.Bounds.Height + (iWidth * 2));

                //
                // Fill colors.
                //
                ColorBlendItemsProperty cShadow = EnsureBorderExists(control).Color;
                LinearGradientMode dShadow = EnsureBorderExists(control).Direction;

                if (cShadow != null)
                {
                    using (LinearGradientBrush brush = GetLinearBrush(cShadow, dShadow, r))
                    {
                        g.FillRectangle(brush, r);
                    }
                }

                cShadow = null;
                g.Restore(state);
            }

            g = null;
        }

        //
        // Create the gradient brush from the specified properties.
        //
        private LinearGradientBrush GetLinearBrush(ColorBlendItemsProperty cbColorBlend, LinearGradientMode linear, Rectangle rect)
        {
            // The two white colors are placeholders that InterpolationColors replaces when a blend
            // is set.
            LinearGradientBrush g = new LinearGradientBrush(
                rect, Color.White, Color.White, linear);

            if (cbColorBlend == null)
                return g;

            //
            // Colors and positions.
            //
            g.InterpolationColors = cbColorBlend.GetColorBlend();

            return g;
        }
    }
}
