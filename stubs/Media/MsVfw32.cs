// Stand-in, compiled into FileSend off Windows only, for msvfw32.dll's DrawDib calls
// (FileSend/src/Media/MsVfw32.cs): DrawDibDraw paints the 24-bit DIB with GDI+ through the
// Graphics behind the hdc that Graphics.GetHdc gave out (libgdiplus hands out the Graphics itself as hdc).
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;

namespace FileSend.Media
{
    internal static class MsVfw32
    {
        private static int lastHandle;

        public static IntPtr DrawDibOpen()
        {
            return new IntPtr(++lastHandle);
        }
        public static bool DrawDibClose(IntPtr hdd)
        {
            return hdd != IntPtr.Zero;
        }
        public static bool DrawDibDraw(IntPtr hdd, IntPtr hdc, int xDst, int yDst, int dxDst, int dyDst, ref BITMAPINFOHEADER lpbi, byte[] lpBits, int xSrc, int ySrc, int dxSrc, int dySrc, int wFlags)
        {
            if (hdd == IntPtr.Zero || lpbi.biBitCount != 24 || lpbi.biCompression != 0) return false;
            int width = lpbi.biWidth, height = Math.Abs(lpbi.biHeight), stride = (width * 3 + 3) & ~3;
            using (Bitmap bmp = new Bitmap(width, height, PixelFormat.Format24bppRgb))
            {
                BitmapData bd = bmp.LockBits(new Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb);
                for (int y = 0; y < height; y++)
                {
                    int srcRow = lpbi.biHeight > 0 ? height - 1 - y : y;
                    Marshal.Copy(lpBits, srcRow * stride, new IntPtr(bd.Scan0.ToInt64() + (long)y * bd.Stride), width * 3);
                }
                bmp.UnlockBits(bd);
                using (Graphics g = Graphics.FromHdc(hdc))
                {
                    g.DrawImage(bmp, new Rectangle(xDst, yDst, dxDst, dyDst), new Rectangle(xSrc, ySrc, dxSrc, dySrc), GraphicsUnit.Pixel);
                }
            }
            return true;
        }
    }
}
