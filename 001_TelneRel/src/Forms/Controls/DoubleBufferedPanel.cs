using System.Windows.Forms;

namespace TelneRel.Forms.Controls
{
    /// <summary>A panel that paints through a back buffer, so redrawing it does not flicker.</summary>
    public class DoubleBufferedPanel : Panel
    {
        public DoubleBufferedPanel()
        {
            DoubleBuffered = true;
        }
    }
}
