using System.Windows.Forms;

namespace TelneRel.Forms
{
    /// <summary>
    /// Message boxes: the Windows Forms one, and one that closes by itself.
    /// </summary>
    public static class MessageBox
    {
        public static DialogResult Show(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon)
        {
            return System.Windows.Forms.MessageBox.Show(text, caption, buttons, icon);
        }

        /// <summary>Shows the text without waiting for the user; the box closes after the given seconds.</summary>
        public static void ShowAsync(string text, string caption, int seconds, MessageBoxIcon icon)
        {
            Form box = new Form
            {
                Text = caption,
                FormBorderStyle = FormBorderStyle.FixedDialog,
                StartPosition = FormStartPosition.CenterScreen,
                ShowInTaskbar = false,
                TopMost = true,
                AutoSize = true,
                AutoSizeMode = AutoSizeMode.GrowAndShrink,
                MinimizeBox = false,
                MaximizeBox = false,
                Padding = new Padding(12)
            };
            box.Controls.Add(new Label { Text = text, AutoSize = true, MaximumSize = new System.Drawing.Size(400, 0) });
            Timer timer = new Timer { Interval = System.Math.Max(1, seconds) * 1000 };
            timer.Tick += (s, e) => { timer.Dispose(); box.Close(); };
            box.FormClosed += (s, e) => { timer.Dispose(); box.Dispose(); };
            timer.Start();
            box.Show();
        }
    }
}
