// Stand-in, compiled into FileSend off Windows only, for avicap32.dll (the camera) and the
// user32 SendMessage/DestroyWindow calls that drive its capture window (FileSend/src/Media/AviCap32.cs).
// There is no camera here: device 0 is a generated camera whose "capture window" answers the WM_CAP_*
// messages VideoCapturer sends and, once capturing, hands the video-stream callback 24-bit bottom-up
// frames (160x120 unless another size is set) of a moving picture, at the CaptureParms frame rate
// (15 frames a second by default). The colour of the picture follows the process id, so peers differ.
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;

namespace FileSend.Media
{
    internal static class AviCap32
    {
        private class CaptureWindow
        {
            public bool Connected;
            public CaptureParms Parms;
            public BITMAPINFO Format;
            public CaptureCallback Callback;
            public Thread Thread;
            public volatile bool Capturing;
        }
        private static Dictionary<IntPtr, CaptureWindow> windows = new Dictionary<IntPtr, CaptureWindow>();
        private static int lastHandle = 0x7000;

        /// <summary>
        /// This stub creates no window and ignores every argument. It only stores a state record
        /// under a handle taken from a counter, whereas avicap32 creates a real capture window with
        /// the given style, size and parent.
        /// </summary>
        public static IntPtr capCreateCaptureWindow(string lpszWindowName, int dwStyle, int x, int y, int nWidth, int nHeight, IntPtr hWndParent, int nID)
        {
            CaptureWindow w = new CaptureWindow();
            w.Parms.dwRequestMicroSecPerFrame = 66667;
            w.Parms.fAbortLeftMouse = w.Parms.fAbortRightMouse = true;
            w.Format.bmiHeader.biSize = Marshal.SizeOf(typeof(BITMAPINFOHEADER));
            w.Format.bmiHeader.biWidth = 160;
            w.Format.bmiHeader.biHeight = 120;
            w.Format.bmiHeader.biPlanes = 1;
            w.Format.bmiHeader.biBitCount = 24;
            w.Format.bmiHeader.biSizeImage = 160 * 120 * 3;
            lock (windows)
            {
                IntPtr hWnd = new IntPtr(++lastHandle);
                windows.Add(hWnd, w);
                return hWnd;
            }
        }
        public static bool capGetDriverDescription(short wDriverIndex, StringBuilder lpszName, int cbName, StringBuilder lpszVer, int cbVer)
        {
            if (wDriverIndex != 0) return false;
            lpszName.Append("Generated camera (stand-in)");
            lpszVer.Append("1.0");
            return true;
        }
        private static CaptureWindow Find(IntPtr hWnd)
        {
            lock (windows)
            {
                CaptureWindow w;
                windows.TryGetValue(hWnd, out w);
                return w;
            }
        }
        public static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam)
        {
            CaptureWindow w = Find(hWnd);
            if (w == null) return IntPtr.Zero;
            switch (msg)
            {
                case VideoCapturer.WM_CAP_DRIVER_CONNECT:
                    // Only driver index 0 connects here, since the stub has a single generated
                    // device. avicap32 connects to whatever installed driver the index names.
                    w.Connected = wParam == IntPtr.Zero;
                    return (IntPtr)(w.Connected ? 1 : 0);
                case VideoCapturer.WM_CAP_DRIVER_DISCONNECT:
                    Stop(w);
                    w.Connected = false;
                    return (IntPtr)1;
                // No preview is drawn here: the stub only reports whether it is connected, while
                // avicap32 shows live frames in the capture window.
                case VideoCapturer.WM_CAP_SET_PREVIEW:
                    return (IntPtr)(w.Connected ? 1 : 0);
                // The stub always captures on its own background thread and returns at once,
                // whatever fYield in CaptureParms says. avicap32 returns only after capture ends
                // unless fYield is set.
                case VideoCapturer.WM_CAP_SEQUENCE_NOFILE:
                    if (!w.Connected || w.Capturing) return IntPtr.Zero;
                    w.Capturing = true;
                    w.Thread = new Thread(delegate() { Capture(hWnd, w); });
                    w.Thread.IsBackground = true;
                    w.Thread.Start();
                    return (IntPtr)1;
                case VideoCapturer.WM_CAP_STOP:
                    Stop(w);
                    return (IntPtr)1;
            }
            return IntPtr.Zero;
        }
        public static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref CaptureParms lParam)
        {
            CaptureWindow w = Find(hWnd);
            if (w == null || !w.Connected) return IntPtr.Zero;
            if (msg == VideoCapturer.WM_CAP_GET_SEQUENCE_SETUP) lParam = w.Parms;
            else if (msg == VideoCapturer.WM_CAP_SET_SEQUENCE_SETUP) w.Parms = lParam;
            else return IntPtr.Zero;
            return (IntPtr)1;
        }
        public static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref BITMAPINFO lParam)
        {
            CaptureWindow w = Find(hWnd);
            if (w == null || !w.Connected) return IntPtr.Zero;
            if (msg == VideoCapturer.WM_CAP_GET_VIDEOFORMAT)
            {
                lParam = w.Format;
                return (IntPtr)Marshal.SizeOf(lParam);
            }
            if (msg != VideoCapturer.WM_CAP_SET_VIDEOFORMAT || lParam.bmiHeader.biBitCount != 24 || w.Capturing) return IntPtr.Zero;
            w.Format = lParam;
            w.Format.bmiHeader.biSizeImage = ((lParam.bmiHeader.biWidth * 3 + 3) & ~3) * Math.Abs(lParam.bmiHeader.biHeight);
            return (IntPtr)1;
        }
        public static IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, CaptureCallback lParam)
        {
            CaptureWindow w = Find(hWnd);
            if (w == null || msg != VideoCapturer.WM_CAP_SET_CALLBACK_VIDEOSTREAM) return IntPtr.Zero;
            w.Callback = lParam;
            return (IntPtr)1;
        }
        public static bool DestroyWindow(IntPtr hWnd)
        {
            CaptureWindow w = Find(hWnd);
            if (w == null) return false;
            Stop(w);
            lock (windows) windows.Remove(hWnd);
            return true;
        }
        private static void Stop(CaptureWindow w)
        {
            w.Capturing = false;
            Thread t = w.Thread;
            if (t != null && t != Thread.CurrentThread) t.Join();
        }
        private static void Capture(IntPtr hWnd, CaptureWindow w)
        {
            BITMAPINFOHEADER bih = w.Format.bmiHeader;
            int width = bih.biWidth, height = Math.Abs(bih.biHeight), stride = (width * 3 + 3) & ~3;
            byte[] frame = new byte[stride * height];
            IntPtr buffer = Marshal.AllocHGlobal(frame.Length);
            int tint = Process.GetCurrentProcess().Id * 53 % 256;
            Stopwatch clock = Stopwatch.StartNew();
            long next = 0;
            try
            {
                for (int n = 0; w.Capturing; n++)
                {
                    //a moving diagonal gradient and a square that bounces from side to side
                    int sx = Math.Abs(n * 4 % (2 * (width - 24)) - (width - 24)), sy = height / 2 - 12;
                    for (int y = 0; y < height; y++)
                    {
                        int row = (height - 1 - y) * stride;
                        for (int x = 0; x < width; x++)
                        {
                            bool square = x >= sx && x < sx + 24 && y >= sy && y < sy + 24;
                            frame[row + x * 3] = (byte)(square ? 255 : tint);
                            frame[row + x * 3 + 1] = (byte)(square ? 255 : (y * 2 + n * 3));
                            frame[row + x * 3 + 2] = (byte)(square ? 255 : (x + n * 5));
                        }
                    }
                    Marshal.Copy(frame, 0, buffer, frame.Length);
                    VIDEOHDR hdr = new VIDEOHDR();
                    hdr.lpData = buffer;
                    hdr.dwBufferLength = hdr.dwBytesUsed = frame.Length;
                    hdr.dwTimeCaptured = (int)clock.ElapsedMilliseconds;
                    hdr.dwFlags = 3; //VHDR_DONE | VHDR_PREPARED
                    CaptureCallback callback = w.Callback;
                    if (callback != null) callback(hWnd, ref hdr);
                    next += Math.Max(w.Parms.dwRequestMicroSecPerFrame, 1000) / 1000;
                    long wait = next - clock.ElapsedMilliseconds;
                    if (wait > 0) Thread.Sleep((int)wait);
                }
            }
            finally
            {
                Marshal.FreeHGlobal(buffer);
            }
        }
    }
}
