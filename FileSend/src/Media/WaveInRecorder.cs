/*
 * Records audio through waveIn by cycling a fixed set of buffers between the driver and a worker
 * thread. The driver callback only counts filled buffers on a semaphore. The worker takes the
 * buffers in queue order, hands each one's data and recorded size to the caller's delegate, and
 * queues the buffer again. Dispose resets the device, wakes and joins the worker, then unprepares
 * and frees the buffers and closes the device.
 */
using System;
using System.Threading;

namespace FileSend.Media
{
    /// <summary>
    /// 录到一块数据时调用，data 里是 size 字节
    /// </summary>
    public delegate void BufferDoneEventHandler(IntPtr data, int size);

    /// <summary>
    /// 录音(waveIn)：在自己的线程上把录满的缓冲交给 doneProc，再还给声卡
    /// </summary>
    public class WaveInRecorder : IDisposable
    {
        private IntPtr hWaveIn;
        private WaveBuffer[] buffers;
        private BufferDoneEventHandler doneProc;
        /// <summary>
        /// Held in a field so that the delegate outlives the native handle that calls it.
        /// </summary>
        private WaveCallback callback;
        /// <summary>
        /// Counts buffers that the driver has filled and the worker has not yet handed on.
        /// </summary>
        private SemaphoreSlim doneBuffers = new SemaphoreSlim(0);
        private Thread thread;
        /// <summary>
        /// Read by the worker without the lock, so it is volatile. It is set once, under the lock,
        /// in Dispose.
        /// </summary>
        private volatile bool finished;

        public WaveInRecorder(int device, WaveFormat format, int bufferSize, int bufferCount, BufferDoneEventHandler doneProc)
        {
            this.doneProc = doneProc;
            callback = new WaveCallback(WaveInProc);
            WaveBuffer.Check(WinMM.waveInOpen(out hWaveIn, device, format, callback, IntPtr.Zero, WaveBuffer.CALLBACK_FUNCTION), "waveInOpen");
            buffers = new WaveBuffer[bufferCount];
            for (int i = 0; i < bufferCount; i++)
            {
                buffers[i] = new WaveBuffer(bufferSize);
                // Every buffer is prepared and queued before waveInStart, so the driver has
                // somewhere to write from the first sample.
                WinMM.waveInPrepareHeader(hWaveIn, buffers[i].Header, WaveBuffer.HeaderSize);
                WinMM.waveInAddBuffer(hWaveIn, buffers[i].Header, WaveBuffer.HeaderSize);
            }
            thread = new Thread(new ThreadStart(ThreadProc));
            thread.IsBackground = true;
            thread.Start();
            WaveBuffer.Check(WinMM.waveInStart(hWaveIn), "waveInStart");
        }
        /// <summary>
        /// Called by the driver. It only releases the semaphore and leaves all other work to
        /// ThreadProc.
        /// </summary>
        private void WaveInProc(IntPtr hdrvr, int uMsg, IntPtr dwUser, IntPtr wavhdr, IntPtr dwParam2)
        {
            if (uMsg == WaveBuffer.WIM_DATA)
            {
                doneBuffers.Release();
            }
        }
        private void ThreadProc()
        {
            // Buffers come back in the order they were queued, so the n-th signal belongs to
            // buffers[n % length]. For example, with 3 buffers the worker visits 0, 1, 2, 0, and
            // so on.
            for (int i = 0; !finished; i = (i + 1) % buffers.Length)
            {
                doneBuffers.Wait();
                // Dispose releases the semaphore after setting finished, which wakes a waiting
                // worker so it can leave here.
                if (finished) break;
                doneProc(buffers[i].Data, buffers[i].BytesRecorded);
                // Paired with the lock in Dispose: once finished is set, no buffer is queued again
                // on a device that is being reset.
                lock (this)
                {
                    if (finished) break;
                    WinMM.waveInAddBuffer(hWaveIn, buffers[i].Header, WaveBuffer.HeaderSize);
                }
            }
        }
        public void Dispose()
        {
            lock (this)
            {
                if (finished) return;
                finished = true;
                WinMM.waveInReset(hWaveIn);
            }
            doneBuffers.Release();
            // If Dispose is called from inside doneProc, it runs on the worker thread itself and
            // must not join it.
            if (Thread.CurrentThread != thread)
            {
                thread.Join();
            }
            foreach (WaveBuffer buffer in buffers)
            {
                // Runs only after the worker has stopped, so no buffer is handed on or queued
                // again while it is unprepared and freed.
                WinMM.waveInUnprepareHeader(hWaveIn, buffer.Header, WaveBuffer.HeaderSize);
                buffer.Dispose();
            }
            WinMM.waveInClose(hWaveIn);
        }
    }
}
