/*
 * Wraps an avicap32 capture window, created as a child of a given control, and hands each captured
 * video frame to the subscribers of VideoCaptured. The constructor creates the window.
 * ConnectDevice attaches the driver selected by index. The two struct properties and Preview get
 * or set state through messages to that window. CaptureWithOutFile registers the frame callback
 * and then starts a sequence that is not written to a file. Close stops capture, removes the
 * callback, disconnects the driver and destroys the window, in that order. The structs at the end
 * mirror the native layouts that SendMessage marshals by reference.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

namespace FileSend.Media
{
    /// <summary>
    /// 捕获到一帧视频时触发
    /// </summary>
    public delegate void VideoCaptureEventHandler(object sender, VIDEOHDR hdr);
    /// <summary>
    /// Native signature of the video-stream callback. The capture window passes the frame header by
    /// reference.
    /// </summary>
    internal delegate bool CaptureCallback(IntPtr hWnd, ref VIDEOHDR lpVHdr);

    /// <summary>
    /// 摄像头视频捕获(avicap32 捕获窗口)
    /// </summary>
    public class VideoCapturer
    {
        /// <summary>
        /// Each capture message below is WM_CAP_START plus that message's fixed index.
        /// </summary>
        internal const int WM_CAP_START = 0x400;
        internal const int WM_CAP_SET_CALLBACK_VIDEOSTREAM = WM_CAP_START + 6;
        internal const int WM_CAP_DRIVER_CONNECT = WM_CAP_START + 10;
        internal const int WM_CAP_DRIVER_DISCONNECT = WM_CAP_START + 11;
        internal const int WM_CAP_GET_VIDEOFORMAT = WM_CAP_START + 44;
        internal const int WM_CAP_SET_VIDEOFORMAT = WM_CAP_START + 45;
        internal const int WM_CAP_SET_PREVIEW = WM_CAP_START + 50;
        internal const int WM_CAP_SEQUENCE_NOFILE = WM_CAP_START + 63;
        internal const int WM_CAP_SET_SEQUENCE_SETUP = WM_CAP_START + 64;
        internal const int WM_CAP_GET_SEQUENCE_SETUP = WM_CAP_START + 65;
        internal const int WM_CAP_STOP = WM_CAP_START + 68;
        /// <summary>
        /// The window is created as a child of the parent. It has zero size and no WS_VISIBLE
        /// style.
        /// </summary>
        private const int WS_CHILD = 0x40000000;

        private IntPtr hWnd;
        private int device;
        /// <summary>
        /// Held in a field so that the delegate stays reachable while the capture window holds its
        /// function pointer. A delegate created inline could be collected during capture.
        /// </summary>
        private CaptureCallback callback;
        public event VideoCaptureEventHandler VideoCaptured;

        public VideoCapturer(Control parent, int device)
        {
            this.device = device;
            this.callback = new CaptureCallback(OnVideoStream);
            // Reading parent.Handle creates the parent's window handle if it does not exist yet.
            // If creation fails, hWnd stays IntPtr.Zero, and Close then returns without doing
            // anything.
            hWnd = AviCap32.capCreateCaptureWindow("FileSend Video", WS_CHILD, 0, 0, 0, 0, parent.Handle, 0);
        }
        /// <summary>
        /// 已安装的视频捕获设备
        /// </summary>
        public static List<string> GetDevices()
        {
            List<string> devices = new List<string>();
            // Probes driver indices 0 to 9 and keeps the name of each driver that avicap32
            // describes. If an index is skipped, a list position no longer equals the driver index
            // that ConnectDevice expects. The version text is read but not returned.
            for (short i = 0; i < 10; i++)
            {
                StringBuilder name = new StringBuilder(80);
                StringBuilder version = new StringBuilder(80);
                if (AviCap32.capGetDriverDescription(i, name, name.Capacity, version, version.Capacity))
                {
                    devices.Add(name.ToString());
                }
            }
            return devices;
        }
        public bool ConnectDevice()
        {
            // The device index travels in wParam. A zero result means the driver did not connect.
            return AviCap32.SendMessage(hWnd, WM_CAP_DRIVER_CONNECT, (IntPtr)device, IntPtr.Zero) != IntPtr.Zero;
        }
        public CaptureParms CaptureParms
        {
            get
            {
                CaptureParms cp = new CaptureParms();
                // The struct size goes in wParam, and the window writes into cp through the
                // by-reference marshalling.
                AviCap32.SendMessage(hWnd, WM_CAP_GET_SEQUENCE_SETUP, (IntPtr)Marshal.SizeOf(cp), ref cp);
                return cp;
            }
            set
            {
                // Every field of value is sent, so fields left at their default are sent as zero.
                // Read the setup with the getter, change it, and then assign it back.
                AviCap32.SendMessage(hWnd, WM_CAP_SET_SEQUENCE_SETUP, (IntPtr)Marshal.SizeOf(value), ref value);
            }
        }
        public BITMAPINFO BITMAPINFO
        {
            get
            {
                BITMAPINFO bi = new BITMAPINFO();
                // The struct size is the 40-byte header plus a 4-byte colour entry, so the window
                // is offered 44 bytes.
                AviCap32.SendMessage(hWnd, WM_CAP_GET_VIDEOFORMAT, (IntPtr)Marshal.SizeOf(bi), ref bi);
                return bi;
            }
            set
            {
                AviCap32.SendMessage(hWnd, WM_CAP_SET_VIDEOFORMAT, (IntPtr)Marshal.SizeOf(value), ref value);
            }
        }
        public bool Preview
        {
            set
            {
                // Write-only. True sends 1 and false sends 0 in wParam.
                AviCap32.SendMessage(hWnd, WM_CAP_SET_PREVIEW, (IntPtr)(value ? 1 : 0), IntPtr.Zero);
            }
        }
        /// <summary>
        /// 不写文件，逐帧通过 VideoCaptured 事件交出
        /// </summary>
        public bool CaptureWithOutFile()
        {
            // The callback is registered before the sequence starts, so frames of that sequence go
            // to OnVideoStream.
            AviCap32.SendMessage(hWnd, WM_CAP_SET_CALLBACK_VIDEOSTREAM, IntPtr.Zero, callback);
            return AviCap32.SendMessage(hWnd, WM_CAP_SEQUENCE_NOFILE, IntPtr.Zero, IntPtr.Zero) != IntPtr.Zero;
        }
        public void Close()
        {
            // A second Close, or a Close after window creation failed, returns here without
            // sending any message.
            if (hWnd == IntPtr.Zero) return;
            // Capture is stopped first, then the callback and the driver are detached. The window
            // is destroyed last, because every message before it needs a live handle.
            AviCap32.SendMessage(hWnd, WM_CAP_STOP, IntPtr.Zero, IntPtr.Zero);
            AviCap32.SendMessage(hWnd, WM_CAP_SET_CALLBACK_VIDEOSTREAM, IntPtr.Zero, (CaptureCallback)null);
            AviCap32.SendMessage(hWnd, WM_CAP_DRIVER_DISCONNECT, (IntPtr)device, IntPtr.Zero);
            AviCap32.DestroyWindow(hWnd);
            hWnd = IntPtr.Zero;
        }
        /// <summary>
        /// Called by the capture window for each frame, and it returns true to the window. The
        /// header reaches subscribers by value, but its lpData still points into memory owned by
        /// the capture side, not by the event argument. The hWnd parameter hides the field of the
        /// same name.
        /// </summary>
        private bool OnVideoStream(IntPtr hWnd, ref VIDEOHDR hdr)
        {
            // Copying the event to a local keeps an unsubscribe between the null check and the
            // call from causing a null call.
            VideoCaptureEventHandler handler = VideoCaptured;
            if (handler != null)
            {
                handler(this, hdr);
            }
            return true;
        }
    }

    /// <summary>
    /// Field order and widths must match the native video header. The IntPtr fields change the
    /// struct's size between 32-bit and 64-bit processes.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct VIDEOHDR
    {
        public IntPtr lpData;
        public int dwBufferLength;
        public int dwBytesUsed;
        public int dwTimeCaptured;
        public IntPtr dwUser;
        public int dwFlags;
        public IntPtr dwReserved0;
        public IntPtr dwReserved1;
        public IntPtr dwReserved2;
        public IntPtr dwReserved3;
    }

    /// <summary>
    /// Every field is a 4-byte slot in declaration order: the bools are marshalled as 4-byte BOOL
    /// and the rest are ints.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct CaptureParms
    {
        public int dwRequestMicroSecPerFrame;
        [MarshalAs(UnmanagedType.Bool)] public bool fMakeUserHitOKToCapture;
        public int wPercentDropForError;
        [MarshalAs(UnmanagedType.Bool)] public bool fYield;
        public int dwIndexSize;
        public int wChunkGranularity;
        [MarshalAs(UnmanagedType.Bool)] public bool fUsingDOSMemory;
        public int wNumVideoRequested;
        [MarshalAs(UnmanagedType.Bool)] public bool fCaptureAudio;
        public int wNumAudioRequested;
        public int vKeyAbort;
        [MarshalAs(UnmanagedType.Bool)] public bool fAbortLeftMouse;
        [MarshalAs(UnmanagedType.Bool)] public bool fAbortRightMouse;
        [MarshalAs(UnmanagedType.Bool)] public bool fLimitEnabled;
        public int wTimeLimit;
        [MarshalAs(UnmanagedType.Bool)] public bool fMCIControl;
        [MarshalAs(UnmanagedType.Bool)] public bool fStepMCIDevice;
        public int dwMCIStartTime;
        public int dwMCIStopTime;
        [MarshalAs(UnmanagedType.Bool)] public bool fStepCaptureAt2x;
        public int wStepCaptureAverageFrames;
        public int dwAudioBufferSize;
        [MarshalAs(UnmanagedType.Bool)] public bool fDisableWriteCache;
        public int AVStreamMaster;
    }

    /// <summary>
    /// Forty bytes in this order: nine 4-byte ints and two 2-byte shorts.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public struct BITMAPINFOHEADER
    {
        public int biSize;
        public int biWidth;
        public int biHeight;
        public short biPlanes;
        public short biBitCount;
        public int biCompression;
        public int biSizeImage;
        public int biXPelsPerMeter;
        public int biYPelsPerMeter;
        public int biClrUsed;
        public int biClrImportant;
    }

    [StructLayout(LayoutKind.Sequential)]
    public struct BITMAPINFO
    {
        public BITMAPINFOHEADER bmiHeader;
        /// <summary>
        /// Only one colour-table entry is reserved, held as a single int.
        /// </summary>
        public int bmiColors;
    }
}
