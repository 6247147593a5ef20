/*
 * Captures one file's metadata from a FileInfo into public fields, and works out its name and
 * folder relative to a root folder. The class is serializable and has a parameterless constructor.
 * Neither constructor sets StartPosition, MD5 or the stream.
 */
using System;
using System.IO;

namespace FileSend
{
    [Serializable]
    public class FileNode
    {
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
        public long StartPosition;
        public string MD5;
        internal Stream MyFileStream;

        public FileNode()
        {
        }

        public FileNode(FileInfo fi, DirectoryInfo rootFolder)
        {
            this.FullName = fi.FullName;
            this.Name = fi.Name;
            this.Length = fi.Length;
            this.DirectoryName = fi.DirectoryName;
            // If there is no root, or the root has no parent (as a drive root has none), the first
            // two characters are dropped. For example, "C:\data\a.txt" becomes "\data\a.txt".
            if (rootFolder == null)
            {
                this.RelativeName = this.FullName.Substring(2);
                this.RelativePath = this.DirectoryName.Substring(2);
            }
            else if (rootFolder.Parent == null)
            {
                this.RelativeName = this.FullName.Substring(2);
                this.RelativePath = this.DirectoryName.Substring(2);
            }
            else
            {
                // Each occurrence of the root's path is removed, so with root "C:\data",
                // "C:\data\sub\a.txt" becomes "\sub\a.txt".
                this.RelativeName = this.FullName.Replace(rootFolder.FullName, "");
                this.RelativePath = this.DirectoryName.Replace(rootFolder.FullName, "");
            }
            this.Extension = fi.Extension;
            this.Attributes = fi.Attributes;
            this.CreationTime = fi.CreationTime;
            this.LastAccessTime = fi.LastAccessTime;
            this.LastWriteTime = fi.LastWriteTime;
        }
    }
}
