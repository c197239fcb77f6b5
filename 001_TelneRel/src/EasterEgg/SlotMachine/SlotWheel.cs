/*
 * Models one reel as a ring of symbol keys in its own shuffled order. SetDuration picks a stop
 * time, and Timer is polled with the elapsed spin time to step the ring and slow it as that time
 * nears. Draw paints four consecutive symbols with a vertical offset for scrolling, and
 * CurrentValue reports the key in the middle row.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;

namespace TelneRel.EasterEgg.SlotMachine
{
    class SlotWheel
    {
        public int CurrentValue
        {
            get
            {
                return GetKeyFromIndex(internalValue);
            }
        }
        public Rectangle Bounds { get; set; }
        public string SlotId { get; set; }

        public int SpinScrollDelay { get; set; }

        /// <summary>
        /// Vertical offset used by Draw, from 0 down to -70, that slides the symbols up between
        /// steps.
        /// </summary>
        private int gap = 0;

        private int internalValue = 0;
        private int[] shuffleKeys = null;

        private long spinDuration = 1000;

        private Dictionary<int, Image> images = null;
        /// <summary>
        /// MinValue makes the first Timer call of the first spin step at once.
        /// </summary>
        private DateTime lastUpdate = DateTime.MinValue;

        #region Constructors

        public SlotWheel(Dictionary<int, Image> images)
        {
            this.images = images;
            shuffleKeys = images.Keys.ToArray();
            SlotMachinePanel.Shuffle(shuffleKeys);

            SpinScrollDelay = 50;

            Bounds = new Rectangle(0, 0,
                SlotMachinePanel.ImgSize.Width, SlotMachinePanel.ImgSize.Height);
        }

        #endregion

        #region Public Methods

        public bool Timer(long msec, out long remainMsec)
        {
            remainMsec = spinDuration - msec;
            bool rtnValue = remainMsec <= 0;

            if (rtnValue)
            {
                //Align
                gap = 0;
                return rtnValue;
            }

            // The offset grows with time since the last step: 25 ms into a 50 ms step gives -35.
            // It is capped at -70, one full cell.
            gap = (int)(-70 * (DateTime.UtcNow.Subtract(lastUpdate).TotalMilliseconds / SpinScrollDelay));
            if (gap < -70) gap = -70;

            if (DateTime.UtcNow.Subtract(lastUpdate).TotalMilliseconds < SpinScrollDelay) return rtnValue;
            lastUpdate = DateTime.UtcNow;

            // The interval changes only on a step and only rises as the stop time nears: 100 ms
            // under 4000 ms left, 250 under 3000 and 350 under 1500. Above 4000 ms it stays at the
            // value set before the spin.
            if (remainMsec < 1500)
            {
                if (SpinScrollDelay != 350) SpinScrollDelay = 350;
            }
            else if (remainMsec < 3000)
            {
                if (SpinScrollDelay != 250) SpinScrollDelay = 250;
            }
            else if (remainMsec < 4000)
            {
                if (SpinScrollDelay != 100) SpinScrollDelay = 100;
            }

            internalValue++;
            if (internalValue >= images.Count) internalValue = 0;
            gap = 0;

            return rtnValue;
        }

        public void SetDuration(int baseTime)
        {
            int randOffset = SlotMachinePanel.RND.Next(0, 1000);
            spinDuration = baseTime + randOffset;
        }

        public void Draw(Graphics g)
        {
            if (g == null) return;

            // Draws prior, current and next symbols in the three 70 px rows (Bounds.Height / 3). A
            // fourth symbol lies below the bounds and shows only while gap pulls it up; the panel
            // paints over anything outside the bounds.
            List<Image> imageList = GetVisibleImages();
            if (imageList == null || imageList.Count <= 0) return;
            int imgHgth = 0;
            for (int idx = 0; idx < imageList.Count; idx++)
            {
                Image img = imageList[idx];
                if (img == null) continue;

                int destY = Bounds.Y + imgHgth + gap;
                int destH = Bounds.Height / 3;
                Rectangle destRect = new Rectangle(Bounds.X, destY,
                    Bounds.Width, Bounds.Height / 3);
                g.DrawImage(img, destRect);
                imgHgth = imgHgth + destH;
                img = null;
            }
        }

        #endregion

        #region Helper Methods

        private int GetKeyFromIndex(int index)
        {
            if (shuffleKeys == null) return -1;
            if (index < 0 || index >= shuffleKeys.Length) return -1;
            return shuffleKeys[index];
        }

        private List<Image> GetVisibleImages()
        {
            List<Image> rtnValue = new List<Image>();
            if (shuffleKeys == null) return rtnValue;
            if (images == null) return rtnValue;

            int current = GetKeyFromIndex(internalValue);
            // The neighbours wrap around the ring. With 8 keys and internalValue 7, prior is index
            // 6, next is index 0 and next2 is index 1.
            int prior = GetKeyFromIndex(internalValue - 1 < 0 ? shuffleKeys.Length - 1 : internalValue - 1);
            int next = GetKeyFromIndex(internalValue + 1 >= shuffleKeys.Length ? 0 : internalValue + 1);
            int next2Idx = internalValue + 1 >= shuffleKeys.Length ? 0 : internalValue + 1;
            next2Idx = next2Idx + 1 >= shuffleKeys.Length ? 0 : next2Idx + 1;
            int next2 = GetKeyFromIndex(next2Idx);

            rtnValue.Add(images[prior]);
            rtnValue.Add(images[current]);
            rtnValue.Add(images[next]);
            rtnValue.Add(images[next2]);

            return rtnValue;
        }

        #endregion
    }
}
