/*
 * Extends the Krypton link label so that, after base link handling, OnTaltavioLinkClicked
 * subscribers receive new event arguments carrying the Link string instead of the original ones.
 */
using ComponentFactory.Krypton.Toolkit;
using System.Windows.Forms;

namespace TelneRel.Controls
{
    public class TaltavioKryptonLinkLabel : KryptonLinkLabel
    {
        public delegate void OnLinkClickedHandler(LinkClickedEventArgs e);

        public event OnLinkClickedHandler OnTaltavioLinkClicked;

        public string Link { get; set; }

        protected override void OnLinkClicked(LinkClickedEventArgs e)
        {
            base.OnLinkClicked(e);
            if (OnTaltavioLinkClicked != null) OnTaltavioLinkClicked(new LinkClickedEventArgs(Link));
        }

    }
}
