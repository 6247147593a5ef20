/*
 * Declares the three msvfw32 DrawDib calls that DrawDib uses to open a drawing handle, draw a DIB
 * into a device context and close the handle.
 */
using System;
using System.Runtime.InteropServices;

namespace FileSend.Media
{
    /// <summary>
    /// msvfw32 的 DrawDib 调用
    /// </summary>
    internal static class MsVfw32
    {
        [DllImport("msvfw32.dll")]
        public static extern IntPtr DrawDibOpen();
        [DllImport("msvfw32.dll")]
        public static extern bool DrawDibClose(IntPtr hdd);
        /// <summary>
        /// The header is passed by reference, and the pixel bytes are passed as a managed array
        /// that is pinned only for the duration of the call.
        /// </summary>
        [DllImport("msvfw32.dll")]
        public static extern bool DrawDibDraw(IntPtr hdd, IntPtr hdc, int xDst, int yDst, int dxDst, int dyDst, ref BITMAPINFOHEADER lpbi, byte[] lpBits, int xSrc, int ySrc, int dxSrc, int dySrc, int wFlags);
    }
}
