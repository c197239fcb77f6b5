/*
 * Markers keep a rectangle fixed at construction and show a hand cursor. The base marker draws
 * nothing. The folded-area marker outlines its rectangle with the given pen and keeps the line
 * number it was built for.
 */
using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    /// <summary>
    /// Visual marker of a folded area
    /// </summary>
    public class FoldedAreaMarker : VisualMarker
    {
        public readonly int iLine;

        public FoldedAreaMarker(int iLine, Rectangle rectangle)
            : base(rectangle)
        {
            this.iLine = iLine;
        }

        public override void Draw(Graphics gr, Pen pen)
        {
            gr.DrawRectangle(pen, rectangle);
        }
    }

    /// <summary>
    /// Visual marker for annotation, changed area, etc
    /// </summary>
    public class VisualMarker
    {
        public readonly Rectangle rectangle;

        public VisualMarker(Rectangle rectangle)
        {
            this.rectangle = rectangle;
        }

        /// <summary>
        /// This is empty by default, so a plain marker only supplies a region and a cursor.
        /// </summary>
        public virtual void Draw(Graphics gr, Pen pen)
        { }

        public virtual Cursor Cursor
        {
            get { return Cursors.Hand; }
        }
    }
}
