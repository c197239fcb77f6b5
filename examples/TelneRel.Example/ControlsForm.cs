using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;
using ComponentFactory.Krypton.Toolkit;
using TelneRel.Controls;
using TelneRel.Controls.PolyWidget;
using TelneRel.Forms.Controls;
using Oxygen = TelneRel.Controls.Oxygen;

namespace TelneRel.Example
{
    /// <summary>The library's toolbox controls, one page for each group, placed and given values as a program would.</summary>
    internal class ControlsForm : KryptonForm
    {
        private readonly TabControl pages = new TabControl { Dock = DockStyle.Fill };
        private readonly KryptonLabel status = new KryptonLabel { Dock = DockStyle.Bottom, AutoSize = false, Height = 22 };

        public ControlsForm()
        {
            Text = "TelneRel controls";
            ClientSize = new Size(900, 560);
            Controls.Add(pages);
            Controls.Add(status);

            Page("Buttons and tabs",
                new AdvancedButton { Text = "Advanced", Size = new Size(100, 40) },
                new CGCheckButton { Text = "CG check", Size = new Size(100, 40), Active = true },
                new MixerCheckButton { Text = "Mixer", Size = new Size(100, 40) },
                new KryptonGlowTab { Text = "Glow tab", Size = new Size(100, 30) },
                Toggle(),
                new TaltavioKryptonLinkLabel { Text = "Link label" },
                new BaseButton(new ButtonNode()) { Text = "Base button", Size = new Size(100, 30) });

            KryptonNavigatorPanel navigator = new KryptonNavigatorPanel { Size = new Size(400, 120), TabHeight = 26 };
            navigator.Tabs = new[] { new PageTab("One", new Point(0, 9), true), new PageTab("Two", new Point(10, 19), true), new PageTab("Three", new Point(20, 29), false) };
            navigator.OnTabChanged += (s, i) => status.Text = "Navigator tab " + i;
            PolyWidget poly = new PolyWidget { Size = new Size(300, 260), HeaderText = "PolyWidget", UpperText = "Upper", LowerText = "Lower", UpperButtons = 3, LowerButtons = 2 };
            Page("Navigator and PolyWidget", navigator, poly);
            poly.SetButtonText(PWEnums.VerticalPosition.Up, 1, "Play");

            TelneRel.Controls.AnalogMeter analog = new TelneRel.Controls.AnalogMeter { Size = new Size(180, 140), LevelMin = -40, LevelMax = 6, Level = -12, MeterUnit = "dB" };
            BatteryVuMeter battery = new BatteryVuMeter { Size = new Size(40, 140), Minimum = 0, Maximum = 100, Low = 20, Value = 65, BorderColor = Color.DimGray, FullColor = Color.LimeGreen, EmptyColor = Color.Red, Ticks = 5 };
            CorrelationMeter correlation = new CorrelationMeter { Size = new Size(200, 40), Minimum = -100, Maximum = 100, Value = 40 };
            Oxygen.VuMeter vu = new Oxygen.VuMeter { Size = new Size(30, 140), Minimum = 0, Maximum = 100, Value = 70 };
            Oxygen.Fader fader = new Oxygen.Fader { Size = new Size(60, 200), Label = "Ch 1" };
            TrackBar level = new TrackBar { Minimum = -40, Maximum = 6, Value = -12, Width = 180 };
            level.ValueChanged += (s, e) => { analog.Level = level.Value; battery.Value = level.Value + 40; vu.Value = (level.Value + 40) * 2; status.Text = "Level " + level.Value; };
            Page("Meters", analog, battery, correlation, vu, fader, level);

            KryptonComboBox[] combos = { new BorderComboBox(), new FontSkinComboBox(), new LineCapComboBox(), new OutlineComboBox(), new FrequencyComboBox { FmFrequency = true }, new KryptonHighlightComboBox() };
            foreach (KryptonComboBox combo in combos)
            {
                combo.Width = 160;
                combo.SelectedIndexChanged += (s, e) => status.Text = s.GetType().Name + ": " + ((ComboBox)s).Text;
            }
            ((BorderComboBox)combos[0]).BorderColorChanged += (s, e) => status.Text = "Border colour " + ((BorderComboBox)s).BorderColor.Name;
            ImageCombo2 images = new ImageCombo2 { Width = 160 };
            images.Items.Add(new ImageComboItem2 { ItemText = "Bold item", Indicate = true });
            images.Items.Add(new ImageComboItem2 { ItemText = "Red item", ForeColor = Color.Red });
            DragAndDropListBox drag = new DragAndDropListBox { Size = new Size(140, 100) };
            drag.Items.AddRange(new object[] { "First", "Second", "Third" });
            TreeviewExtended tree = new TreeviewExtended { Size = new Size(160, 100) };
            tree.AddNode(null, "root", "Root");
            tree.AddNode("root", "child", "Child");
            tree.ExpandAll();
            Oxygen.ComboBox oxygenCombo = new Oxygen.ComboBox { Size = new Size(160, 30), ForeColor = Color.White, DataSource = new[] { "Red", "Green", "Blue" } };
            Oxygen.ListBox oxygenList = new Oxygen.ListBox { Size = new Size(140, 100), ForeColor = Color.White, DataSource = new[] { "Red", "Green", "Blue" } };
            Page("Lists and combos", combos[0], combos[1], combos[2], combos[3], combos[4], combos[5], new FrequencyTextBox { FmFrequency = true, Text = "101.5", Width = 100 },
                images, new FontSkinListBox { Size = new Size(200, 100) }, drag, tree, oxygenCombo, oxygenList);

            EditorPreviewPanel editor = new EditorPreviewPanel { Size = new Size(320, 180), InternalSafeAreaPercentage = 10, ExternalSafeAreaPercentage = 5 };
            editor.Controls.Add(new EditorPictureBox { Location = new Point(120, 60), Size = new Size(80, 45), Description = "Logo", Image = Swatch(Color.SteelBlue) });
            GrabPictureBox grab = new GrabPictureBox { Size = new Size(120, 90), Image = Swatch(Color.Orange), BorderStyle = BorderStyle.FixedSingle };
            PreviewTextPanel preview = new PreviewTextPanel { Size = new Size(200, 60), PreviewText = "Preview" };
            PreviewTextCheckButton previewButton = new PreviewTextCheckButton { Size = new Size(100, 40), Text = "Text" };
            ThumbnailPanel thumbnails = new ThumbnailPanel { Size = new Size(240, 180), FlowColumns = 3, FlowRows = 2 };
            for (int i = 0; i < 8; i++)
                thumbnails.Add(new PictureBox { Image = Swatch(Color.FromArgb(40 * (i % 6), 90, 200 - 20 * i)), SizeMode = PictureBoxSizeMode.StretchImage });
            Page("Media editor, grab and preview", editor, grab, preview, previewButton, thumbnails);

            KryptonAudioChannelsPanel routing = new KryptonAudioChannelsPanel { Size = new Size(300, 420), AudioChannels = "0+1,1,2,3,-1,5" };
            routing.AudioChannelChanged += (s, e) => status.Text = "Routing " + routing.AudioChannels;
            KryptonJogWheel jog = new KryptonJogWheel { Size = new Size(160, 160) };
            jog.OnValueChanged += (newAngle, oldAngle) => status.Text = "Jog wheel " + newAngle;
            Page("Audio routing and jog wheel", routing, jog);

            Oxygen.Panel oxygenPanel = new Oxygen.Panel { Size = new Size(200, 100), BackColor = Color.DimGray };
            oxygenPanel.Controls.Add(new Oxygen.TouchLabel { Text = "Touch label", Location = new Point(10, 10), ForeColor = Color.White });
            KryptonToolTipPanel tip = new KryptonToolTipPanel { Size = new Size(200, 80), Title = "Tool tip", Text = "A tool tip panel" };
            BorderPanel border = new BorderPanel { Size = new Size(120, 60), BackColor = Color.WhiteSmoke };
            KryptonBorderPanel kborder = new KryptonBorderPanel { Size = new Size(120, 60) };
            Page("Clocks and Oxygen controls", new Oxygen.DigitalTimeClock { Size = new Size(220, 70), Time = DateTime.Now.TimeOfDay },
                new Oxygen.DigitalDateTimeClock { Size = new Size(220, 90), Datetime = DateTime.Now }, oxygenPanel, tip, border, kborder);
        }

        private KryptonToggleButton Toggle()
        {
            KryptonToggleButton toggle = new KryptonToggleButton { Text = "Toggle" };
            toggle.CheckedChanged += (s, e) => status.Text = "Toggle " + (toggle.Toggled ? "on" : "off");
            return toggle;
        }

        private void Page(string title, params Control[] controls)
        {
            TabPage page = new TabPage(title);
            FlowLayoutPanel flow = new FlowLayoutPanel { Dock = DockStyle.Fill, AutoScroll = true };
            foreach (Control control in controls)
            {
                control.Margin = new Padding(6);
                if (control is ButtonBase) control.Click += (s, e) => status.Text = ((Control)s).Text + (s is KryptonCheckButton ? " checked: " + ((KryptonCheckButton)s).Checked : " clicked");
                flow.Controls.Add(control);
            }
            page.Controls.Add(flow);
            pages.TabPages.Add(page);
        }

        private static Bitmap Swatch(Color color)
        {
            Bitmap bitmap = new Bitmap(64, 36);
            using (Graphics g = Graphics.FromImage(bitmap))
            using (LinearGradientBrush brush = new LinearGradientBrush(new Rectangle(0, 0, 64, 36), color, Color.White, 45f))
                g.FillRectangle(brush, 0, 0, 64, 36);
            return bitmap;
        }
    }
}
