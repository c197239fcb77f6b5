using System;
using System.Drawing;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Forms.Controls
{
    /// <summary>
    /// A text box that shows a hint (ShadowText, in ShadowColor) while it is empty and has no
    /// focus. The hint is never its Text: Text stays empty until the user types.
    /// </summary>
    public class ShadowTextBox : KryptonTextBox
    {
        private string _shadowText = string.Empty;
        private Color _shadowColor = Color.DarkGray;
        private Color _textColor = SystemColors.WindowText;
        private bool _showing;

        public string ShadowText
        {
            get { return _shadowText; }
            set { _shadowText = value ?? string.Empty; HideShadow(); ShowShadow(); }
        }

        public Color ShadowColor
        {
            get { return _shadowColor; }
            set { _shadowColor = value; if (_showing) base.ForeColor = value; }
        }

        public override string Text
        {
            get { return _showing ? string.Empty : base.Text; }
            set { HideShadow(); base.Text = value; ShowShadow(); }
        }

        protected override void OnGotFocus(EventArgs e)
        {
            HideShadow();
            base.OnGotFocus(e);
        }

        protected override void OnLostFocus(EventArgs e)
        {
            base.OnLostFocus(e);
            ShowShadow();
        }

        private void ShowShadow()
        {
            if (_showing || Focused || base.Text.Length > 0 || _shadowText.Length == 0) return;
            _textColor = base.ForeColor;
            _showing = true;
            base.ForeColor = _shadowColor;
            base.Text = _shadowText;
        }

        private void HideShadow()
        {
            if (!_showing) return;
            _showing = false;
            base.Text = string.Empty;
            base.ForeColor = _textColor;
        }
    }
}
