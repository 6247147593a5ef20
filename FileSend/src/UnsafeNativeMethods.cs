/*
 * Wraps two Windows calls, extracting icons from a file and flashing a window, behind a platform
 * check: off Windows, ExtractIcon returns 0 with both handles unchanged and FlashWindow returns
 * false.
 */
using System;
using System.Runtime.InteropServices;

namespace FileSend
{
    /// <summary>
    /// Windows API，不在Windows上运行时什么也不做
    /// </summary>
    internal static class UnsafeNativeMethods
    {
        [DllImport("shell32.dll", CharSet = CharSet.Auto)]
        private static extern int ExtractIconEx(string lpszFile, int nIconIndex, ref IntPtr phiconLarge, ref IntPtr phiconSmall, int nIcons);

        [DllImport("user32.dll", EntryPoint = "FlashWindow")]
        private static extern bool _FlashWindow(IntPtr hWnd, bool bInvert);

        /// <summary>
        /// 从文件中取出大小图标
        /// </summary>
        public static int ExtractIcon(string lpszFile, int nIconIndex, ref IntPtr phiconLarge, ref IntPtr phiconSmall, int nIcons)
        {
            // Checking first means the shell32 entry point is never bound off Windows, since a
            // P/Invoke target is resolved only on its first call.
            if (!SharedFunction.IsRunOnWindows())
            {
                return 0;
            }
            return ExtractIconEx(lpszFile, nIconIndex, ref phiconLarge, ref phiconSmall, nIcons);
        }

        /// <summary>
        /// 闪烁窗口
        /// </summary>
        public static bool FlashWindow(IntPtr hWnd, bool bInvert)
        {
            if (!SharedFunction.IsRunOnWindows())
            {
                return false;
            }
            return _FlashWindow(hWnd, bInvert);
        }
    }
}
