using System;
using System.Runtime.InteropServices;
using System.Text;

namespace TelneRel.EasterEgg.KITT.Sounds
{
    /// <summary>The lowest and highest sample of a buffer.</summary>
    internal struct MinMax
    {
        public short Min;
        public short Max;
    }

    /// <summary>
    /// The winmm wave-input calls a recorder makes, with the structures they take. Off Windows
    /// there is no winmm and no sound input: each call then does nothing and answers "failed"
    /// (MMSYSERR_NODRIVER, or false), so the recorder never starts and the levels stay at zero.
    /// </summary>
    internal class MMBase
    {
        public const int MM_WIM_DATA = 0x3C0;
        public const int CALLBACK_FUNCTION = 0x30000;
        private const uint MMSYSERR_NODRIVER = 6;

        [StructLayout(LayoutKind.Sequential)]
        public struct WAVEFORMATEX
        {
            public ushort wFormatTag;
            public ushort nChannels;
            public uint nSamplesPerSec;
            public uint nAvgBytesPerSec;
            public ushort nBlockAlign;
            public ushort wBitsPerSample;
            public ushort cbSize;
        }

        [StructLayout(LayoutKind.Sequential)]
        public struct WAVEHDR
        {
            public IntPtr lpData;
            public uint dwBufferLength;
            public uint dwBytesRecorded;
            public IntPtr dwUser;
            public uint dwFlags;
            public uint dwLoops;
            public IntPtr lpNext;
            public IntPtr reserved;
        }

        private static bool IsWindows { get { return Environment.OSVersion.Platform == PlatformID.Win32NT; } }

        private static class Native
        {
            [DllImport("winmm.dll")] public static extern uint waveInOpen(ref IntPtr hWaveIn, uint deviceId, ref WAVEFORMATEX format, IntPtr callback, int instance, int flags);
            [DllImport("winmm.dll")] public static extern uint waveInPrepareHeader(IntPtr hWaveIn, ref WAVEHDR header, uint size);
            [DllImport("winmm.dll")] public static extern uint waveInUnprepareHeader(IntPtr hWaveIn, ref WAVEHDR header, uint size);
            [DllImport("winmm.dll")] public static extern uint waveInAddBuffer(IntPtr hWaveIn, ref WAVEHDR header, uint size);
            [DllImport("winmm.dll")] public static extern uint waveInStart(IntPtr hWaveIn);
            [DllImport("winmm.dll")] public static extern uint waveInStop(IntPtr hWaveIn);
            [DllImport("winmm.dll")] public static extern uint waveInClose(IntPtr hWaveIn);
            [DllImport("winmm.dll", CharSet = CharSet.Auto)] public static extern bool mciGetErrorString(uint error, StringBuilder text, uint length);
        }

        protected static uint waveInOpen(ref IntPtr hWaveIn, uint deviceId, ref WAVEFORMATEX format, IntPtr callback, int instance, int flags) { return IsWindows ? Native.waveInOpen(ref hWaveIn, deviceId, ref format, callback, instance, flags) : MMSYSERR_NODRIVER; }
        protected static uint waveInPrepareHeader(IntPtr hWaveIn, ref WAVEHDR header, uint size) { return IsWindows ? Native.waveInPrepareHeader(hWaveIn, ref header, size) : MMSYSERR_NODRIVER; }
        protected static uint waveInUnprepareHeader(IntPtr hWaveIn, ref WAVEHDR header, uint size) { return IsWindows ? Native.waveInUnprepareHeader(hWaveIn, ref header, size) : MMSYSERR_NODRIVER; }
        protected static uint waveInAddBuffer(IntPtr hWaveIn, ref WAVEHDR header, uint size) { return IsWindows ? Native.waveInAddBuffer(hWaveIn, ref header, size) : MMSYSERR_NODRIVER; }
        protected static uint waveInStart(IntPtr hWaveIn) { return IsWindows ? Native.waveInStart(hWaveIn) : MMSYSERR_NODRIVER; }
        protected static uint waveInStop(IntPtr hWaveIn) { return IsWindows ? Native.waveInStop(hWaveIn) : MMSYSERR_NODRIVER; }
        protected static uint waveInClose(IntPtr hWaveIn) { return IsWindows ? Native.waveInClose(hWaveIn) : MMSYSERR_NODRIVER; }
        protected static bool mciGetErrorString(uint error, StringBuilder text, uint length) { return IsWindows && Native.mciGetErrorString(error, text, length); }
    }
}
