namespace TelneRel.EasterEgg.CommandPrompt
{
    #region using directives

    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Drawing;
    using System.Windows.Forms;

    #endregion using directives

    /// <summary>
    /// A console in a picture box: it runs a command interpreter with its input and output
    /// redirected, shows the last lines it wrote, and sends it each line typed in the box below.
    /// </summary>
    class ConsolePixtureBox : PictureBox
    {
        private readonly List<string> lines = new List<string>();
        private readonly TextBox input = new TextBox { Dock = DockStyle.Bottom, BackColor = Color.Black, ForeColor = Color.LightGray, BorderStyle = BorderStyle.FixedSingle };
        private readonly Font font = new Font(FontFamily.GenericMonospace, 9f);
        private Process process;

        public ConsolePixtureBox()
        {
            input.Font = font;
            input.KeyPress += Input_KeyPress;
            Controls.Add(input);
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        public bool IsProcessRunning
        {
            get { return process != null && !process.HasExited; }
        }

        /// <summary>Starts the program; its output, and its errors, show in the box as they come.</summary>
        public void StartProcess(string fileName, string arguments)
        {
            ProcessStartInfo info = new ProcessStartInfo(fileName, arguments ?? string.Empty)
            {
                UseShellExecute = false,
                CreateNoWindow = true,
                RedirectStandardInput = true,
                RedirectStandardOutput = true,
                RedirectStandardError = true
            };
            process = new Process { StartInfo = info, EnableRaisingEvents = true };
            process.OutputDataReceived += (s, e) => { if (e.Data != null) Write(e.Data); };
            process.ErrorDataReceived += (s, e) => { if (e.Data != null) Write(e.Data); };
            process.Start();
            process.BeginOutputReadLine();
            process.BeginErrorReadLine();
            Write(fileName + " started; type a command and press Enter.");
            input.Focus();
        }

        public void ClearOutput()
        {
            lock (lines) lines.Clear();
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs pe)
        {
            pe.Graphics.Clear(Color.Black);
            base.OnPaint(pe);
            float lineHeight = font.GetHeight(pe.Graphics);
            float y = Height - input.Height - lineHeight;
            lock (lines)
                for (int i = lines.Count - 1; i >= 0 && y > -lineHeight; i--, y -= lineHeight)
                    pe.Graphics.DrawString(lines[i], font, Brushes.LightGray, 2, y);
        }

        protected override void Dispose(bool disposing)
        {
            try
            {
                if (IsProcessRunning) process.Kill();
            }
            catch { }
            base.Dispose(disposing);
        }

        private void Input_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar != '\r' || !IsProcessRunning) return;
            e.Handled = true;
            Write("> " + input.Text);
            process.StandardInput.WriteLine(input.Text);
            process.StandardInput.Flush();
            input.Clear();
        }

        private void Write(string line)
        {
            lock (lines) lines.Add(line);
            if (IsHandleCreated) BeginInvoke(new Action(Invalidate));
        }
    }
}
