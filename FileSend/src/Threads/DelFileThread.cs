/*
 * Deletes one file on a background thread, looping until the file no longer exists; each failed
 * attempt, such as on a locked file, waits 500 ms before the next try. Construct it with the path,
 * then call Start.
 */
using System;
using System.IO;
using System.Threading;

namespace FileSend.Threads
{
    /// <summary>
    /// 在后台删除指定文件(如升级程序退出时留下的文件)，文件仍被占用时重试
    /// </summary>
    public class DelFileThread
    {
        private string fileName;

        public DelFileThread(string fileName)
        {
            this.fileName = fileName;
        }

        public void Start()
        {
            Thread t = new Thread(new ThreadStart(Run));
            t.IsBackground = true;
            t.Name = "删除文件线程";
            t.Start();
        }

        private void Run()
        {
            while (File.Exists(fileName))
            {
                try
                {
                    // Clearing the attributes first lets a read-only file be deleted too.
                    File.SetAttributes(fileName, FileAttributes.Normal);
                    File.Delete(fileName);
                }
                catch (Exception)
                {
                    Thread.Sleep(500);
                }
            }
        }
    }
}
