/*
 * Plays audio through waveOut by cycling a fixed set of buffers between a worker thread and the
 * driver. The worker first fills and sends every buffer. After that it waits for the driver
 * callback to signal a finished buffer, then refills and sends the next one in order. The data
 * always comes from the caller's fill delegate. Dispose resets the device, wakes and joins the
 * worker, then unprepares and frees the buffers and closes the device.
 */
using System;
using System.Threading;

namespace FileSend.Media
{
    /// <summary>
    /// 声卡要下一块数据时调用，把 size 字节填进 data
    /// </summary>
    public delegate void BufferFillEventHandler(IntPtr data, int size);

    /// <summary>
    /// 放音(waveOut)：在自己的线程上循环向 fillProc 要数据并交给声卡
    /// </summary>
    public class WaveOutPlayer : IDisposable
    {
        private IntPtr hWaveOut;
        private WaveBuffer[] buffers;
        private BufferFillEventHandler fillProc;
        /// <summary>
        /// Held in a field so that the delegate outlives the native handle that calls it.
        /// </summary>
        private WaveCallback callback;
        private SemaphoreSlim doneBuffers = new SemaphoreSlim(0);
        private Thread thread;
        private volatile bool finished;

        public WaveOutPlayer(int device, WaveFormat format, int bufferSize, int bufferCount, BufferFillEventHandler fillProc)
        {
            this.fillProc = fillProc;
            callback = new WaveCallback(WaveOutProc);
            WaveBuffer.Check(WinMM.waveOutOpen(out hWaveOut, device, format, callback, IntPtr.Zero, WaveBuffer.CALLBACK_FUNCTION), "waveOutOpen");
            buffers = new WaveBuffer[bufferCount];
            for (int i = 0; i < bufferCount; i++)
            {
                buffers[i] = new WaveBuffer(bufferSize);
                // Buffers are only prepared here. The worker sends them, and output begins with
                // the first waveOutWrite.
                WinMM.waveOutPrepareHeader(hWaveOut, buffers[i].Header, WaveBuffer.HeaderSize);
            }
            thread = new Thread(new ThreadStart(ThreadProc));
            thread.IsBackground = true;
            thread.Start();
        }
        /// <summary>
        /// Called by the driver when a buffer has played. It only releases the semaphore.
        /// </summary>
        private void WaveOutProc(IntPtr hdrvr, int uMsg, IntPtr dwUser, IntPtr wavhdr, IntPtr dwParam2)
        {
            if (uMsg == WaveBuffer.WOM_DONE)
            {
                doneBuffers.Release();
            }
        }
        private void ThreadProc()
        {
            // The first bufferCount passes fill buffers without waiting, to prime the device.
            // After that, each pass waits for one done signal and refills the next buffer. For
            // example, with 2 buffers: fill 0, fill 1, wait, fill 0, wait, fill 1.
            for (int i = 0, written = 0; !finished; i = (i + 1) % buffers.Length)
            {
                if (written < buffers.Length)
                    written++;
                else
                    doneBuffers.Wait();
                if (finished) break;
                // The header length stays Size, so all Size bytes are sent whatever fillProc wrote
                // into them.
                fillProc(buffers[i].Data, buffers[i].Size);
                lock (this)
                {
                    // Paired with the lock in Dispose: once finished is set, nothing is written to
                    // a device that is being reset.
                    if (finished) break;
                    WinMM.waveOutWrite(hWaveOut, buffers[i].Header, WaveBuffer.HeaderSize);
                }
            }
        }
        public void Dispose()
        {
            lock (this)
            {
                if (finished) return;
                finished = true;
                // Done under the lock, so the worker cannot send a buffer between setting the flag
                // and the reset.
                WinMM.waveOutReset(hWaveOut);
            }
            doneBuffers.Release();
            // If Dispose is called from inside fillProc, it runs on the worker thread itself and
            // must not join it.
            if (Thread.CurrentThread != thread)
            {
                thread.Join();
            }
            foreach (WaveBuffer buffer in buffers)
            {
                WinMM.waveOutUnprepareHeader(hWaveOut, buffer.Header, WaveBuffer.HeaderSize);
                buffer.Dispose();
            }
            WinMM.waveOutClose(hWaveOut);
        }
    }
}
