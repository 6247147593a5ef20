/*
 * Declares the winmm waveOut and waveIn calls used by WaveOutPlayer and WaveInRecorder. Each call
 * returns an int result that is 0 on success; the callers pass some of these results to
 * WaveBuffer.Check. The header calls take the unmanaged header pointer and the header size. The
 * open calls take the WaveFormat class and a callback delegate.
 */
using System;
using System.Runtime.InteropServices;

namespace FileSend.Media
{
    /// <summary>
    /// winmm 的 waveOut/waveIn 调用
    /// </summary>
    internal static class WinMM
    {
        private const string mmdll = "winmm.dll";

        [DllImport(mmdll)]
        public static extern int waveOutOpen(out IntPtr hWaveOut, int uDeviceID, WaveFormat lpFormat, WaveCallback dwCallback, IntPtr dwInstance, int dwFlags);
        [DllImport(mmdll)]
        public static extern int waveOutPrepareHeader(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize);
        [DllImport(mmdll)]
        public static extern int waveOutUnprepareHeader(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize);
        [DllImport(mmdll)]
        public static extern int waveOutWrite(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize);
        /// <summary>
        /// Stops output and marks every queued buffer done, which lets the buffers be unprepared
        /// afterwards.
        /// </summary>
        [DllImport(mmdll)]
        public static extern int waveOutReset(IntPtr hWaveOut);
        [DllImport(mmdll)]
        public static extern int waveOutClose(IntPtr hWaveOut);

        [DllImport(mmdll)]
        public static extern int waveInOpen(out IntPtr hWaveIn, int uDeviceID, WaveFormat lpFormat, WaveCallback dwCallback, IntPtr dwInstance, int dwFlags);
        [DllImport(mmdll)]
        public static extern int waveInPrepareHeader(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize);
        [DllImport(mmdll)]
        public static extern int waveInUnprepareHeader(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize);
        [DllImport(mmdll)]
        public static extern int waveInAddBuffer(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize);
        [DllImport(mmdll)]
        public static extern int waveInStart(IntPtr hWaveIn);
        /// <summary>
        /// Stops recording and returns every queued buffer to the application, which lets the
        /// buffers be unprepared afterwards.
        /// </summary>
        [DllImport(mmdll)]
        public static extern int waveInReset(IntPtr hWaveIn);
        [DllImport(mmdll)]
        public static extern int waveInClose(IntPtr hWaveIn);
    }
}
