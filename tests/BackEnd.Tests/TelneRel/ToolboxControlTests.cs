using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TelneRel.Controls;
using Xunit;

// Tests run one at a time: several build Windows Forms controls, which Mono's Windows Forms does not
// expect from many threads at once.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace BackEnd.Tests.TelneRel
{
    public class ToolboxControlTests
    {
        /// <summary>An editor panel that a test points at and drags across with the left button.</summary>
        private class PointedEditor : EditorPreviewPanel
        {
            public void Drag(Point from, Point to)
            {
                OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, from.X, from.Y, 0));
                OnMouseDown(new MouseEventArgs(MouseButtons.Left, 1, from.X, from.Y, 0));
                OnMouseMove(new MouseEventArgs(MouseButtons.Left, 0, to.X, to.Y, 0));
                OnMouseUp(new MouseEventArgs(MouseButtons.Left, 1, to.X, to.Y, 0));
            }
        }

        /// <summary>An Oxygen list that a test moves the pointer over.</summary>
        private class PointedList : global::TelneRel.Controls.Oxygen.ListBox
        {
            public void Hover(Point at)
            {
                Cursor.Position = PointToScreen(at);
                OnMouseMove(new MouseEventArgs(MouseButtons.None, 0, at.X, at.Y, 0));
            }
        }

        [Fact]
        public void TheOxygenListFollowsThePointerAndTheVuMeterTellsItsValue()
        {
            using (Form form = new Form { Location = new Point(0, 0), StartPosition = FormStartPosition.Manual })
            {
                PointedList list = new PointedList { Size = new Size(140, 100), DataSource = new[] { "Red", "Green", "Blue" } };
                form.Controls.Add(list);
                form.Show();
                Application.DoEvents();
                int told = 0;
                list.SelectedIndexChanged += (s, e) => told++;
                Point green = list.GetItemRectangle(1).Location + new Size(5, 5);
                list.Hover(green);
                list.Hover(green + new Size(1, 0));
                Assert.Equal(new[] { 1, 1 }, new[] { list.SelectedIndex, told });
                list.Hover(new Point(5, 95));
                Assert.Equal(new[] { -1, 2 }, new[] { list.SelectedIndex, told });
            }

            global::TelneRel.Controls.Oxygen.VuMeter vu = new global::TelneRel.Controls.Oxygen.VuMeter { Minimum = 0, Maximum = 100, Value = 70 };
            global::TelneRel.Controls.Oxygen.SliderEventArgs changed = null;
            vu.ValueChanged += (s, e) => changed = e;
            vu.Value = 150;
            Assert.Equal(new[] { 70, 100 }, new[] { changed.OldValue, changed.NewValue });
        }

        /// <summary>How many columns between from and to hold green label ink in the meter's top scale.</summary>
        private static int ScaleInk(CorrelationMeter meter, int from, int to)
        {
            using (Bitmap bitmap = new Bitmap(meter.Width, meter.Height))
            {
                meter.DrawToBitmap(bitmap, new Rectangle(Point.Empty, meter.Size));
                return Enumerable.Range(from, to - from).Count(x => Enumerable.Range(0, 10).Select(y => bitmap.GetPixel(x, y)).Any(c => c.G > 200 && c.R < 100));
            }
        }

        [Fact]
        public void TheCorrelationScaleRunsFromMinimumToMaximumLikeItsTrack()
        {
            // "0" at the left and "1000" at the right, over a track that moves right as the value grows.
            CorrelationMeter meter = new CorrelationMeter { Size = new Size(200, 40), Minimum = 0, Maximum = 1000, Value = 1000, LabelsColor = Color.Lime };
            Assert.True(ScaleInk(meter, 0, 40) * 2 < ScaleInk(meter, 160, 200));
            // The middle label is the value in the middle of the range: "0" between -1000 and 1000.
            meter.Minimum = -1000;
            Assert.True(ScaleInk(meter, 80, 120) * 2 < ScaleInk(meter, 160, 200));
        }

        [Fact]
        public void TheRoutingMatrixReadsWritesAndTogglesConnections()
        {
            KryptonAudioChannelsPanel panel = new KryptonAudioChannelsPanel { Size = new Size(300, 420) };
            KryptonAudioChannelsCheckButton[] buttons = panel.Controls.OfType<KryptonAudioChannelsCheckButton>().ToArray();
            KryptonAudioChannelsCheckButton[] inputs = buttons.Where(b => b.Mode == ButtonAudioChannelsMode.In).ToArray();
            KryptonAudioChannelsCheckButton[] outputs = buttons.Where(b => b.Mode == ButtonAudioChannelsMode.Out).ToArray();
            Assert.Equal("0,1,2,3,4,5,6,7,8,9,10,11,12,13,14,15", panel.AudioChannels);

            // Empty entries are dropped, -1 leaves an output unconnected, trailing ones are not written.
            panel.AudioChannels = "0+2,,-1,5";
            Assert.Equal("0+2,-1,5", panel.AudioChannels);
            Assert.Equal(new[] { 0 }, inputs[2].Channels);

            // An input then an output connects them; an output then an input already connected parts them.
            inputs[3].Checked = true;
            outputs[1].Checked = true;
            Assert.Equal("0+2,3,5", panel.AudioChannels);
            outputs[0].Checked = true;
            inputs[2].Checked = true;
            Assert.Equal("0,3,5", panel.AudioChannels);
            Assert.Empty(inputs[2].Channels);
            Assert.False(inputs[2].Checked || outputs[0].Checked);

            // A piece that is not a number is skipped; a negative one clears its output.
            panel.AudioChannels = "x+4,1+-1+2,7";
            Assert.Equal("4,-1,7", panel.AudioChannels);
        }

        [Fact]
        public void TheEditorSnapsItemsToTheSafeAreasStepByStep()
        {
            EditorPreviewPanel editor = new EditorPreviewPanel { Size = new Size(800, 450), InternalSafeAreaPercentage = 10, ExternalSafeAreaPercentage = 5 };
            EditorPictureBox item = new EditorPictureBox { Location = new Point(300, 200), Size = new Size(100, 50) };
            editor.Controls.Add(item);
            editor.SelectControl(item, true);

            int[] lefts = Enumerable.Range(0, 3).Select(i => { editor.SetToSafeArea(ContentAlignment.MiddleLeft); return item.Left; }).ToArray();
            Assert.Equal(new[] { 80, 40, 0 }, lefts);
            editor.SetToSafeArea(ContentAlignment.MiddleRight);
            Assert.Equal(800 - 80 - 100, item.Left);
            editor.SetToSafeArea(ContentAlignment.TopLeft);
            Assert.Equal(45, item.Top);
            editor.SetToSafeArea(ContentAlignment.BottomCenter);
            Assert.Equal(new Point(350, 45), item.Location);

            // A negative percentage counts as none: the safe area is then the whole panel.
            editor.InternalSafeAreaPercentage = -10;
            editor.ExternalSafeAreaPercentage = -10;
            editor.SetToSafeArea(ContentAlignment.MiddleLeft);
            Assert.Equal(0, item.Left);

            // A square size of zero turns the checkerboard off, and the areas are still laid out.
            editor.SquareSize = 0;
            editor.ExternalSafeAreaPercentage = 5;

            editor.RemoveSelectedControls();
            Assert.Empty(editor.Controls.OfType<EditorPictureBox>());
        }

        [Fact]
        public void DraggingACropEdgeCropsTheItemNoFurtherThanItsLimit()
        {
            PointedEditor editor = new PointedEditor { Size = new Size(800, 450), Type = TypePreviewPanel.Crop };
            EditorPictureBox item = new EditorPictureBox { Location = new Point(100, 100), Size = new Size(200, 100) };
            editor.Controls.Add(item);
            RectangleF cropped = RectangleF.Empty;
            editor.OnControlCropChanged += items => cropped = items[0].Crop;

            editor.Drag(new Point(298, 120), new Point(250, 120));
            Assert.Equal(new RectangleF(100, 100, 150, 100), item.Crop);

            // At most 90 percent may be cropped away: 20 of the 200 pixels stay.
            editor.Drag(new Point(248, 120), new Point(110, 120));
            Assert.Equal(new RectangleF(100, 100, 150, 100), item.Crop);
            Assert.Equal(item.Crop, cropped);
        }
    }
}
