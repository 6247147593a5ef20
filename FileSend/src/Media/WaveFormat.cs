/*
 * Defines four things used by both wave devices. WaveFormat is the PCM format block passed to
 * waveInOpen and waveOutOpen. WaveHdr is the native wave header layout. WaveCallback is the
 * callback signature. WaveBuffer keeps one header and its data in unmanaged memory, so the driver
 * can hold their addresses while the buffer is queued. WaveBuffer also holds the message and flag
 * constants and the Check helper that turns a nonzero result into an exception.
 */
using System;
using System.Runtime.InteropServices;

namespace FileSend.Media
{
    /// <summary>
    /// PCM 声音格式(WAVEFORMATEX)
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    public class WaveFormat
    {
        /// <summary>
        /// Because WaveFormat is a class, P/Invoke passes it as a pointer to these fields, in this
        /// order.
        /// </summary>
        public short wFormatTag;
        public short nChannels;
        public int nSamplesPerSec;
        public int nAvgBytesPerSec;
        public short nBlockAlign;
        public short wBitsPerSample;
        public short cbSize;

        public WaveFormat(int rate, int bits, int channels)
        {
            wFormatTag = 1; //WAVE_FORMAT_PCM
            nChannels = (short)channels;
            nSamplesPerSec = rate;
            wBitsPerSample = (short)bits;
            cbSize = 0;
            // Bytes per sample frame. For example, 16-bit stereo gives 2 * 2 = 4 bytes, and at
            // 44100 Hz nAvgBytesPerSec becomes 44100 * 4 = 176400. Bits are divided by 8 first, so
            // a width that is not a multiple of 8 is rounded down.
            nBlockAlign = (short)(channels * (bits / 8));
            nAvgBytesPerSec = nSamplesPerSec * nBlockAlign;
        }
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct WaveHdr
    {
        public IntPtr lpData;
        public int dwBufferLength;
        public int dwBytesRecorded;
        public IntPtr dwUser;
        public int dwFlags;
        public int dwLoops;
        public IntPtr lpNext;
        public IntPtr reserved;
    }

    internal delegate void WaveCallback(IntPtr hdrvr, int uMsg, IntPtr dwUser, IntPtr wavhdr, IntPtr dwParam2);

    /// <summary>
    /// 一块交给声卡的缓冲(头和数据都在非托管内存里，驱动用完前不会移动)
    /// </summary>
    internal class WaveBuffer : IDisposable
    {
        public const int CALLBACK_FUNCTION = 0x30000;
        public const int WOM_DONE = 0x3BD;
        public const int WIM_DATA = 0x3C0;
        public const int WHDR_DONE = 1;
        public const int WHDR_PREPARED = 2;
        /// <summary>
        /// Measured with Marshal.SizeOf because the IntPtr fields make the header size depend on
        /// the process bitness.
        /// </summary>
        public static readonly int HeaderSize = Marshal.SizeOf(typeof(WaveHdr));

        public IntPtr Header;
        public IntPtr Data;
        public int Size;

        /// <summary>
        /// Both blocks come from the unmanaged heap and stay at fixed addresses until Dispose. Only
        /// lpData and dwBufferLength are set; the other header fields start at zero.
        /// </summary>
        public WaveBuffer(int size)
        {
            Size = size;
            Data = Marshal.AllocHGlobal(size);
            Header = Marshal.AllocHGlobal(HeaderSize);
            WaveHdr hdr = new WaveHdr();
            hdr.lpData = Data;
            hdr.dwBufferLength = size;
            // Passing false means no earlier structure is freed from the freshly allocated memory.
            Marshal.StructureToPtr(hdr, Header, false);
        }
        public int BytesRecorded
        {
            // The header is read back from native memory on every call, so the value is whatever
            // the driver last wrote into dwBytesRecorded.
            get { return ((WaveHdr)Marshal.PtrToStructure(Header, typeof(WaveHdr))).dwBytesRecorded; }
        }
        /// <summary>
        /// The wave calls return 0 on success. Any other code is thrown with the name of the call.
        /// </summary>
        public static void Check(int result, string call)
        {
            if (result != 0)
            {
                throw new Exception(string.Format("{0} 失败，错误码 {1}", call, result));
            }
        }
        /// <summary>
        /// Call this only after the header has been unprepared and the device has released it, as
        /// the recorder and the player do.
        /// </summary>
        public void Dispose()
        {
            Marshal.FreeHGlobal(Header);
            Marshal.FreeHGlobal(Data);
        }
    }
}
