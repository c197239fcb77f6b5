/*
 * Draws and runs a three-wheel slot game inside a panel. The panel starts on a text menu. A digit
 * key chooses which of the sixteen symbol images go on the wheels, builds three SlotWheel objects
 * over that shared set and renders a prize table bitmap. A click while no spin runs gives each
 * wheel a stop time and starts SpinSlotWheels, which moves onto the UI thread, polls every wheel's
 * Timer until all have stopped, then scores the middle row in CheckWinnings. OnPaint draws either
 * the menu or the wheels, payline, prize table and tally, and Escape returns to the menu.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

using TelneRel.Functions.SystemInfo;

namespace TelneRel.EasterEgg.SlotMachine
{
    class SlotMachinePanel : Panel
    {
        /// <summary>
        /// Shared by every SlotWheel for shuffling and stop times. It is null until a panel has
        /// been constructed, and each new panel replaces it.
        /// </summary>
        internal static Random RND = null;

        /// <summary>
        /// One symbol cell is 104 by 70. A wheel's bounds are one cell wide and three cells high.
        /// </summary>
        internal static Size ImgSize = new Size(104, 70);

        private List<SlotWheel> wheelList = null;

        /// <summary>
        /// Base payout unit: wins pay prize, its square or its cube.
        /// </summary>
        private int prize = 10;
        private Dictionary<int, Image> images = new Dictionary<int, Image>();
        private Image prices = null;

        /// <summary>
        /// Right edge of the wheel strip, set by CalculateSlotMachine. The status text is centred
        /// within it, and the prize table starts 4 px past it.
        /// </summary>
        private int maxWheelSize = 0;
        /// <summary>
        /// True from a click until CheckWinnings runs; clicks in between are ignored.
        /// </summary>
        private bool slotSpinning = false;

        private int winnings = 0;
        private int losses = 0;

        private string statusMessage = string.Empty;

        /// <summary>
        /// While this holds text, the menu is shown instead of the game. Clearing it is what
        /// switches to the game view.
        /// </summary>
        private string welcomeMessage = string.Empty;

        public SlotMachinePanel()
        {
            SetStyle(ControlStyles.UserPaint, true);
            SetStyle(ControlStyles.AllPaintingInWmPaint, true);
            SetStyle(ControlStyles.DoubleBuffer, true);

            // Keys 0 to 15 index the symbols. NewGame always keeps 13, 14 and 15, and
            // CheckWinnings pays most for those.
            images.Add(0, Helpers.StringToImage(Helpers.prune));
            images.Add(1, Helpers.StringToImage(Helpers.apple));
            images.Add(2, Helpers.StringToImage(Helpers.strawberry));
            images.Add(3, Helpers.StringToImage(Helpers.bell));
            images.Add(4, Helpers.StringToImage(Helpers.cherry));
            images.Add(5, Helpers.StringToImage(Helpers.diamond));
            images.Add(6, Helpers.StringToImage(Helpers.grape));
            images.Add(7, Helpers.StringToImage(Helpers.lemon));
            images.Add(8, Helpers.StringToImage(Helpers.banana));
            images.Add(9, Helpers.StringToImage(Helpers.orange));
            images.Add(10, Helpers.StringToImage(Helpers.watermelon));
            images.Add(11, Helpers.StringToImage(Helpers.horseshoe));
            images.Add(12, Helpers.StringToImage(Helpers.quatrefoil));
            images.Add(13, Helpers.StringToImage(Helpers.crown));
            images.Add(14, Helpers.StringToImage(Helpers.bar));
            images.Add(15, Helpers.StringToImage(Helpers.seven));

            // Seeded from the millisecond part of the clock, so there are only 1000 possible
            // seeds.
            RND = new Random(DateTime.UtcNow.Millisecond);

            welcomeMessage = "SLOT MACHINE" + Environment.NewLine +   //$NON-NLS-1$
                "1. " + "Easy" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                "2. " + "Hard" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                "3. " + "Rigged" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                "ESC to restart";   //$NON-NLS-1$

            // Format string for OnPaint: {0} takes winnings and {1} takes losses, and the dollar
            // signs are literal.
            statusMessage = "[Win: ${0}] [Loss: ${1}]";   //$NON-NLS-1$

            Font = new Font(FontFamily.GenericMonospace, 16f, FontStyle.Bold);
        }

        /// <summary>
        /// This is called when the control is disposed.
        /// </summary>
        /// <param name="disposing"></param>
        protected override void Dispose(bool disposing)
        {
            if (images != null)
            {
                // These Image objects are the same ones the wheels hold, since NewGame passes
                // references from this dictionary to them.
                foreach (Image img in images.Values) img.Dispose();
            }
            images = null;

            if (prices != null) prices.Dispose();
            prices = null;

            base.Dispose(disposing);
        }

        /// <summary>
        /// Raises the resize event and invalidates the entire surface of the control.
        /// </summary>
        /// <param name="eventargs"></param>
        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);
            // Only wheel positions follow the new size. The prize table keeps the size it had when
            // the game started.
            CalculateSlotMachine();
        }

        /// <summary>
        /// Raises the paint event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPaint(PaintEventArgs e)
        {
            if (!string.IsNullOrEmpty(welcomeMessage))
            {
                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Center;

                    e.Graphics.DrawString(welcomeMessage, Font, Brushes.Black, new RectangleF(0, 0, Width, Height), sf);
                }
            }
            else
            {
                if (wheelList != null)
                {
                    // Wheels are drawn before the background fill, so the fill covers their fourth
                    // image and anything shifted outside their bounds while scrolling.
                    foreach (SlotWheel wheel in wheelList) wheel.Draw(e.Graphics);
                }
                // Payline through the middle row. Wheels start at y 40 with 70 px cells, so the
                // middle row spans 110 to 180, and 70*2+5 = 145 is its centre.
                e.Graphics.DrawLine(Pens.Black,
                    new Point(4, ImgSize.Height * 2 + 5),
                    new Point(ImgSize.Width * 3 + 4 + 4, ImgSize.Height * 2 + 5));

                //Background
                using (Region reg = new Region(Bounds))
                {
                    if (wheelList != null)
                    {
                        // Excluding each wheel's bounds keeps the wheels and the payline over them
                        // visible. Everything else, including the 2 px gaps between wheels, is
                        // painted dark grey.
                        foreach (SlotWheel wheel in wheelList) reg.Exclude(wheel.Bounds);
                    }
                    e.Graphics.FillRegion(Brushes.DarkGray, reg);
                }

                //Print prizes
                if (prices != null) e.Graphics.DrawImage(prices, new Point(maxWheelSize + 4, 0));

                string status = string.Format(statusMessage, winnings, losses);

                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    sf.LineAlignment = StringAlignment.Near;

                    // The status sits in the 40 px band above the wheels, centred over their
                    // width.
                    e.Graphics.DrawString(status, this.Font, Brushes.Black, new RectangleF(0, 0, maxWheelSize, 40), sf);
                }
            }
        }

        /// <summary>
        /// Raises the mouse click event.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnMouseClick(MouseEventArgs e)
        {
            base.OnMouseClick(e);

            if (!string.IsNullOrEmpty(welcomeMessage)) return;
            if (slotSpinning) return;

            Spin();

            this.Invalidate();
        }

        internal void KeyPressedUp(KeyEventArgs e)
        {
            if (e == null) return;
            // Escape only refills the menu text. The wheels and tally stay until a digit key
            // starts a new game.
            if (e.KeyCode == Keys.Escape)
            {
                welcomeMessage = "SLOT MACHINE" + Environment.NewLine +   //$NON-NLS-1$
                    "1. " + "Easy" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                    "2. " + "Hard" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                    "3. " + "Rigged" + Environment.NewLine +   //$NON-NLS-1$ //$NON-NLS-2$
                    "ESC to restart";   //$NON-NLS-1$
                Invalidate();
            }

            if (e.KeyCode == Keys.D1)
            {
                // Digits act only while the menu is shown, so they cannot restart a game in
                // progress. Key 1 passes level 3, key 2 level 2 and key 3 level 1.
                if (string.IsNullOrEmpty(welcomeMessage)) return;

                NewGame(3);

                welcomeMessage = string.Empty;
                Invalidate();
            }
            else if (e.KeyCode == Keys.D2)
            {
                if (string.IsNullOrEmpty(welcomeMessage)) return;

                NewGame(2);

                welcomeMessage = string.Empty;
                Invalidate();
            }
            else if (e.KeyCode == Keys.D3)
            {
                if (string.IsNullOrEmpty(welcomeMessage)) return;

                NewGame(1);

                welcomeMessage = string.Empty;
                Invalidate();
            }
        }

        private void NewGame(int level)
        {
            losses = 0;
            winnings = 0;

            Dictionary<int, Image> slotList = new Dictionary<int, Image>();
            // Symbols 0 to 12 are kept when their key divides evenly by level, then 13, 14 and 15
            // are always added. Level 3 gives 0, 3, 6, 9, 12 plus those three (8 symbols), level 2
            // gives 10 symbols and level 1 gives all 16. Fewer symbols make matching triples more
            // likely.
            for (int idx = 0; idx <= 12; idx++)
            {
                if (idx % level != 0) continue;
                slotList.Add(idx, images[idx]);
            }

            slotList.Add(13, images[13]);
            slotList.Add(14, images[14]);
            slotList.Add(15, images[15]);

            // All three wheels share this dictionary, and each wheel has its own shuffled key
            // order.
            wheelList = new List<SlotWheel>() {
                new SlotWheel(slotList){SlotId = "wheel1"},   //$NON-NLS-1$
                new SlotWheel(slotList){SlotId = "wheel2"},   //$NON-NLS-1$
                new SlotWheel(slotList){SlotId = "wheel3"}    //$NON-NLS-1$
            };

            GenerateWins(slotList);

            CalculateSlotMachine();
            slotList = null;
        }

        private void GenerateWins(Dictionary<int, Image> slots)
        {
            if (slots == null || slots.Count <= 0) return;
            // Rows follow the entries in reverse order. With entries enumerated in the order they
            // were added, row 0 is key 15 and rows 1 and 2 are keys 14 and 13, matching the
            // payouts in CheckWinnings.
            List<Image> values = slots.Reverse().Select(a => a.Value).ToList();
            if (values == null || values.Count < 1) return;

            if (prices != null) prices.Dispose();

            // values[1] is the second row's image, key 14 under that order. From row 3 on, the
            // third cell shows the row symbol over this image, the case CheckWinnings pays prize
            // for.
            Image seven = values[1];
            // Height / values.Count is integer division done before conversion to float. For
            // example, a 480 px panel with 8 symbols gives rowH 60 and rowW 60 / 70 * 104 ≈ 89.1.
            float rowH = Height / values.Count;
            float rowW = rowH / ImgSize.Height * ImgSize.Width;

            // The payout text column is 1.7 cells wide, about 151 px in that example, and the font
            // size is rowH / 2.2 ≈ 27.
            int numWdth = (int)(1.7 * rowW);

            prices = new Bitmap(Width / 2, Height);
            using (Graphics g = Graphics.FromImage(prices))
            {
                g.Clear(Color.White);
                using (Font font = new Font(FontFamily.GenericMonospace, rowH / 2.2f, FontStyle.Bold))
                {
                    for (int idxY = 0; idxY < values.Count; idxY++)
                    {
                        for (int idxX = 0; idxX < 3; idxX++)
                        {
                            if (idxY > 2 && idxX == 2)
                            {
                                g.DrawImage(values[idxY], new RectangleF(idxX * rowW, idxY * rowH, rowW, rowH / 2));
                                g.DrawLine(Pens.Black,
                                    new PointF(idxX * rowW, idxY * rowH + rowH / 2),
                                    new PointF(idxX * rowW + rowW, idxY * rowH + rowH / 2));
                                g.DrawImage(seven, new RectangleF(idxX * rowW, idxY * rowH + rowH / 2, rowW, rowH / 2));
                            }
                            else
                            {
                                g.DrawImage(values[idxY], new RectangleF(idxX * rowW, idxY * rowH, rowW, rowH));
                            }
                        }

                        using (StringFormat sf = new StringFormat())
                        {
                            sf.Alignment = StringAlignment.Near;
                            sf.LineAlignment = StringAlignment.Center;

                            // Row 0 shows prize cubed (1000), rows 1 and 2 show prize squared
                            // (100) and the rest show prize (10).
                            if (idxY == 0) g.DrawString(string.Format("${0}", prize * prize * prize), font, Brushes.Black, new RectangleF(rowW * 3, idxY * rowH, numWdth, rowH), sf);   //$NON-NLS-1$
                            else if (idxY == 1) g.DrawString(string.Format("${0}", prize * prize), font, Brushes.Black, new RectangleF(rowW * 3, idxY * rowH, numWdth, rowH), sf);   //$NON-NLS-1$
                            else if (idxY == 2) g.DrawString(string.Format("${0}", prize * prize), font, Brushes.Black, new RectangleF(rowW * 3, idxY * rowH, numWdth, rowH), sf);   //$NON-NLS-1$
                            else g.DrawString(string.Format("${0}", prize), font, Brushes.Black, new RectangleF(rowW * 3, idxY * rowH, numWdth, rowH), sf);   //$NON-NLS-1$
                        }
                    }
                }
            }

            seven = null;
        }

        private void CalculateSlotMachine()
        {
            int startY = 40;
            int startX = 4;

            if (wheelList == null)
            {
                return;
            }

            for (int idx = 0; idx < wheelList.Count; idx++)
            {
                // Each wheel is one cell wide with 2 px between wheels, so x is 4, 110 and 216.
                // That makes maxWheelSize 320, and since the maximum is never reset it only grows.
                int newX = idx * ImgSize.Width + startX + idx * 2;
                Rectangle newBounds = new Rectangle(newX, startY,
                    ImgSize.Width, ImgSize.Height * 3);

                SlotWheel slotWheel = wheelList[idx];
                if (slotWheel == null)
                {
                    continue;
                }

                slotWheel.Bounds = newBounds;
                slotWheel = null;

                if (maxWheelSize < newX + ImgSize.Width) maxWheelSize = newX + ImgSize.Width;
            }
        }

        private void Spin()
        {
            // Each spin is counted here before its result is known. A win adds to winnings but
            // does not change this count.
            losses++;

            int baseSpin = 5000;
            for (int idx = 0; idx < wheelList.Count; idx++)
            {
                SlotWheel slotWheel = wheelList[idx];
                if (slotWheel == null)
                {
                    continue;
                }
                // Stop times rise by 2000 ms per wheel, and SetDuration adds a random 0 to 999 ms.
                // Wheel 1 stops within 5000 to 5999 ms, wheel 2 within 7000 to 7999 and wheel 3
                // within 9000 to 9999, so they always stop left to right.
                slotWheel.SetDuration(baseSpin + (idx * 2000));
                slotWheel = null;
            }

            MethodInvoker sss = new MethodInvoker(this.SpinSlotWheels);
            // Delegate BeginInvoke starts SpinSlotWheels asynchronously. Its returned IAsyncResult
            // is not null, so slotSpinning is set and blocks further clicks until CheckWinnings
            // clears it.
            slotSpinning = (sss.BeginInvoke(null, null) != null);
            sss = null;
        }

        private void SpinSlotWheels()
        {
            // When called off the UI thread, the method posts itself to the panel's thread and
            // returns. This way the loop and every wheel and Invalidate call run on the thread
            // that owns the control.
            if (InvokeRequired)
            {
                BeginInvoke(new SpinSlotWheelsCallback(SpinSlotWheels));
                return;
            }

            if (wheelList != null)
            {
                // Resets the step interval to 50 ms, because each wheel's Timer raised it during
                // the previous spin.
                foreach (SlotWheel wheel in wheelList) wheel.SpinScrollDelay = 50;
            }

            System.Diagnostics.Stopwatch sw = new System.Diagnostics.Stopwatch();
            sw.Start();

            while (true)
            {
                bool isComplete = true;
                if (wheelList == null) break;

                foreach (SlotWheel slot in wheelList)
                {
                    if (slot == null) continue;
                    // One stopwatch times all wheels. Timer returns true once this elapsed time
                    // reaches the wheel's duration, and a repaint is requested while any wheel
                    // still moves.
                    if (slot.Timer(sw.ElapsedMilliseconds, out long _)) continue;
                    isComplete = false;
                    Invalidate();
                }
                if (isComplete) break;

                LibSystem.ShortWaitMsec(17);
            }

            Invalidate();
            CheckWinnings();
        }

        private void CheckWinnings()
        {
            slotSpinning = false;
            // The spin flag is cleared first, so a new click is accepted even when scoring returns
            // early.
            if (wheelList == null || wheelList.Count < 3) return;

            // CurrentValue is the symbol key in each wheel's middle row, the one under the
            // payline.
            var valueA = wheelList[0].CurrentValue;
            var valueB = wheelList[1].CurrentValue;
            var valueC = wheelList[2].CurrentValue;

            int winPoint = 0;

            //3 Matching Icons in the same line
            if (valueA == valueB && valueB == valueC)
            {
                // With prize 10, three key 15 pay 1000, three key 14 or 13 pay 100, and any other
                // triple pays 10.
                if (valueA == 15) winPoint = prize * prize * prize;
                else if (valueA == 14) winPoint = prize * prize;
                else if (valueA == 13) winPoint = prize * prize;
                else winPoint = prize;
            }
            //Exactly one bar in the line and the other two icons matching
            else if ((valueA == 14 && valueB != 14 && valueC != 14) ||
                (valueB == 14 && valueA != 14 && valueC != 14) ||
                (valueC == 14 && valueB != 14 && valueA != 14))
            {
                // With exactly one key 14 on the line, any pair that includes it cannot match, so
                // this holds only when the other two symbols match each other.
                if (valueA == valueB || valueB == valueC || valueC == valueA)
                {
                    winPoint = prize;
                }
            }

            if (winPoint <= 0) return;
            winnings += winPoint;

            Invalidate();
        }

        /// <summary>
        /// Fisher–Yates shuffle in place using the shared RND, which a panel constructor must
        /// already have set. Next(n--) picks k from 0 to n-1 using the old n, then swaps the last
        /// unshuffled slot n with k. Arrays of length 0 or 1 are left as they are.
        /// </summary>
        public static void Shuffle<T>(T[] array)
        {
            int n = array.Length;
            while (n > 1)
            {
                var k = RND.Next(n--);
                var temp = array[n];
                array[n] = array[k];
                array[k] = temp;
            }
        }

        private delegate void SpinSlotWheelsCallback();
    }
}
