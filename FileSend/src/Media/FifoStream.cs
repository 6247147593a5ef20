/*
 * Buffers bytes between a writer thread and a reader thread as a queue of copied blocks. Every
 * access to the queue, the head offset and the length takes one lock on the queue. Write copies
 * the caller's range into a new block. Read drains blocks from the front, across block boundaries.
 * Flush discards everything unread. Seek, SetLength and Position are not supported.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace FileSend.Media
{
    /// <summary>
    /// 先进先出的字节流：网络线程写入，放音线程读出；Flush 清空
    /// </summary>
    public class FifoStream : Stream
    {
        /// <summary>
        /// Each entry is a private copy of one Write call. Only the head entry can be partly
        /// consumed.
        /// </summary>
        private Queue<byte[]> blocks = new Queue<byte[]>();
        /// <summary>
        /// Bytes of the head block already read. It returns to 0 whenever the head is dequeued or
        /// the queue is cleared.
        /// </summary>
        private int headOffset;
        /// <summary>
        /// Number of unread bytes: the sum of the block sizes minus headOffset.
        /// </summary>
        private long length;

        public override bool CanRead { get { return true; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return true; } }
        public override long Length
        {
            get { lock (blocks) return length; }
        }
        public override long Position
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }
        public override int Read(byte[] buffer, int offset, int count)
        {
            lock (blocks)
            {
                int read = 0;
                // Read never waits. With an empty queue it returns 0 at once; otherwise it returns
                // up to count bytes. For example, blocks of 3 and 5 bytes with count 4 copy 3
                // bytes and then 1, leaving headOffset 1 and length 4.
                while (read < count && blocks.Count > 0)
                {
                    byte[] head = blocks.Peek();
                    int n = Math.Min(count - read, head.Length - headOffset);
                    Buffer.BlockCopy(head, headOffset, buffer, offset + read, n);
                    read += n;
                    headOffset += n;
                    if (headOffset == head.Length)
                    {
                        blocks.Dequeue();
                        headOffset = 0;
                    }
                }
                length -= read;
                return read;
            }
        }
        public override void Write(byte[] buffer, int offset, int count)
        {
            // The copy is made before the lock is taken, so a large write does not hold up the
            // reader.
            byte[] block = new byte[count];
            Buffer.BlockCopy(buffer, offset, block, 0, count);
            lock (blocks)
            {
                blocks.Enqueue(block);
                length += count;
            }
        }
        public override void Flush()
        {
            lock (blocks)
            {
                blocks.Clear();
                headOffset = 0;
                length = 0;
            }
        }
        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }
        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }
    }
}
