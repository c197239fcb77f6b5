/*
 * Replaces the contents of a form that has a single child control with a panel showing three
 * date/time rows, an odometer and a flux capacitor control. Digits typed on the numeric keypad
 * build a destination date, and '+'/'-' key presses raise or lower the speed. When the speed
 * reaches 88, the panel raises its OnRefreshRequest with the destination as sender. The outer
 * class then writes that date to the system clock through SetSystemTime and exits the application.
 * Initialize must run first, because it creates the panel and wires the form's key events to it.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using System.Runtime.InteropServices;

namespace TelneRel.EasterEgg.BackToTheFuture
{
    /// <summary>
    /// Holds the panel created by Initialize and the Win32 clock call; the panel's refresh request
    /// is the only path shown to ChangeDatetime and ShutDown.
    /// </summary>
    class BackToTheFuture : IEasterEgg
    {
        #region Initialize

        #region Constructor/Dispose

        public BackToTheFuture()
        {
        }

        #endregion

        /// <summary>
        /// Fixed value returned by the read-only Key property.
        /// </summary>
        string key = "986";
        public event RefreshRequest OnRefreshRequest;

        public string Key
        {
            get { return key; }
        }

        /// <summary>
        /// Null before Initialize and after Dispose; the KeyPress handler checks for null before
        /// forwarding.
        /// </summary>
        BackToTheFuturePanel picEasterEgg = null;

        public bool Initialize(Form form)
        {
            bool initialized = false;

            #region Input validation

            if (form == null) return initialized;
            if (form.Controls == null) return initialized;
            // Exactly one top-level control is required; its children are the ones hidden, and the
            // panel is sized to it.
            if (form.Controls.Count != 1) return initialized;

            Control mainControl = form.Controls[0];
            if (mainControl == null) return initialized;
            if (mainControl.Controls == null) return initialized;

            #endregion

            // Hides every existing child so only the new panel shows; nothing in this class makes
            // them visible again.
            foreach (Control c in mainControl.Controls) c.Visible = false;

            picEasterEgg = new BackToTheFuturePanel();
            picEasterEgg.BackColor = Color.DarkGray;
            picEasterEgg.Location = new Point(0, 0);
            picEasterEgg.Name = "picEasterEgg";
            // The size is taken once from mainControl; the panel's OnResize then lays out its
            // children from it.
            picEasterEgg.Size = new Size(mainControl.Width, mainControl.Height);
            picEasterEgg.TabIndex = 19;
            picEasterEgg.TabStop = false;
            picEasterEgg.Visible = true;
            mainControl.Controls.Add(picEasterEgg);

            // KeyPreview lets the form see key events before the focused child, so digits and +/-
            // reach the panel whichever control has focus.
            form.KeyPreview = true;
            // KeyUp supplies KeyCode, which the keypad digit reader uses; KeyPress supplies the
            // typed character, which the '+'/'-' speed logic uses.
            form.KeyUp    += (s, e) => { picEasterEgg.KeyPressedUp(e); };
            form.KeyPress += (s, e) => { if (picEasterEgg != null) picEasterEgg.KeyPressed(e); };

            // The panel passes the destination DateTime as the sender, so the cast is needed; the
            // clock is set before the exit is requested.
            picEasterEgg.OnRefreshRequest += (s, e) =>
            {
                ChangeDatetime((DateTime)s);
                ShutDown();
            };
            initialized = true;

            return initialized;
        }
        /// <summary>
        /// The panel's own Dispose override disposes its child panels.
        /// </summary>
        public void Dispose()
        {
            if (picEasterEgg != null) picEasterEgg.Dispose();
            picEasterEgg = null;
        }
        #endregion

        #region Shutdown/Set System DateTime

        /// <summary>
        /// Any exception from Application.Exit is swallowed.
        /// </summary>
        void ShutDown()
        {
            try { Application.Exit(); }
            catch { }
        }

        /// <summary>
        /// SetSystemTime expects UTC, so the destination is converted first; DateTimeMaker builds
        /// values of unspecified kind, which ToUniversalTime treats as local, e.g. 10:00 at UTC+2
        /// is written as 08:00. Seconds are always 0 from DateTimeMaker, and wDayOfWeek and
        /// wMilliseconds stay 0.
        /// </summary>
        void ChangeDatetime(DateTime dt)
        {
            dt = dt.ToUniversalTime();
            SYSTEMTIME st = new SYSTEMTIME();

            st.wYear      = (ushort)dt.Year;
            st.wMonth     = (ushort)dt.Month;
            st.wDay       = (ushort)dt.Day;
            st.wHour      = (ushort)dt.Hour;
            st.wMinute    = (ushort)dt.Minute;
            st.wSecond    = (ushort)dt.Second;

            // Exceptions from the native call are swallowed.
            try
            {
                UInt32 retVal = SetSystemTime(ref st);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Win32 call that sets the system clock from a UTC SYSTEMTIME; it returns nonzero on
        /// success.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        private static extern uint SetSystemTime(ref SYSTEMTIME st);

        /// <summary>
        /// Sequential layout passes fields in declaration order, so the order and ushort sizes must
        /// match the native SYSTEMTIME.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        struct SYSTEMTIME
        {
            public ushort wYear;
            public ushort wMonth;
            public ushort wDayOfWeek;
            public ushort wDay;
            public ushort wHour;
            public ushort wMinute;
            public ushort wSecond;
            public ushort wMilliseconds;
        }
        #endregion
    }

    #region BackToTheFuturePanel

    /// <summary>
    /// Owns the three date panels, the odometer and the flux control, and turns key input into
    /// destination changes and speed changes.
    /// </summary>
    class BackToTheFuturePanel : Panel
    {
        #region Initialize

        /// <summary>
        /// Raised with the destination DateTime as sender rather than the panel, and
        /// EventArgs.Empty.
        /// </summary>
        public event EventHandler<EventArgs> OnRefreshRequest;

        /* maker    = date time maker
         * future   = destination date time panel
         * present  = present date time panel
         * past     = last temporal jump date time panel
         * odometer = odometer panel */
        DateTimeMaker maker = null;
        DateTimePanel future = null, 
                      present = null, 
                      past = null;
        OdometerPanel odometer = null;

        /* step     = speed programming
         * mphCount = mph counter
         * flux     = flux capacitor panel */
        decimal step = new decimal(0.1);
        /// <summary>
        /// Counts character presses since the last key release; it selects the size of the speed
        /// step, see the thresholds in KeyPressed.
        /// </summary>
        int mphCounter = 0;
        FluxCapacitor flux = null;

        public BackToTheFuturePanel()
        {
            this.DoubleBuffered = true;

            // instantiate panels
            future = new DateTimePanel();
            future.Color = Color.Red;
            // MinValue means no destination yet: the row draws blank and KeyPressed ignores speed
            // keys.
            future.DateTime = DateTime.MinValue;
            future.Text = "DESTINATION TIME";

            present = new DateTimePanel();
            present.Color = Color.Lime;
            // Set once here; nothing in this class updates it later.
            present.DateTime = DateTime.Now;
            present.Text = "PRESENT TIME";

            past = new DateTimePanel();
            past.Color = Color.Orange;
            past.DateTime = new DateTime(1986, 10, 26, 1, 21, 0);
            past.Text = "LAST TIME DEPARTED";

            // The maker starts from MinValue, so fields not yet typed keep its parts (year 1,
            // January, day 1, 00:00).
            maker = new DateTimeMaker(future.DateTime);

            odometer = new OdometerPanel();
            flux = new FluxCapacitor();

            // add them to Control.ControlCollection
            this.Controls.Add(odometer);
            this.Controls.Add(flux);
            this.Controls.Add(past);
            this.Controls.Add(present);
            this.Controls.Add(future);

            // set custom font
            SetFont();
        }
        /* SET FONT */
        private void SetFont()
        {
            // Looks for an installed family whose name starts with "DS-Digital". If none is found,
            // the panel keeps its current font. Either way every child receives the panel's font,
            // which DateTimePanel uses for its digits.
            using (InstalledFontCollection installedFontCollection = new InstalledFontCollection())
            {
                foreach (FontFamily f in installedFontCollection.Families)
                    if (f != null && f.Name.StartsWith("DS-Digital"))
                    {
                        this.Font = new Font(f, 24);
                        break;
                    }
            }
            foreach (Control ctrl in this.Controls)
                if (ctrl != null) ctrl.Font = this.Font;
        }
        #endregion

        #region KeyPressed/KeyPressedUp

        /* Keyboard digits = numbers
         * DateTimeMaker.Digit = number of keyboard digits programms month, day, year, hour, minute */

        // Keyboard digit released make future dt changes
        public void KeyPressedUp(KeyEventArgs e)
        {
            // Runs on every key release. Only keypad digits change the destination, but any
            // release resets the step and the counter, so acceleration restarts at 0.1 after
            // letting go of '+'.
            if (maker == null) return;
            if (future == null) return;

            // Digit returns true only when a whole field was parsed and applied, so the
            // destination row repaints only then.
            if (maker.Digit(e.KeyCode)) future.DateTime = maker.DateTime;

            step = new decimal(0.1);
            mphCounter = 0;
        }
        // Keyboard +/- accelerate/decelerate speed
        public void KeyPressed(KeyPressEventArgs e)
        {

            if (odometer == null) return;
            if (flux == null) return;
            if (future == null) return;
            // Speed cannot change until a full field has been typed, since the destination stays
            // MinValue until then.
            if (future.DateTime == DateTime.MinValue) return;

            if (e.KeyChar == '+')
            {
                // Clamping at 88 lets the equality test below match exactly; decimal keeps sums of
                // 0.1 exact, where double would drift.
                if (odometer.MPH + step > 88)
                    odometer.MPH = 88;
                else
                    odometer.MPH += step;

                // On 88 mph, time travel
                if (odometer.MPH == 88 && OnRefreshRequest != null)
                    OnRefreshRequest(future.DateTime, EventArgs.Empty);
            }
            else if (e.KeyChar == '-')
            {
                // Floors the speed at 0 instead of going negative.
                if (odometer.MPH <= step)
                    odometer.MPH = 0;
                else
                    odometer.MPH += (-step);
            }
            // Maps speed to a flux speed from 1 to 9; e.g. 45.3 / 10 = 4.53, truncated to 4, plus
            // 1 gives 5, and 88 gives 9. This runs for any character, not only '+' or '-'.
            flux.Speed = (int)(odometer.MPH / 10) + 1;

            mphCounter++;
            // The step changes after the press that crosses a threshold. Presses 1–11 use 0.1,
            // 12–21 use 0.3, 22–31 use 0.8, and later presses use 1.5, with the counter held at
            // 30. Holding '+' from 0 reaches 12.1 after 31 presses and 88 on the 82nd press.
            if (mphCounter > 30)
            {
                step = new decimal(1.5);
                mphCounter = 30;
            }
            else if (mphCounter > 20)
                step = new decimal(0.8);
            else if (mphCounter > 10)
                step = new decimal(0.3);
        }
        #endregion

        #region Dispose/OnResize Events

        /// <summary>
        /// Disposes each child panel before the base Panel.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (future != null)   future.Dispose();
            if (past != null)     past.Dispose();
            if (present != null)  present.Dispose();
            if (flux != null)     flux.Dispose();
            if (odometer != null) odometer.Dispose();

            base.Dispose(disposing);
        }
        /// <summary>
        /// Splits the height into thirds for the three 350-wide rows at x=2, then centres the
        /// odometer at the bottom and the flux control near the top of the area right of x=350. For
        /// example, a panel 800 wide and 600 high gives h=200 and rows at y=10, 210 and 410. The
        /// odometer then sits at (533, 555) and the flux control at (500, 25). DateTimePanel's
        /// MinimumSize keeps each row at least 50 high.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            int h = this.Height / 3;
            if (future != null)
            {
                future.Location = new Point(2, 10);
                future.Height = h;
                future.Width = 350;
            }
            if (present != null)
            {
                present.Location = new Point(2, 10 + h);
                present.Height = h;
                present.Width = 350;
            }
            if (past != null)
            {
                past.Location = new Point(2, 10 + (h * 2));
                past.Height = h;
                past.Width = 350;
            }
            if (odometer != null)
            {
                odometer.Size = new Size(84, 40);
                odometer.Location = new Point((Width - 350) / 2 - odometer.Width / 2 + 350,
                    Height - odometer.Height - 5);
            }
            if (flux != null)
            {
                flux.Size = new Size(150, 180);
                flux.Location = new Point((Width - 350) / 2 - flux.Width / 2 + 350,  25);
            }
        }
        #endregion

        #region DateTimeMaker

        /// <summary>
        /// Builds a DateTime from keypad digits in the fixed order month, day, year, hour, minute,
        /// then wraps back to month.
        /// </summary>
        private class DateTimeMaker
        {
            #region Properties

            public DateTime DateTime { get; set; }

            /// <summary>
            /// The field that the next completed group of digits sets.
            /// </summary>
            DateTimeStep step = DateTimeStep.Month;
            enum DateTimeStep { Month, Day, Year, Hour, Minute };

            #endregion

            #region Constructor

            public DateTimeMaker(DateTime dt)
            {
                this.DateTime = dt;
            }
            #endregion

            /// <summary>
            /// counter and digit collect the keystrokes of the current field; counter resets when
            /// the field length is reached.
            /// </summary>
            int counter = 0;
            string digit = "";

            public bool Digit(Keys code)
            {
                bool digits = false;

                int key = (int)code;
                // Codes 96–105 are Keys.NumPad0 to NumPad9, so only the numeric keypad is read;
                // key - 96 is the digit, e.g. NumPad7 (103) gives 7.
                if (key < 96 || key > 105) return digits;

                digit += (key - 96).ToString();
                counter++;

                // Year needs four digits and the other fields two. For example, typing 1 2 2 5 1 9
                // 5 5 0 6 3 0 sets month 12, day 25, year 1955, hour 06 and minute 30. Hours are
                // typed on the 24-hour clock.
                int min = step == DateTimeStep.Year ? 4 : 2;
                if (counter >= min)
                {
                    counter = 0;

                    #region Programm DateTime step
                    int time;
                    if (!int.TryParse(digit, out time))
                    {
                        step = DateTimeStep.Month;
                        return digits;
                    }
                    digit = string.Empty;

                    // Out-of-range values (month 13, hour 24, minute 75, year 0000, or a day the
                    // held month and year lack) make the constructor throw. The field is then
                    // dropped without advancing step, and because digit and counter were already
                    // cleared, the next digits retry the same field. For example, month 02 then
                    // day 29 fails while the year is still 1.
                    try
                    {
                        if (step == DateTimeStep.Month)
                            this.DateTime = new DateTime(DateTime.Year, time, DateTime.Day,
                                DateTime.Hour, DateTime.Minute, 0);
                        else if (step == DateTimeStep.Day)
                            this.DateTime = new DateTime(DateTime.Year, DateTime.Month, time,
                                DateTime.Hour, DateTime.Minute, 0);
                        else if (step == DateTimeStep.Year)
                            this.DateTime = new DateTime(time, DateTime.Month, DateTime.Day,
                                DateTime.Hour, DateTime.Minute, 0);
                        else if (step == DateTimeStep.Hour)
                            this.DateTime = new DateTime(DateTime.Year, DateTime.Month, DateTime.Day,
                                time, DateTime.Minute, 0);
                        else if (step == DateTimeStep.Minute)
                            this.DateTime = new DateTime(DateTime.Year, DateTime.Month, DateTime.Day,
                                DateTime.Hour, time, 0);
                    }
                    catch
                    {
                        return digits;
                    }
                    #endregion

                    // Moves to the next field; after Minute it wraps, so a sixth group of digits
                    // sets the month again.
                    step++;
                    if (step > DateTimeStep.Minute)
                        step = DateTimeStep.Month;

                    // Tells KeyPressedUp to copy DateTime into the destination row.
                    digits = true;
                }
                return digits;
            }
        }
        #endregion
    }
    #endregion

    #region DateTimePanel

    /// <summary>
    /// Draws one row of labelled black boxes for month, day, year, hour and minute, two AM/PM lamps
    /// and a caption box, all at fixed pixel positions.
    /// </summary>
    class DateTimePanel : Panel
    {
        #region Initialize

        /// <summary>
        /// Repaints only when the value changes; MinValue leaves every box empty and both lamps
        /// grey.
        /// </summary>
        public DateTime DateTime
        {
            get { return dt; }
            set
            {
                if (dt == value) return;
                dt = value;
                this.Invalidate();
            }
        }

        /// <summary>
        /// All are Rectangle.Empty until the first OnResize sets them, so nothing visible is drawn
        /// before that.
        /// </summary>
        Rectangle
        rectText    = Rectangle.Empty,  // text with a panal description

        /* labels are words: MONTH, DAY, YEAR, AM, PM, HOUR, MINUTE located 
         * above datetime rectangles */
        labelMonth  = Rectangle.Empty,  // month text
        rectMonth   = Rectangle.Empty,  // month rectangle

        labelDay    = Rectangle.Empty,  // day text
        rectDay     = Rectangle.Empty,  // day rectangle

        labelYear   = Rectangle.Empty,  // year text
        rectYear    = Rectangle.Empty,  // year rectangle

        labelAM     = Rectangle.Empty,  // AM text
        rectAM      = Rectangle.Empty,  // AM rectangle

        labelPM     = Rectangle.Empty,  // PM text
        rectPM      = Rectangle.Empty,  // PM rectangle

        labelHour   = Rectangle.Empty,  // hour text
        rectHour    = Rectangle.Empty,  // hour rectangle

        labelMinute = Rectangle.Empty,  // minute text
        rectMinute  = Rectangle.Empty;  // minute rectangle


        DateTime dt = DateTime.MinValue;           // datetime

        #region Color

        Color col = Color.White;
        /// <summary>
        /// Colour of the digit text only; labels, lamps and caption use fixed brushes.
        /// </summary>
        public Color Color
        {
            get { return col; }
            set
            {
                if (col == value) return;
                col = value;
                this.Invalidate();
            }
        }
        #endregion

        #region Constructor

        public DateTimePanel()
        {
            DoubleBuffered = true;
            BackColor = Color.DarkGray;
            // The layout set in OnResize spans 350 pixels across.
            MinimumSize = new Size(350, 50);
        }

        #endregion

        #region OnPaint

        /// <summary>
        /// Labels and caption use a bold Arial 9, while the digits use the control's Font, which
        /// the parent sets through SetFont.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);

            Graphics g = e.Graphics;
            g.SmoothingMode = SmoothingMode.HighQuality;
            g.InterpolationMode = InterpolationMode.HighQualityBicubic;
            g.TextRenderingHint = TextRenderingHint.AntiAlias;

            using (Font fb = new Font("Arial", 9.0f, FontStyle.Bold))
            using (SolidBrush br = new SolidBrush(col))
            using (StringFormat sf = new StringFormat())
            {
                sf.Alignment = StringAlignment.Center;

                #region Month Rectangle

                g.FillRectangle(Brushes.DarkRed, labelMonth);
                g.DrawString("MONTH", fb, Brushes.White, labelMonth, sf);

                g.FillRectangle(Brushes.Black, rectMonth);
                // InvariantCulture gives English month names, uppercased, e.g. DECEMBER.
                if (dt != DateTime.MinValue)
                    g.DrawString(dt.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture)
                        .ToUpper(), Font, br, rectMonth, sf);
                #endregion

                #region Day Rectangle

                g.FillRectangle(Brushes.DarkRed, labelDay);
                g.DrawString("DAY", fb, Brushes.White, labelDay, sf);

                g.FillRectangle(Brushes.Black, rectDay);
                if (dt != DateTime.MinValue)
                    g.DrawString(dt.ToString("dd"), Font, br, rectDay, sf);

                #endregion

                #region Year Rectangle

                g.FillRectangle(Brushes.DarkRed, labelYear);
                g.DrawString("YEAR", fb, Brushes.White, labelYear, sf);

                g.FillRectangle(Brushes.Black, rectYear);
                if (dt != DateTime.MinValue)
                    g.DrawString(dt.ToString("yyyy"), Font, br, rectYear, sf);
                #endregion

                #region AM Rectangle

                g.FillRectangle(Brushes.DarkRed, labelAM);
                g.DrawString("AM", fb, Brushes.White, labelAM, sf);

                // The AM lamp lights for hours 0–11 and the PM lamp for 12–23.
                g.FillEllipse(dt != DateTime.MinValue && dt.Hour < 12
                    ? Brushes.Yellow : Brushes.Gray, rectAM);
                #endregion

                #region PM Rectangle

                g.FillRectangle(Brushes.DarkRed, labelPM);
                g.DrawString("PM", fb, Brushes.White, labelPM, sf);

                g.FillEllipse(dt != DateTime.MinValue && dt.Hour >= 12
                    ? Brushes.Yellow : Brushes.Gray, rectPM);
                #endregion

                #region Hour Rectangle

                g.FillRectangle(Brushes.DarkRed, labelHour);
                g.DrawString("HOUR", fb, Brushes.White, labelHour, sf);

                g.FillRectangle(Brushes.Black, rectHour);
                // "hh" is the 12-hour clock, so 00:30 shows 12 and 13:30 shows 01; the lamps mark
                // the half of the day.
                if (dt != DateTime.MinValue)
                    g.DrawString(dt.ToString("hh", System.Globalization.CultureInfo.InvariantCulture),
                        Font, br, rectHour, sf);
                #endregion

                #region Minute Rectangle

                g.FillRectangle(Brushes.DarkRed, labelMinute);
                g.DrawString("MIN", fb, Brushes.White, labelMinute, sf);

                g.FillRectangle(Brushes.Black, rectMinute);
                if (dt != DateTime.MinValue)
                    g.DrawString(dt.ToString("mm"), Font, br, rectMinute, sf);

                #endregion

                #region Text

                // The caption comes from the control's Text, e.g. "DESTINATION TIME".
                g.FillRectangle(Brushes.Black, rectText);
                if (!String.IsNullOrEmpty(Text))
                    g.DrawString(Text, fb, Brushes.White, rectText, sf);

                #endregion
            }
        }
        #endregion

        #region OnResize

        /// <summary>
        /// The coordinates are constant and ignore the new size; anything beyond x=350 or y=62
        /// stays background.
        /// </summary>
        protected override void OnResize(EventArgs e)
        {
            base.OnResize(e);

            labelMonth = new Rectangle(15, 0, 50, 12);
            rectMonth = new Rectangle(10, 15, 60, 30);

            labelDay = new Rectangle(87, 0, 31, 12);
            rectDay = new Rectangle(80, 15, 45, 30);

            labelYear = new Rectangle(155, 0, 40, 12);
            rectYear = new Rectangle(135, 15, 80, 30);

            labelAM = new Rectangle(220, 10, 26, 10);
            rectAM = new Rectangle(229, 20, 8, 8);

            labelPM = new Rectangle(220, 30, 26, 10);
            rectPM = new Rectangle(229, 40, 8, 8);

            labelHour = new Rectangle(252, 0, 45, 12);
            rectHour = new Rectangle(252, 15, 45, 30);

            labelMinute = new Rectangle(312, 0, 31, 12);
            rectMinute = new Rectangle(305, 15, 45, 30);

            rectText = new Rectangle(100, 50, 150, 12);
        }
        #endregion      
    }
    #endregion
    #endregion
}
