/*
 * Captures a file's size, names, attributes and timestamps in a serializable record, along with
 * its name and folder expressed relative to a chosen root folder.
 */
using System;
using System.IO;


namespace FileSendUpdate
{
    [Serializable]
    public class FileNode
    {
        public FileNode() { }
        public FileNode(FileInfo fi,DirectoryInfo rootFolder)
        {
            FullName = fi.FullName;
            Name = fi.Name;
            Length = fi.Length;
            DirectoryName = fi.DirectoryName;
            if (rootFolder == null)
            {
                // With no root folder, the first two characters (such as a drive prefix) are
                // dropped, e.g. "C:\dir\a.txt" gives "\dir\a.txt".
                RelativeName = FullName.Substring(2);
                RelativePath = DirectoryName.Substring(2);

            }
            else
            {
                // A root with no parent is a filesystem root, so it is handled the same way as the
                // null case.
                if (rootFolder.Parent == null)
                {
                    RelativeName = FullName.Substring(2);
                    RelativePath = DirectoryName.Substring(2);
                }
                else
                {
                    // Every occurrence of the root path is removed, e.g. root "C:\data" and file
                    // "C:\data\sub\a.txt" give "\sub\a.txt".
                    RelativeName = FullName.Replace(rootFolder.FullName, "");
                    RelativePath = DirectoryName.Replace(rootFolder.FullName, "");
                }
            }
            Extension = fi.Extension;

            Attributes = fi.Attributes;
            CreationTime = fi.CreationTime;
            LastAccessTime = fi.LastAccessTime;
            LastWriteTime = fi.LastWriteTime;
        }
        public string FullName;
        public string Name;
        public string DirectoryName;
        public long Length;
        public string RelativeName;
        public string RelativePath;
        public string Extension;
        public FileAttributes Attributes;
        public DateTime CreationTime;
        public DateTime LastAccessTime;
        public DateTime LastWriteTime;
        /// <summary>
        /// Neither constructor sets this, so it starts at zero.
        /// </summary>
        public long StartPosition;//文件读取开始的位置
        public string MD5;//只在服务端才有
        internal Stream MyFileStream;
    }
}
