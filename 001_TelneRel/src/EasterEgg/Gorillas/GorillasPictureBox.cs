using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace TelneRel.EasterEgg.Gorillas
{
    /// <summary>
    /// The game's surface. The board draws on it from its own thread; for each throw the box asks
    /// the player, on the player's side, for the angle and then the velocity, and it shows the
    /// score at its foot.
    /// </summary>
    internal class GorillasPictureBox : PictureBox
    {
        internal enum TypeParameter { Angle, Speed }

        private readonly Label prompt = new Label { AutoSize = true, ForeColor = Color.White, BackColor = Color.Blue, Visible = false };
        private readonly TextBox input = new TextBox { Width = 50, Visible = false };
        private readonly Label score = new Label { AutoSize = true, ForeColor = Color.White, BackColor = Color.Blue };
        private readonly float[] angles = new float[2], speeds = new float[2];
        private int player;
        private TypeParameter asking;

        /// <summary>Whether the player has given both the angle and the velocity of the throw.</summary>
        public bool EndInAngle { get; private set; }

        public GorillasPictureBox()
        {
            Controls.Add(prompt);
            Controls.Add(input);
            Controls.Add(score);
            input.KeyPress += Input_KeyPress;
        }

        /// <summary>Asks the player for the value, and then for those that follow it.</summary>
        public void InsertData(int playerNum, TypeParameter type)
        {
            if (InvokeRequired)
            {
                EndInAngle = false;
                BeginInvoke(new Action<int, TypeParameter>(InsertData), playerNum, type);
                return;
            }
            EndInAngle = false;
            player = playerNum;
            asking = type;
            prompt.Text = type == TypeParameter.Angle ? "Angle:" : "Velocity:";
            int left = playerNum == 0 ? 5 : Width - 130;
            prompt.Location = new Point(left, 5);
            input.Location = new Point(left + 70, 2);
            input.Text = string.Empty;
            prompt.Visible = input.Visible = true;
            input.Focus();
        }

        public float GetAngle(int playerNum) { return angles[playerNum]; }

        public float GetSpeed(int playerNum) { return speeds[playerNum]; }

        public void InsertScore(string text)
        {
            if (InvokeRequired)
            {
                BeginInvoke(new Action<string>(InsertScore), text);
                return;
            }
            score.Text = text;
            score.Location = new Point((Width - score.Width) / 2, Height - score.Height - 12);
        }

        private void Input_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != '\r') return;
            e.Handled = true;
            float value;
            if (!float.TryParse(input.Text, NumberStyles.Float, CultureInfo.InvariantCulture, out value) || value < 0)
            {
                input.Text = string.Empty;
                return;
            }
            if (asking == TypeParameter.Angle)
            {
                angles[player] = value;
                InsertData(player, TypeParameter.Speed);
                return;
            }
            speeds[player] = value;
            prompt.Visible = input.Visible = false;
            EndInAngle = true;
        }
    }
}
