// Stands in for the Krypton toolkit's navigator: its page.
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;

namespace ComponentFactory.Krypton.Navigator
{
    public class KryptonPage : Panel
    {
        public PaletteTriple StateCommon { get; } = new PaletteTriple();
    }
}
