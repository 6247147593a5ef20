/*
 * Hashes one byte range of a seekable stream with MD5, reading 64 KB chunks from offset until
 * length bytes are consumed or the stream ends. A stream shorter than the range yields the hash of
 * only the bytes that are present.
 */
using System;
using System.IO;
using System.Security.Cryptography;

namespace FileSend.Security
{
    /// <summary>
    /// 计算流中指定区域的MD5值(断点续传时比较双方已有的部分)
    /// </summary>
    public class MyMD5
    {
        public byte[] ComputeHash(Stream inputStream, long offset, long length)
        {
            using (MD5 md5 = MD5.Create())
            {
                byte[] buffer = new byte[64 * 1024];
                inputStream.Position = offset;
                while (length > 0)
                {
                    int len = inputStream.Read(buffer, 0, (int)Math.Min(buffer.Length, length));
                    if (len <= 0)
                    {
                        break;
                    }
                    md5.TransformBlock(buffer, 0, len, null, 0);
                    length -= len;
                }
                md5.TransformFinalBlock(buffer, 0, 0);
                return md5.Hash;
            }
        }
    }
}
