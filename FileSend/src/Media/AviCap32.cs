/*
 * Declares the native calls that VideoCapturer uses: avicap32 to create a capture window and to
 * read driver descriptions, and user32 to send that window messages and destroy it. The members
 * are static P/Invoke stubs with no state.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace FileSend.Media
{
    /// <summary>
    /// avicap32 及其捕获窗口所用的 user32 调用
    /// </summary>
    internal static class AviCap32
    {
        /// <summary>
        /// The ANSI export is bound by name, so the window title is marshalled as a single-byte
        /// string.
        /// </summary>
        [DllImport("avicap32.dll", EntryPoint = "capCreateCaptureWindowA", CharSet = CharSet.Ansi)]
        public static extern IntPtr capCreateCaptureWindow(string lpszWindowName, int dwStyle, int x, int y, int nWidth, int nHeight, IntPtr hWndParent, int nID);
        [DllImport("avicap32.dll", EntryPoint = "capGetDriverDescriptionA", CharSet = CharSet.Ansi)]
        public static extern bool capGetDriverDescription(short wDriverIndex, StringBuilder lpszName, int cbName, StringBuilder lpszVer, int cbVer);
        /// <summary>
        /// Every SendMessage overload binds the same ANSI export. The lParam type picks the
        /// marshalling: a raw pointer, a struct by reference, or a delegate passed as a function
        /// pointer.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, IntPtr lParam);
        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref CaptureParms lParam);
        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, ref BITMAPINFO lParam);
        /// <summary>
        /// The delegate becomes a native function pointer, so the caller must keep the delegate
        /// reachable for as long as the window may call it.
        /// </summary>
        [DllImport("user32.dll", EntryPoint = "SendMessageA")]
        public static extern IntPtr SendMessage(IntPtr hWnd, int msg, IntPtr wParam, CaptureCallback lParam);
        [DllImport("user32.dll")]
        public static extern bool DestroyWindow(IntPtr hWnd);
    }
}
