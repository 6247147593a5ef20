/*
 * Draws raw DIB frames, described by a BITMAPINFOHEADER, onto a WinForms control or any Graphics
 * through the msvfw32 DrawDib calls. Before calling Draw, set Control and the header, and call
 * Open and check that it returned true. The drawing handle is released only in the finalizer.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace FileSend.Media
{
    /// <summary>
    /// 用 DrawDib(msvfw32) 把 DIB 帧画到控件或图像上
    /// </summary>
    public class DrawDib
    {
        private IntPtr hdd;
        private Control control;
        private BITMAPINFOHEADER bih;

        public Control Control
        {
            get { return control; }
            set { control = value; }
        }
        public BITMAPINFOHEADER BITMAPINFOHEADER
        {
            get { return bih; }
            set { bih = value; }
        }
        public bool Open()
        {
            hdd = MsVfw32.DrawDibOpen();
            return hdd != IntPtr.Zero;
        }
        /// <summary>
        /// 画到控件上
        /// </summary>
        public bool Draw(byte[] data)
        {
            // 在控件自己的线程上画: 几个线程同时在窗口上画，libgdiplus 在 X 上会死锁
            if (control.InvokeRequired)
            {
                // When called from another thread, the draw is queued on the control's thread and
                // true is returned at once. The result therefore does not report whether the
                // drawing succeeded, and data is read later.
                control.BeginInvoke(new Func<byte[], bool>(Draw), data);
                return true;
            }
            using (Graphics g = control.CreateGraphics())
            {
                return Draw(data, g);
            }
        }
        public bool Draw(byte[] data, Graphics g)
        {
            // The HDC is taken from g for the native draw and released in finally. While it is
            // held, g cannot be used for GDI+ drawing.
            IntPtr hdc = g.GetHdc();
            try
            {
                // Source and destination use the same width and height from the header, so the
                // frame is drawn 1:1 at the top-left corner.
                return MsVfw32.DrawDibDraw(hdd, hdc, 0, 0, bih.biWidth, bih.biHeight, ref bih, data, 0, 0, bih.biWidth, bih.biHeight, 0);
            }
            finally
            {
                g.ReleaseHdc(hdc);
            }
        }
        ~DrawDib()
        {
            if (hdd != IntPtr.Zero) MsVfw32.DrawDibClose(hdd);
        }
    }
}
