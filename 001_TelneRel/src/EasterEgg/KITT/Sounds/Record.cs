/*
 * Records audio from a waveIn device into an in-memory WAV stream and tracks per-channel peak
 * levels. StartRecording writes a RIFF header, opens the device with HandleWaveIn as callback, and
 * queues four pinned buffers of a tenth of a second each. Each filled buffer reaches HandleWaveIn
 * under lockobject: its bytes are appended unless Paused, VU stores the buffer's min and max, and
 * the buffer is either requeued or, once stopping, unprepared and counted until all four are back.
 * Timer turns the newest min/max into a LevelEventArgs event and, once Stopped is set, closes the
 * device through Stop and raises RecordingStoppedEvent. StopRecording only flags the stop and
 * waits for it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

using TelneRel.Functions.SystemInfo;

namespace TelneRel.EasterEgg.KITT.Sounds
{
    internal class Record : MMBase, IDisposable
    {
        /// <summary>
        /// Carries peak absolute levels and the min/max they came from; the right-channel fields
        /// are filled only for more than one channel.
        /// </summary>
        public struct LevelEventArgs
        {
            public short leftlevel;
            public short rightlevel;
            public MinMax leftminmax;
            public MinMax rightminmax;
            public byte numberofchannels;
            public override string ToString() { return String.Format("left: {0} right: {1}", leftlevel, rightlevel); }
        }

        /// <summary>
        /// Shared between the stop methods and the callback: Stopping makes the callback retire
        /// buffers instead of requeuing them, and Stopped is set once NumberofStoppedBuffers
        /// reaches NUMBER_OF_HEADERS.
        /// </summary>
        private struct RecordStoppingStruct
        {
            public int NumberofStoppedBuffers;
            public bool Stopping;
            public bool Stopped;
        }

        public delegate void ShowLevelsEventHandler(object sender, LevelEventArgs e, bool paused);

        public event ShowLevelsEventHandler LevelsEventHandler;

        public delegate void RecordingStoppedEventHandler(object sender);

        public event RecordingStoppedEventHandler RecordingStoppedEvent;

        private WAVEFORMATEX wavFmt;
        private BinaryWriter bw;
        private MemoryStream ms;
        /// <summary>
        /// Count of buffers queued on the device, and also the number of retired buffers the
        /// callback waits for before setting Stopped.
        /// </summary>
        private const int NUMBER_OF_HEADERS = 4;

        private byte[] RIFF = new byte[] { 0x52, 0x49, 0x46, 0x46 };
        private byte[] WAVE = new byte[] { 0x57, 0x41, 0x56, 0x45 };
        private byte[] FMT = new byte[] { 0x66, 0x6D, 0x74, 0x20 };
        private byte[] DATA = new byte[] { 0x64, 0x61, 0x74, 0x61 };

        private IntPtr hWaveIn;
        private WAVEHDR[] header;
        private byte[] HeaderData;
        private GCHandle HeaderDataHandle;
        /// <summary>
        /// Length in bytes of each queued buffer, set in StartRecording and passed again whenever a
        /// header is requeued or unprepared.
        /// </summary>
        private uint size;

        private Record.RecordStoppingStruct stopstruct = new Record.RecordStoppingStruct();

        public delegate void WaveDelegate(IntPtr hdrvr, int uMsg, int dwUser, ref WAVEHDR wavhdr, int dwParam2);

        /// <summary>
        /// Keeps the delegate reachable while native code holds the function pointer made from it;
        /// a collected delegate would leave the driver calling into freed code.
        /// </summary>
        private WaveDelegate BufferInProc;

        private bool recording = false;

        /// <summary>
        /// Serializes buffer callbacks so writes to bw and the stop counter do not interleave.
        /// </summary>
        private object lockobject = new object();

        private bool paused = false;
        public bool Paused
        {
            set { paused = value; }
            get { return paused; }
        }

        public bool Stopped
        {
            get { return stopstruct.Stopped; }
        }

        private System.Text.StringBuilder errmsg = new System.Text.StringBuilder(128);

        public Record(WAVEFORMATEX TheFormat)
        {
            wavFmt = TheFormat;
            stopstruct.Stopped = false;
            stopstruct.Stopping = false;
            stopstruct.NumberofStoppedBuffers = 0;
        }

        /// <summary>
        /// The finalizer calls Dispose, which stops the device only if it is still recording.
        /// </summary>
        ~Record() { Dispose(); }

        /// <summary>
        /// Only MM_WIM_DATA messages are handled; any exception while processing a buffer is
        /// swallowed by the empty catch.
        /// </summary>
        private void HandleWaveIn(IntPtr hdrvr, int uMsg, int dwUser,
            ref WAVEHDR waveheader, int dwParam2)
        {
            uint i;

            lock (lockobject)
            {
                if (uMsg == MM_WIM_DATA)
                {

                    try
                    {
                        uint thisHeader = (uint)waveheader.dwUser.ToInt32();
                        byte[] TempArray = new byte[waveheader.dwBytesRecorded];

                        Marshal.Copy(waveheader.lpData, TempArray, 0,
                            (int)waveheader.dwBytesRecorded);

                        // Pausing only skips writing to the stream; levels are still measured and
                        // the buffer is still requeued.
                        if (paused == false) bw.Write(TempArray);

                        VU(TempArray);

                        if (stopstruct.Stopping == false)
                        {

                            // The same header is handed back to the device, so the four buffers
                            // are reused for the whole recording.
                            i = waveInAddBuffer(
                                   hWaveIn, ref waveheader, size);
                            if (i > 0)
                            {
                                mciGetErrorString(i, errmsg,
                                                  (uint)errmsg.Capacity);
                            }

                        }
                        else
                        {
                            stopstruct.NumberofStoppedBuffers++;
                            i = waveInUnprepareHeader(
                                hWaveIn, ref waveheader, size);
                            if (i > 0)
                            {
                                mciGetErrorString(i, errmsg,
                                                 (uint)errmsg.Capacity);
                            }

                            // StopRecording resets the counter before setting Stopping, so Stopped
                            // means all four buffers have come back since that call.
                            if (stopstruct.NumberofStoppedBuffers == NUMBER_OF_HEADERS)
                            {
                                stopstruct.Stopped = true;
                            }
                        }



                    }
                    catch { }

                }

            }
        }


        /// <summary>
        /// Does nothing unless recording; otherwise appends one MinMax per channel per buffer to
        /// LeftMinMax and RightMinMax.
        /// </summary>
        private void VU(byte[] Temp)
        {
            if (recording)
            {
                short[] LeftShortArray = null;
                short[] RightShortArray = null;
                int shortstart = 0;
                int shortend = 0;
                int bytestart = 0;
                int byteend = Temp.Length;

                // The arrays start null, so shortstart is 0 and shortend is the frame count; e.g.
                // a 17640-byte stereo 16-bit buffer gives 17640 / 4 = 4410 samples per channel.
                ConvertByteArraytoInt16Array(ref LeftShortArray, ref RightShortArray, ref shortstart, ref shortend, Temp, bytestart, byteend);

                MinMax LeftMinMax2;
                LeftMinMax2.Min = short.MaxValue;
                LeftMinMax2.Max = short.MinValue;

                LeftMinMax2 = FindMinMax(LeftShortArray, shortstart, shortend);
                LeftMinMax.Add(LeftMinMax2);

                if (wavFmt.nChannels > 1)
                {
                    MinMax RightMinMax2;
                    RightMinMax2.Min = short.MaxValue;
                    RightMinMax2.Max = short.MinValue;

                    RightMinMax2 = FindMinMax(RightShortArray, shortstart, shortend);
                    RightMinMax.Add(RightMinMax2);
                }
            }
        }

        private List<MinMax> LeftMinMax = new List<MinMax>();
        private List<MinMax> RightMinMax = new List<MinMax>();

        /// <summary>
        /// Exceptions thrown by level handlers are swallowed, unlike those from
        /// RecordingStoppedEvent.
        /// </summary>
        private void RaiseLevelEvent(LevelEventArgs e)
        {
            if (LevelsEventHandler == null) return;

            try
            {
                LevelsEventHandler(this, e, paused);
            }
            catch { }
        }

        private void RaiseRecordingStoppedEvent()
        {
            if (RecordingStoppedEvent == null) return;

            RecordingStoppedEvent(this);
        }

        /// <summary>
        /// Resets stop state and starts a fresh stream each call; returns false at the first
        /// failing waveIn call, after fetching its error text into a local buffer.
        /// </summary>
        public bool StartRecording(uint InputDeviceIndex)
        {
            bool b = false;
            uint i;

            System.Text.StringBuilder ErrorMessage = new System.Text.StringBuilder(128);

            stopstruct.Stopped = false;
            stopstruct.Stopping = false;
            stopstruct.NumberofStoppedBuffers = 0;

            ms = new MemoryStream();
            bw = new BinaryWriter(ms);
            int a = 0;
            int fillcount = 0;

            bw.Write(RIFF);

            // The RIFF length is written as a zero placeholder, as is the data length after the
            // DATA tag.
            bw.Write(a);

            bw.Write(WAVE);
            bw.Write(FMT);

            // The fmt chunk length is taken as wavFmt.cbSize minus 4, followed by the WAVEFORMATEX
            // fields in order.
            bw.Write(wavFmt.cbSize - 4);

            bw.Write(wavFmt.wFormatTag);
            bw.Write(wavFmt.nChannels);

            bw.Write(wavFmt.nSamplesPerSec);
            bw.Write(wavFmt.nAvgBytesPerSec);

            bw.Write(wavFmt.nBlockAlign);
            bw.Write(wavFmt.wBitsPerSample);

            bw.Write(DATA);
            bw.Write(fillcount);

            IntPtr UnmanagedPointerForRecordingProcedure = IntPtr.Zero;
            BufferInProc = new WaveDelegate(HandleWaveIn);
            UnmanagedPointerForRecordingProcedure = Marshal.GetFunctionPointerForDelegate(BufferInProc);

            // CALLBACK_FUNCTION makes the driver deliver buffer messages to HandleWaveIn through
            // the pointer obtained above.
            i = waveInOpen(ref hWaveIn, InputDeviceIndex, ref wavFmt, UnmanagedPointerForRecordingProcedure, 0, CALLBACK_FUNCTION);
            if (i > 0)
            {
                b = mciGetErrorString(i, ErrorMessage, (uint)ErrorMessage.Capacity);
                return false;
            }

            // A tenth of a second of audio per buffer; e.g. 44100 Hz stereo 16-bit has
            // nAvgBytesPerSec 176400, giving 17640 bytes.
            size = (uint)(0.1 * wavFmt.nAvgBytesPerSec);

            header = new WAVEHDR[NUMBER_OF_HEADERS];

            for (int j = 0; j < NUMBER_OF_HEADERS; j++)
            {


                // Each buffer is a new array pinned so its address stays fixed while the device
                // writes into it.
                HeaderData = new byte[size];

                HeaderDataHandle = GCHandle.Alloc(header, GCHandleType.Pinned);
                HeaderDataHandle = GCHandle.Alloc(HeaderData, GCHandleType.Pinned);

                header[j].lpData = HeaderDataHandle.AddrOfPinnedObject();
                header[j].dwBufferLength = size;
                // dwUser holds the buffer's index, which HandleWaveIn reads back from each
                // returned header.
                header[j].dwUser = new IntPtr(j);






                // A header must be prepared before it can be queued with waveInAddBuffer.
                i = waveInPrepareHeader(hWaveIn, ref header[j], (uint)Marshal.SizeOf(header[j]));
                if (i > 0)
                {
                    b = mciGetErrorString(i, ErrorMessage, (uint)ErrorMessage.Capacity);
                    return false;
                }




                i = waveInAddBuffer(hWaveIn, ref header[j], size);
                if (i > 0)
                {
                    b = mciGetErrorString(i, ErrorMessage, (uint)ErrorMessage.Capacity);
                    return false;
                }
            }
            i = waveInStart(hWaveIn);
            if (i > 0)
            {
                b = mciGetErrorString(i, ErrorMessage, (uint)ErrorMessage.Capacity);
                return false;
            }
            // recording becomes true only after every buffer is queued and the device has started,
            // which enables VU, Timer and Stop.
            recording = true;

            return true;
        }

        /// <summary>
        /// Sets Stopping and polls every millisecond until the callback reports all buffers retired
        /// or 5 seconds pass; it returns true either way and leaves closing the device to Stop.
        /// </summary>
        public bool StopRecording()
        {
            bool b = true;

            stopstruct.NumberofStoppedBuffers = 0;
            stopstruct.Stopping = true;

            double WaitTimeoutSeconds = 5.0;
            DateTime StartWaitTime = DateTime.UtcNow;       // time when Wait starts
            while (stopstruct.Stopped == false)
            {
                if ((DateTime.UtcNow.Subtract(StartWaitTime)).TotalSeconds > WaitTimeoutSeconds)
                    break;
                LibSystem.ShortWaitMsec(1);
            }
            return b;
        }

        /// <summary>
        /// Needs more than one stored MinMax, then reports the newest; a level is the larger of
        /// -Min and Max, e.g. Min -3000 and Max 2000 give 3000.
        /// </summary>
        public void Timer()
        {
            if (recording)
            {
                if (LeftMinMax.Count > 1)
                {
                    LevelEventArgs lev = new LevelEventArgs();
                    lev.numberofchannels = (byte)(wavFmt.nChannels);
                    int i = LeftMinMax.Count - 1;
                    int j = RightMinMax.Count - 1;
                    short tmp1, tmp2;

                    MinMax L = LeftMinMax[i];
                    if ((-1 * L.Min) > L.Max) tmp1 = (short)(-1 * L.Min);
                    else tmp1 = L.Max;
                    lev.leftlevel = tmp1;
                    lev.leftminmax = L;
                    if (wavFmt.nChannels > 1)
                    {
                        MinMax R = RightMinMax[j];
                        if ((-1 * R.Min) > R.Max) tmp2 = (short)(-1 * R.Min);
                        else tmp2 = R.Max;
                        lev.rightlevel = tmp2;
                        lev.rightminmax = R;
                    }
                    RaiseLevelEvent(lev);
                }
                // Stop clears recording, so later Timer calls do nothing and the stopped event is
                // raised once per recording.
                if (Stopped)
                {
                    Stop();
                    RaiseRecordingStoppedEvent();
                }
            }
        }

        /// <summary>
        /// Stops the device if still recording, closes the writer and stream, and drops the
        /// callback delegate.
        /// </summary>
        public void Dispose()
        {
            Stop();
            if (bw != null) bw.Close();
            if (ms != null) ms.Dispose();
            BufferInProc = null;
        }

        /// <summary>
        /// Runs only while recording. If waveInStop fails, the reset, close and writer close are
        /// skipped; otherwise waveInReset returns pending buffers before waveInClose.
        /// </summary>
        private void Stop()
        {
            if (recording == true)
            {
                recording = false;
                stopstruct.Stopping = true;
                uint i = waveInStop(hWaveIn);

                bool b;

                if (i > 0)
                {
                    b = mciGetErrorString(i, errmsg, (uint)errmsg.Capacity);
                }
                else
                {
                    i = waveInReset(hWaveIn);
                    if (i > 0)
                    {
                        b = mciGetErrorString(i, errmsg, (uint)errmsg.Capacity);
                    }

                    i = waveInClose(hWaveIn);
                    if (i > 0)
                    {
                        b = mciGetErrorString(i, errmsg, (uint)errmsg.Capacity);
                    }

                    // Closing the BinaryWriter also closes the MemoryStream it wraps.
                    bw.Close();

                }
            }
        }

        [DllImport("winmm.dll")]
        private static extern uint waveInReset(IntPtr hwi);

        /// <summary>
        /// Reads interleaved little-endian 16-bit samples with a stride of 2 bytes per channel; the
        /// right channel is filled only when there are exactly two channels.
        /// </summary>
        private bool ConvertByteArraytoInt16Array(ref short[] LeftShortArray, ref short[] RightShortArray, ref int shortstart, ref int shortend,
            byte[] ByteArray, int bytestart, int byteend)
        {
            bool b = false;

            int bytelength = byteend - bytestart;

            int shortcounter = 0;
            short sVal;

            int bytesPerSample = 2 * wavFmt.nChannels;
            byte[] temparray = new byte[2];

            if (LeftShortArray == null) shortstart = 0;
            else shortstart = LeftShortArray.Length;

            shortend = shortstart + bytelength / bytesPerSample;

            LeftShortArray = new short[shortend];

            if (wavFmt.nChannels == 2) RightShortArray = new short[shortend];

            for (int i = 0; i < bytelength - 1; i += bytesPerSample)
            {

                temparray[0] = ByteArray[bytestart + i];
                temparray[1] = ByteArray[bytestart + i + 1];
                sVal = BitConverter.ToInt16(temparray, 0);

                LeftShortArray[shortcounter + shortstart] = sVal;

                if (wavFmt.nChannels == 2)
                {
                    temparray[0] = ByteArray[bytestart + i + 2];
                    temparray[1] = ByteArray[bytestart + i + 3];
                    sVal = BitConverter.ToInt16(temparray, 0);
                    RightShortArray[shortcounter + shortstart] = sVal;
                }
                shortcounter++;

            }

            return b;
        }

        /// <summary>
        /// Scans samples two at a time, ordering each pair before updating the running Min and Max;
        /// e.g. start 0, end 4 visits indices 0 to 3. An empty range returns Min short.MaxValue and
        /// Max short.MinValue.
        /// </summary>
        private MinMax FindMinMax(short[] array, int start, int end)
        {
            MinMax mm;

            mm.Max = short.MinValue;
            mm.Min = short.MaxValue;

            int arrayLength = end - start + 1;
            short max, min;
            for (int i = start; i < start + arrayLength - 1; i += 2)
            {
                if (i < (end - 1))
                {
                    if (array[i] < array[i + 1])
                    {
                        min = array[i];
                        max = array[i + 1];
                    }
                    else
                    {
                        min = array[i + 1];
                        max = array[i];
                    }

                    if (mm.Min > min)
                    {
                        mm.Min = min;
                    }
                    if (mm.Max < max)
                    {
                        mm.Max = max;
                    }

                }
            }
            return mm;
        }
    }
}
