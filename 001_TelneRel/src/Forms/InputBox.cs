using System.Drawing;
using System.Windows.Forms;

namespace TelneRel.Forms
{
    /// <summary>
    /// Asks the user for one line of text: the prompt, a box holding the default, OK and Cancel.
    /// </summary>
    public static class InputBox
    {
        public static InputBoxResult Show(string prompt, string title, string defaultResponse)
        {
            using (Form box = new Form { Text = title, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent,
                ClientSize = new Size(320, 130), MinimizeBox = false, MaximizeBox = false, ShowInTaskbar = false })
            {
                TextBox text = new TextBox { Text = defaultResponse, Bounds = new Rectangle(10, 62, 300, 22) };
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(150, 94, 75, 26) };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(235, 94, 75, 26) };
                box.Controls.AddRange(new Control[] { new Label { Text = prompt, Bounds = new Rectangle(10, 10, 300, 48) }, text, ok, cancel });
                box.AcceptButton = ok;
                box.CancelButton = cancel;
                InputBoxResult result = new InputBoxResult();
                result.ReturnCode = box.ShowDialog();
                result.Text = text.Text;
                return result;
            }
        }
    }
}
