using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;

using TelneRel.EasterEgg.KITT.Sounds;

namespace TelneRel.EasterEgg.KITT
{
    /// <summary>
    /// Records from audio input device 0 and keeps the latest level for each channel.
    /// </summary>
    class KITTManager : IDisposable
    {
        #region Variables

        /// <summary>
        /// Replaced by the constructor argument.
        /// </summary>
        double sampletime = 0.25;
        MMBase.WAVEFORMATEX wavFmt = new MMBase.WAVEFORMATEX();
        Record recorder;

        #endregion
        #region Properties

        public double SampleTime
        {
            get { return this.sampletime; }
        }

        public int VULeft { get; private set; }
        public int VURight { get; private set; }

        /// <summary>
        /// False before Play, because no recorder exists yet.
        /// </summary>
        public bool Stopped {
            get
            {
                if (recorder == null)
                    return false;
                else
                    return recorder.Stopped;
            }
        }
        
        #endregion
        #region Constructor

        public KITTManager(double sample)
        {
            this.sampletime = sample;
            VULeft = 0;
            VURight = 0;

            // 16-bit stereo PCM at 44.1 kHz: 44100 × 4 bytes = 176400 bytes per second, and a
            // block align of 2×16/8 = 4.
            wavFmt.wFormatTag = 1;
            wavFmt.nChannels = 2;
            wavFmt.nSamplesPerSec = 44100;
            wavFmt.nAvgBytesPerSec = 176400;
            wavFmt.wBitsPerSample = 16;
            wavFmt.nBlockAlign = (ushort)(wavFmt.nChannels * wavFmt.wBitsPerSample / 8);
            wavFmt.cbSize = (ushort)Marshal.SizeOf(wavFmt);
        }

        #endregion
        #region Methods

        public void Play()
        {
            // Play sets the same format again before each new recorder.
            wavFmt.wFormatTag = 1;
            wavFmt.nChannels = 2;
            wavFmt.nSamplesPerSec = 44100;
            wavFmt.nAvgBytesPerSec = 176400;
            wavFmt.wBitsPerSample = 16;
            wavFmt.nBlockAlign = (ushort)(wavFmt.nChannels * wavFmt.wBitsPerSample / 8);
            wavFmt.cbSize = (ushort)Marshal.SizeOf(wavFmt);
            Deinitialize();
            recorder = new Record(wavFmt);
            // The level handler is attached only if recording on device 0 starts; otherwise both
            // levels stay 0.
            if (recorder.StartRecording(0))
            {
                // Add an eventhandler to catch the event if the level
                // frequency nSample (or sampletime) have been counted
                recorder.LevelsEventHandler += new Record.ShowLevelsEventHandler(this.recorderHandleLevelEvent);
            }
        }

        /// <summary>
        /// Estimate approximatly if the sampleTime is reached
        /// </summary>
        public void Timer()
        {
            // Has no effect until Play has created a recorder; errors from the recorder are
            // ignored.
            if (recorder == null)
                return;

            try
            {
                // Despatch the timer event to the recorder object;
                recorder.Timer();
            }
            catch
            {
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
           Deinitialize();
        }

        /// <summary>
        /// It is called from a record ot this object with event / delegate handling.
        /// </summary>
        /// <param name="sender">Sender object</param>
        /// <param name="args">VU meter with 2 channel volume</param>
        private void recorderHandleLevelEvent(object sender, Record.LevelEventArgs args, bool paused)
        {
            // Initializes the values
            this.VULeft = 0;
            // Both levels are cleared first, so a failure below leaves them at 0.
            this.VURight = 0;

            try
            {
                this.VULeft = args.leftlevel;

                // Maximum of 2 channels
                if (args.numberofchannels > 1)
                    this.VURight = args.rightlevel;
            }
            catch
            {
            }
        }

        /// <summary>
        /// The level handler is removed before stopping, so no level event reaches this object
        /// during shutdown.
        /// </summary>
        private void Deinitialize()
        {
            if (recorder == null)
                return;

            // Remove the eventhandler
            recorder.LevelsEventHandler -= new Record.ShowLevelsEventHandler(this.recorderHandleLevelEvent);

            recorder.StopRecording();
            recorder.Dispose();
            recorder = null;
        }

        #endregion
    }
}
