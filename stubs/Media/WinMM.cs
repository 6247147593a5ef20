// Stand-in, compiled into FileSend off Windows only, for winmm.dll's waveOut/waveIn calls
// (FileSend/src/Media/WinMM.cs). There is no sound card here; device -1/0 is a generated one:
// - waveIn: each queued buffer is filled with a sine tone (16- or 8-bit PCM, every channel alike) and
//   returned (WIM_DATA) after the time the format's rate takes to record it. The tone is
//   300 + 10 * (process id % 40) Hz, so the two peers' tones can be told apart.
// - waveOut: each written buffer is "played" in the time the format's rate takes to play it, then
//   returned (WOM_DONE), so the player is asked for data as a card would ask. What was played is
//   appended, raw PCM in the opened format, to $HOME/FileSend-waveout.raw (emptied at each waveOutOpen).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;

namespace FileSend.Media
{
    internal static class WinMM
    {
        public static readonly string PlayedFile = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "FileSend-waveout.raw");
        private const int MMSYSERR_INVALHANDLE = 5, MMSYSERR_BADDEVICEID = 2, WAVERR_STILLPLAYING = 33, WAVERR_UNPREPARED = 34;

        private class Device
        {
            public IntPtr Handle;
            public bool Input;
            public WaveFormat Format;
            public WaveCallback Callback;
            public IntPtr User;
            public Queue<IntPtr> Queue = new Queue<IntPtr>();
            public bool Running;
            public bool Closed;
            public Thread Thread;
            public FileStream Played;
            public double Frequency = 300 + 10 * (Process.GetCurrentProcess().Id % 40);
            public long Sample;
        }
        private static Dictionary<IntPtr, Device> devices = new Dictionary<IntPtr, Device>();
        private static int lastHandle = 0x5000;

        private static int Open(bool input, out IntPtr handle, int uDeviceID, WaveFormat lpFormat, WaveCallback dwCallback, IntPtr dwInstance)
        {
            handle = IntPtr.Zero;
            // Only device IDs -1 and 0 open here; any other gives MMSYSERR_BADDEVICEID, whereas
            // winmm accepts every index below the number of installed devices.
            if (uDeviceID != -1 && uDeviceID != 0) return MMSYSERR_BADDEVICEID;
            Device d = new Device();
            d.Input = input;
            d.Running = !input;
            d.Format = lpFormat;
            d.Callback = dwCallback;
            d.User = dwInstance;
            if (!input) d.Played = new FileStream(PlayedFile, FileMode.Create, FileAccess.Write, FileShare.ReadWrite);
            lock (devices)
            {
                d.Handle = handle = new IntPtr(++lastHandle);
                devices.Add(handle, d);
            }
            d.Thread = new Thread(delegate() { Run(d); });
            d.Thread.IsBackground = true;
            d.Thread.Start();
            // No WOM_OPEN or WIM_OPEN message goes to the callback, unlike winmm, which sends one
            // after opening.
            return 0;
        }
        private static Device Find(IntPtr handle)
        {
            lock (devices)
            {
                Device d;
                devices.TryGetValue(handle, out d);
                return d;
            }
        }
        /// <summary>
        /// Unpreparing a header that is still queued just clears the flag here, where winmm refuses
        /// with WAVERR_STILLPLAYING.
        /// </summary>
        private static int SetFlags(IntPtr handle, IntPtr lpHdr, bool prepare)
        {
            if (Find(handle) == null) return MMSYSERR_INVALHANDLE;
            WaveHdr h = (WaveHdr)Marshal.PtrToStructure(lpHdr, typeof(WaveHdr));
            h.dwFlags = prepare ? h.dwFlags | WaveBuffer.WHDR_PREPARED : h.dwFlags & ~WaveBuffer.WHDR_PREPARED;
            Marshal.StructureToPtr(h, lpHdr, false);
            return 0;
        }
        private static int Queue(IntPtr handle, IntPtr lpHdr)
        {
            Device d = Find(handle);
            if (d == null) return MMSYSERR_INVALHANDLE;
            WaveHdr h = (WaveHdr)Marshal.PtrToStructure(lpHdr, typeof(WaveHdr));
            if ((h.dwFlags & WaveBuffer.WHDR_PREPARED) == 0) return WAVERR_UNPREPARED;
            h.dwFlags &= ~WaveBuffer.WHDR_DONE;
            h.dwBytesRecorded = 0;
            Marshal.StructureToPtr(h, lpHdr, false);
            lock (d)
            {
                d.Queue.Enqueue(lpHdr);
                Monitor.PulseAll(d);
            }
            return 0;
        }
        private static int Reset(IntPtr handle)
        {
            Device d = Find(handle);
            if (d == null) return MMSYSERR_INVALHANDLE;
            IntPtr[] returned;
            lock (d)
            {
                returned = d.Queue.ToArray();
                d.Queue.Clear();
                if (d.Input) d.Running = false;
                Monitor.PulseAll(d);
            }
            foreach (IntPtr lpHdr in returned)
            {
                Done(d, lpHdr, 0);
            }
            return 0;
        }
        private static int Close(IntPtr handle)
        {
            Device d = Find(handle);
            if (d == null) return MMSYSERR_INVALHANDLE;
            lock (d)
            {
                if (d.Queue.Count > 0) return WAVERR_STILLPLAYING;
                d.Closed = true;
                Monitor.PulseAll(d);
            }
            if (d.Thread != Thread.CurrentThread) d.Thread.Join();
            if (d.Played != null) d.Played.Close();
            lock (devices) devices.Remove(handle);
            // No WOM_CLOSE or WIM_CLOSE message goes to the callback, as winmm sends on closing.
            return 0;
        }
        private static void Done(Device d, IntPtr lpHdr, int bytesRecorded)
        {
            WaveHdr h = (WaveHdr)Marshal.PtrToStructure(lpHdr, typeof(WaveHdr));
            h.dwFlags |= WaveBuffer.WHDR_DONE;
            h.dwBytesRecorded = bytesRecorded;
            Marshal.StructureToPtr(h, lpHdr, false);
            d.Callback(d.Handle, d.Input ? WaveBuffer.WIM_DATA : WaveBuffer.WOM_DONE, d.User, lpHdr, IntPtr.Zero);
        }
        /// <summary>the card: takes the buffer at the head of the queue, spends its playing/recording time on it, returns it</summary>
        private static void Run(Device d)
        {
            Stopwatch clock = Stopwatch.StartNew();
            double due = 0;
            while (true)
            {
                IntPtr lpHdr;
                lock (d)
                {
                    while (!d.Closed && (!d.Running || d.Queue.Count == 0))
                    {
                        Monitor.Wait(d);
                        due = clock.Elapsed.TotalMilliseconds;
                    }
                    if (d.Closed) return;
                    lpHdr = d.Queue.Peek();
                    WaveHdr h = (WaveHdr)Marshal.PtrToStructure(lpHdr, typeof(WaveHdr));
                    due += h.dwBufferLength * 1000.0 / d.Format.nAvgBytesPerSec;
                    double wait;
                    while (!d.Closed && d.Queue.Count > 0 && d.Queue.Peek() == lpHdr && (wait = due - clock.Elapsed.TotalMilliseconds) > 0)
                    {
                        Monitor.Wait(d, (int)Math.Ceiling(wait));
                    }
                    if (d.Closed) return;
                    if (d.Queue.Count == 0 || d.Queue.Peek() != lpHdr) continue;
                    d.Queue.Dequeue();
                    byte[] data = new byte[h.dwBufferLength];
                    if (d.Input)
                    {
                        Tone(d, data);
                        Marshal.Copy(data, 0, h.lpData, data.Length);
                    }
                    else
                    {
                        Marshal.Copy(h.lpData, data, 0, data.Length);
                        d.Played.Write(data, 0, data.Length);
                        d.Played.Flush();
                    }
                }
                Done(d, lpHdr, d.Input ? ((WaveHdr)Marshal.PtrToStructure(lpHdr, typeof(WaveHdr))).dwBufferLength : 0);
            }
        }
        private static void Tone(Device d, byte[] data)
        {
            int bytes = d.Format.wBitsPerSample / 8;
            for (int i = 0; i + d.Format.nBlockAlign <= data.Length; i += d.Format.nBlockAlign, d.Sample++)
            {
                double v = 0.3 * Math.Sin(2 * Math.PI * d.Frequency * d.Sample / d.Format.nSamplesPerSec);
                for (int c = 0; c < d.Format.nChannels; c++)
                {
                    int at = i + c * bytes;
                    if (bytes == 2)
                    {
                        short s = (short)(v * short.MaxValue);
                        data[at] = (byte)s;
                        data[at + 1] = (byte)(s >> 8);
                    }
                    else
                    {
                        data[at] = (byte)(128 + v * 127);
                    }
                }
            }
        }

        /// <summary>
        /// dwFlags is ignored and the callback is always called as a function, while winmm also
        /// accepts an event, a thread or a window as the target.
        /// </summary>
        public static int waveOutOpen(out IntPtr hWaveOut, int uDeviceID, WaveFormat lpFormat, WaveCallback dwCallback, IntPtr dwInstance, int dwFlags)
        {
            return Open(false, out hWaveOut, uDeviceID, lpFormat, dwCallback, dwInstance);
        }
        public static int waveOutPrepareHeader(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize) { return SetFlags(hWaveOut, lpWaveOutHdr, true); }
        public static int waveOutUnprepareHeader(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize) { return SetFlags(hWaveOut, lpWaveOutHdr, false); }
        public static int waveOutWrite(IntPtr hWaveOut, IntPtr lpWaveOutHdr, int uSize) { return Queue(hWaveOut, lpWaveOutHdr); }
        public static int waveOutReset(IntPtr hWaveOut) { return Reset(hWaveOut); }
        public static int waveOutClose(IntPtr hWaveOut) { return Close(hWaveOut); }

        public static int waveInOpen(out IntPtr hWaveIn, int uDeviceID, WaveFormat lpFormat, WaveCallback dwCallback, IntPtr dwInstance, int dwFlags)
        {
            return Open(true, out hWaveIn, uDeviceID, lpFormat, dwCallback, dwInstance);
        }
        public static int waveInPrepareHeader(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize) { return SetFlags(hWaveIn, lpWaveInHdr, true); }
        public static int waveInUnprepareHeader(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize) { return SetFlags(hWaveIn, lpWaveInHdr, false); }
        public static int waveInAddBuffer(IntPtr hWaveIn, IntPtr lpWaveInHdr, int uSize) { return Queue(hWaveIn, lpWaveInHdr); }
        public static int waveInReset(IntPtr hWaveIn) { return Reset(hWaveIn); }
        public static int waveInClose(IntPtr hWaveIn) { return Close(hWaveIn); }
        public static int waveInStart(IntPtr hWaveIn)
        {
            Device d = Find(hWaveIn);
            if (d == null) return MMSYSERR_INVALHANDLE;
            lock (d)
            {
                d.Running = true;
                Monitor.PulseAll(d);
            }
            return 0;
        }
    }
}
