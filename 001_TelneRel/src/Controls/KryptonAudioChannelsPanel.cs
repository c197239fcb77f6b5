/*
 * Shows a patch panel that links input buttons stacked on the left to output buttons on the right,
 * and draws a line for each link. Each link is kept on both ends in the buttons' Channels lists:
 * an output lists its inputs and an input lists its outputs. The AudioChannels string is parsed
 * into these lists by FillAudioChannels and rebuilt from the outputs by GetAudioChannels. The user
 * checks a button on one side and then one on the other. The second click's handler toggles that
 * link, clears both checks, raises AudioChannelChanged and repaints.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using ComponentFactory.Krypton;
using ComponentFactory.Krypton.Toolkit;

namespace TelneRel.Controls
{
    public class KryptonAudioChannelsPanel : KryptonPanel
    {
        #region //Members

        /// <summary>
        /// Raised after a click toggles a link and after AudioChannels is assigned a new value. It
        /// is not raised when the value assigned equals the current one.
        /// </summary>
        public event EventHandler AudioChannelChanged;

        private KryptonCheckSet inputs = null;
        private KryptonCheckSet outputs = null;
        /// <summary>
        /// Both check sets are built with this many buttons and are later indexed directly from 0
        /// to numChannels - 1. Every loop in the class assumes they hold exactly that many.
        /// </summary>
        private int numChannels = 16;
        /// <summary>
        /// Gap in pixels at the panel edges and between rows of buttons.
        /// </summary>
        private int marginCorners = 3;

        private string audioChannels = string.Empty;
        /// <summary>
        /// One comma-separated entry per output, each a '+'-joined list of input indices, with "-1"
        /// for no link. For example "0+2,-1,5" links output 0 to inputs 0 and 2, leaves output 1
        /// unlinked and links output 2 to input 5.
        /// </summary>
        public string AudioChannels
        {
            get
            {
                // The getter always rebuilds the value from the buttons, so the field only caches
                // the last result.
                audioChannels = GetAudioChannels();
                return audioChannels;
            }
            set
            {
                // Skips parsing and the change event when the value already matches the buttons'
                // current state.
                if (string.Compare(value, GetAudioChannels()) == 0) return;
                audioChannels = value;
                FillAudioChannels();
            }
        }

        #endregion


        #region //Constructor

        public KryptonAudioChannelsPanel()
        {
            marginCorners = 3;

            // The buttons must exist before AudioChannels is set, because FillAudioChannels
            // indexes them.
            InitializeCheckButtons();
            // The default links each output to the input of the same index.
            AudioChannels = "0,1,2,3,4,5,6,7,8,9,10,11,12,13,14,15";
        }

        #endregion


        #region //Initialization

        private void InitializeCheckButtons()
        {
            InitializeInputsCheckButtons();
            InitializeOutputsCheckButtons();
        }

        private void InitializeInputsCheckButtons()
        {
            inputs = new KryptonCheckSet();
            // AllowUncheck lets a handler clear the checked button by setting CheckedButton to
            // null.
            inputs.AllowUncheck = true;

            for (int i = 0; i < numChannels; i++)
            {
                KryptonAudioChannelsCheckButton chk = new KryptonAudioChannelsCheckButton(i, ButtonAudioChannelsMode.In);
                chk.CheckedChanged += new EventHandler(CheckButtonAudioIn_CheckedChanged);

                inputs.CheckButtons.Add(chk);
                // Inputs and outputs are children of the panel and are also grouped in their own
                // check set, so only one button per side can be checked at a time.
                this.Controls.Add(chk);

                chk = null;
            }
        }

        private void InitializeOutputsCheckButtons()
        {
            outputs = new KryptonCheckSet();
            outputs.AllowUncheck = true;

            for (int i = 0; i < numChannels; i++)
            {
                KryptonAudioChannelsCheckButton chk = new KryptonAudioChannelsCheckButton(i, ButtonAudioChannelsMode.Out);
                chk.CheckedChanged += new EventHandler(CheckButtonAudioOut_CheckedChanged);

                outputs.CheckButtons.Add(chk);
                this.Controls.Add(chk);

                chk = null;
            }
        }


        private void DeInitializeCheckButtons()
        {
            DeInitializeInputsCheckButtons();
            DeInitializeOutputsCheckButtons();
        }

        private void DeInitializeInputsCheckButtons()
        {
            if (inputs == null) return;

            while (inputs.CheckButtons.Count > 0)
            {
                // Always takes the first item, since RemoveAt(0) shifts the rest down. A button of
                // another type ends the loop, and Clear then drops what remains.
                KryptonAudioChannelsCheckButton chk = inputs.CheckButtons[0] as KryptonAudioChannelsCheckButton;
                if (chk == null) break;
                inputs.CheckButtons.RemoveAt(0);

                chk.CheckedChanged -= new EventHandler(CheckButtonAudioIn_CheckedChanged);
                chk.Dispose();
                chk = null;
            }

            inputs.CheckButtons.Clear();
            inputs.Dispose();
            inputs = null;
        }

        private void DeInitializeOutputsCheckButtons()
        {
            if (outputs == null) return;

            while (outputs.CheckButtons.Count > 0)
            {
                KryptonAudioChannelsCheckButton chk = outputs.CheckButtons[0] as KryptonAudioChannelsCheckButton;
                if (chk == null) break;
                outputs.CheckButtons.RemoveAt(0);

                chk.CheckedChanged -= new EventHandler(CheckButtonAudioOut_CheckedChanged);
                chk.Dispose();
                chk = null;
            }

            outputs.CheckButtons.Clear();
            outputs.Dispose();
            outputs = null;
        }

        #endregion


        #region //Event Handlers

        private void CheckButtonAudioIn_CheckedChanged(object sender, EventArgs e)
        {
            // A link is only made once a button on the other side is already checked; otherwise
            // this click just waits for the second one.
            if (outputs.CheckedButton == null) return;

            //! INPUTS - y OUTPUTS+

            KryptonAudioChannelsCheckButton chkReferenceIn = sender as KryptonAudioChannelsCheckButton;
            // Returns on unchecking, so the uncheck below and the clearing of the other side do
            // not toggle the link again.
            if (chkReferenceIn == null || !chkReferenceIn.Checked) return;

            KryptonAudioChannelsCheckButton chkReferenceOut = outputs.CheckedButton as KryptonAudioChannelsCheckButton;
            if (chkReferenceOut == null || chkReferenceOut.Channels == null ) return;

            // A pair that is already linked is unlinked and a new pair is linked. Both ends' lists
            // are updated so drawing from the inputs and saving from the outputs agree.
            if (chkReferenceOut.Channels.Contains(chkReferenceIn.Index))
            {
                chkReferenceOut.Channels.Remove(chkReferenceIn.Index);

                if (chkReferenceIn.Channels.Contains(chkReferenceOut.Index))
                    chkReferenceIn.Channels.Remove(chkReferenceOut.Index);
            }
            else
            {
                chkReferenceOut.Channels.Add(chkReferenceIn.Index);

                if (!chkReferenceIn.Channels.Contains(chkReferenceOut.Index))
                    chkReferenceIn.Channels.Add(chkReferenceOut.Index);
            }

            // Clears both selections so the next link starts from a fresh first click.
            chkReferenceIn.Checked = false;
            chkReferenceIn = null;
            chkReferenceOut = null;

            outputs.CheckedButton = null;

            //trigger events
            if (AudioChannelChanged != null)
                AudioChannelChanged(this, EventArgs.Empty);

            //redraw
            Invalidate();
        }

        private void CheckButtonAudioOut_CheckedChanged(object sender, EventArgs e)
        {
            // Mirror of the input handler with the roles swapped: an input checked first, then
            // this output, toggles their link.
            if (inputs.CheckedButton == null) return;

            //! OUTPUTS - y INPUTS+

            KryptonAudioChannelsCheckButton chkReferenceOut = sender as KryptonAudioChannelsCheckButton;
            if (chkReferenceOut == null || !chkReferenceOut.Checked) return;

            KryptonAudioChannelsCheckButton chkReferenceIn = inputs.CheckedButton as KryptonAudioChannelsCheckButton;
            if (chkReferenceIn == null || chkReferenceIn.Channels == null) return;

            if (chkReferenceIn.Channels.Contains(chkReferenceOut.Index))
            {
                chkReferenceIn.Channels.Remove(chkReferenceOut.Index);

                if (chkReferenceOut.Channels.Contains(chkReferenceIn.Index))
                    chkReferenceOut.Channels.Remove(chkReferenceIn.Index);
            }
            else
            {
                chkReferenceIn.Channels.Add(chkReferenceOut.Index);

                if (!chkReferenceOut.Channels.Contains(chkReferenceIn.Index))
                    chkReferenceOut.Channels.Add(chkReferenceIn.Index);
            }

            chkReferenceOut.Checked = false;
            chkReferenceOut = null;
            chkReferenceIn = null;

            inputs.CheckedButton = null;

            //trigger events
            if (AudioChannelChanged != null)
                AudioChannelChanged(this, EventArgs.Empty);

            //redraw
            Invalidate();
        }

        #endregion


        #region //Methods

        /// <summary>
        /// Gives every button a fresh empty list before parsing, so links from an earlier value do
        /// not carry over.
        /// </summary>
        private void ResetAudioChannels()
        {
            for (int i = 0; i < numChannels; i++)
            {
                KryptonAudioChannelsCheckButton channelIn = inputs.CheckButtons[i] as KryptonAudioChannelsCheckButton;
                if (channelIn != null)
                    channelIn.Channels = new List<int>();
                channelIn = null;

                KryptonAudioChannelsCheckButton channelOut = outputs.CheckButtons[i] as KryptonAudioChannelsCheckButton;
                if (channelOut != null)
                    channelOut.Channels = new List<int>();
                channelOut = null;
            }
        }

        private void FillAudioChannels()
        {
            ResetAudioChannels();

            string[] arrValuesInput = audioChannels.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);

            for (int i = 0; i < numChannels; i++)
            {
                // Outputs beyond the entries given are read as "-1", which leaves them unlinked.
                string strValue = i < arrValuesInput.Length ? arrValuesInput[i] : "-1";

                string[] strInputChanelsConnSt = strValue.Split(new char[] { '+' }, StringSplitOptions.RemoveEmptyEntries); //05+08+11
                if (strInputChanelsConnSt == null || strInputChanelsConnSt.Length == 0) continue;

                KryptonAudioChannelsCheckButton chkOut = outputs.CheckButtons[i] as KryptonAudioChannelsCheckButton;

                for (int j = 0; j < strInputChanelsConnSt.Length; j++)
                {
                    string strNumInput = strInputChanelsConnSt[j];

                    int numInput = -1;
                    // A piece that is not a number, or names no existing input, is skipped, and the
                    // rest of that entry is still read.
                    if (!int.TryParse(strNumInput, out numInput) || numInput >= numChannels) continue;

                    // A negative index empties this output's list and stops reading the rest of
                    // the entry. Inputs already added from earlier pieces of that entry stay in
                    // their inputs' lists.
                    if (numInput < 0)
                    {
                        chkOut.Channels = new List<int>();
                        break;
                    }

                    // For the entry "3+5" at output 2, output 2 gets [3, 5] and inputs 3 and 5
                    // each get 2. Duplicate indices are added only once.
                    if (!chkOut.Channels.Contains(numInput))
                        chkOut.Channels.Add(numInput);

                    KryptonAudioChannelsCheckButton chkIn = inputs.CheckButtons[numInput] as KryptonAudioChannelsCheckButton;
                    if (chkIn != null && !chkIn.Channels.Contains(i))
                        chkIn.Channels.Add(i);
                    chkIn = null;
                }

                chkOut = null;
            }

            //trigger events
            if (AudioChannelChanged != null)
                AudioChannelChanged(this, EventArgs.Empty);

            //redraw
            Invalidate();
        }

        /// <summary>
        /// Walks outputs from last to first so that trailing unlinked outputs are left out while
        /// unlinked ones before a linked one become "-1". For example, if only output 1 has "2",
        /// the result is "-1,2".
        /// </summary>
        private string GetAudioChannels()
        {
            // Returns empty before the buttons are built or if their count differs from
            // numChannels.
            if ((outputs == null || outputs.CheckButtons == null) || outputs.CheckButtons.Count != numChannels) return string.Empty;

            List<string> lstAudioChannels = new List<string>();

            for (int i = numChannels - 1; i >= 0; i--)
            {
                KryptonAudioChannelsCheckButton chk = outputs.CheckButtons[i] as KryptonAudioChannelsCheckButton;
                if (chk == null) continue;

                // The entry text comes from each output's AudioChannel property.
                string output = chk.AudioChannel;
                if (string.IsNullOrEmpty(output))
                {
                    if (lstAudioChannels.Count == 0) continue;
                    output = "-1";
                }

                lstAudioChannels.Add(output);
                chk = null;
            }

            // No linked output at all gives an empty string rather than "-1" entries.
            if (lstAudioChannels.Count == 0) return string.Empty;

            lstAudioChannels.Reverse();
            return string.Join(",", lstAudioChannels.ToArray());
        }

        private void ResizeCheckButtons()
        {
            if (numChannels <= 0) return;

            // Splits the height into equal rows, each with one margin. At Height 410: (410 - 48) /
            // 16 = 22, and integer division leaves 10 pixels spare.
            int heightBtn = (this.Height - marginCorners * numChannels) / numChannels;
            // Centres the rows vertically using the leftover pixels: at Height 410, (410 - 400) /
            // 2 = 5.
            int initPosY = (this.Height - (heightBtn * numChannels + marginCorners * numChannels)) / 2;

            for (int i = 0; i < numChannels; i++)
            {
                KryptonCheckButton chkIn = inputs.CheckButtons[i] as KryptonCheckButton;
                if (chkIn != null)
                {
                    // Inputs sit against the left edge; each row is one button height plus one
                    // margin below the previous.
                    chkIn.Location = new Point(marginCorners, initPosY + (marginCorners * i) + (heightBtn * i));
                    chkIn.Size = new Size(chkIn.Width, heightBtn);
                    chkIn = null;
                }

                KryptonCheckButton chkOut = outputs.CheckButtons[i] as KryptonCheckButton;
                if (chkOut != null)
                {
                    // Outputs are right-aligned, keeping their own width.
                    chkOut.Location = new Point(this.Width - chkOut.Width - marginCorners, initPosY + (marginCorners * i) + (heightBtn * i));
                    chkOut.Size = new Size(chkOut.Width, heightBtn);
                    chkOut = null;
                }
            }

            this.Invalidate();
        }

        private void DrawCheckButtonsConnections(Graphics g)
        {
            if (g == null) return;

            GraphicsState state = null;

            try
            {
                state = g.Save();

                // Anti-aliasing is turned on only when the palette is not using system colours.
                if (KryptonManager.CurrentGlobalPalette != null && !KryptonManager.CurrentGlobalPalette.ColorTable.UseSystemColors)
                {
                    g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.ClearTypeGridFit;
                    g.SmoothingMode = SmoothingMode.AntiAlias;
                }

                // Lines take the palette's alternate panel label colour, so they follow the
                // current theme.
                using (Pen pen = new Pen(KryptonManager.CurrentGlobalPalette.GetContentShortTextColor1(PaletteContentStyle.LabelAlternatePanel, PaletteState.Normal)))
                {
                    // Counts how many lines already end at each output, so each new line to that
                    // output uses its next pin instead of overlapping.
                    Dictionary<int, int> dicAccumOut = new Dictionary<int, int>();

                    for (int i = 0; i < numChannels; i++)
                    {
                        KryptonAudioChannelsCheckButton chkIn = inputs.CheckButtons[i] as KryptonAudioChannelsCheckButton;
                        if (chkIn == null) continue;

                        if (chkIn.Channels == null || chkIn.Channels.Count <= 0) continue;

                        for (int j = 0; j < chkIn.Channels.Count; j++)
                        {
                            // The input's j-th pin is used for its j-th link, so its pins match
                            // the order of its Channels list.
                            Point pinIn = chkIn.PinPosition[j];

                            int indexChkOut = chkIn.Channels[j];
                            if (indexChkOut < 0) continue;

                            if (!dicAccumOut.ContainsKey(indexChkOut))
                                dicAccumOut.Add(indexChkOut, 0);

                            KryptonAudioChannelsCheckButton chkOut = outputs.CheckButtons[indexChkOut] as KryptonAudioChannelsCheckButton;
                            if (chkOut == null) continue;

                            int accumOut = dicAccumOut[indexChkOut];

                            // With inputs 0 and 3 both linked to output 5, the first line ends at
                            // pin 0 and the second at pin 1.
                            Point pinOut = chkOut.PinPosition[accumOut];

                            dicAccumOut[indexChkOut] = accumOut + 1;

                            g.DrawLine(pen, pinIn, pinOut);
                        }
                    }

                    dicAccumOut = null;
                }
            }
            catch
            {
            }
            finally
            {
                if (state != null)
                    g.Restore(state);
                state = null;
            }
        }

        #endregion


        #region //Base Overrides

        protected override void OnResize(EventArgs eventargs)
        {
            base.OnResize(eventargs);
            // Buttons are repositioned after the base resize, so the new Height and Width are
            // used.
            ResizeCheckButtons();
        }

        protected override void Dispose(bool disposing)
        {
            // Unhooks and disposes the buttons before the base panel disposes its controls.
            DeInitializeCheckButtons();
            base.Dispose(disposing);
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            // Lines are drawn after the base paint, so they appear over the panel background.
            DrawCheckButtonsConnections(e.Graphics);  
        }

        #endregion
    }
}
