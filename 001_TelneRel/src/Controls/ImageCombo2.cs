/*
 * An owner-drawn combo box that draws each entry as an optional image from its ImageList followed
 * by text. ImageComboItem2 entries can set their own text colour and a bold look, and any other
 * item is drawn with its ToString text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class ImageCombo2 : ComboBox
    {
        #region Private Members
        private ImageList lstImages = new ImageList();
        #endregion

        public ImageCombo2()
        {
            //Set Combo Draw Mode;
            DrawMode = DrawMode.OwnerDrawFixed;
        }

        public ImageList ImageList
        {
            get { return lstImages; }
            set { lstImages = value; }
        }

        protected override void OnDrawItem(DrawItemEventArgs e)
        {
            e.DrawBackground();
            e.DrawFocusRectangle();

            // A negative index means the combo's own text area is being drawn, so the control's
            // Text is shown, shifted right by the image width.
            if (e.Index < 0)
                e.Graphics.DrawString(Text, e.Font,
                    new SolidBrush(e.ForeColor),
                    e.Bounds.Left + lstImages.ImageSize.Width, e.Bounds.Top);
            else
            {
                // This is an exact type match: a class derived from ImageComboItem2 falls through
                // to the plain ToString branch.
                if (Items[e.Index].GetType() == typeof(ImageComboItem2))
                {
                    ImageComboItem2 img = (ImageComboItem2)Items[e.Index];
                    // Transparent marks an item with no colour of its own, so the default
                    // foreground is used.
                    Color clFore =
                        img.ForeColor != Color.FromKnownColor(KnownColor.Transparent)
                        ? img.ForeColor
                        : e.ForeColor;

                    Font font = img.Indicate ?
                        new Font(e.Font, FontStyle.Bold)
                        : e.Font;

                    // An ImageIndex of -1 draws no image, but the text keeps the same offset so it
                    // lines up with entries that have images.
                    if (img.ImageIndex != -1)
                    {
                        ImageList.Draw(e.Graphics, e.Bounds.Left,
                            e.Bounds.Top, img.ImageIndex);
                        e.Graphics.DrawString(img.ItemText, font,
                            new SolidBrush(clFore),
                            e.Bounds.Left + lstImages.ImageSize.Width, e.Bounds.Top);
                    }
                    else
                        e.Graphics.DrawString(img.ItemText, font,
                            new SolidBrush(clFore),
                            e.Bounds.Left + lstImages.ImageSize.Width, e.Bounds.Top);
                }
                else
                    e.Graphics.DrawString(Items[e.Index].ToString(), e.Font,
                        new SolidBrush(e.ForeColor),
                        e.Bounds.Left + lstImages.ImageSize.Width, e.Bounds.Top);
            }

            base.OnDrawItem(e);
        }
    }
}
