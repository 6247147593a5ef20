using System;
using System.Collections.Generic;
using System.IO;

namespace FileSend
{
    /// <summary>
    /// 文件夹节点
    /// </summary>
    [Serializable]
    public class FolderNode
    {
        public delegate void TraversalFileNodeDelegate(FileNode tmpFileNode, string newFileName);
        public delegate void TraversalFolderNodeDelegate(FolderNode tmpFolderNode, string fatherFolderName);

        public string Name;
        public string FullName;
        public FileAttributes Attributes;
        public DateTime CreationTime;
        public DateTime LastAccessTime;
        public DateTime LastWriteTime;
        public List<FolderNode> subFolders = new List<FolderNode>();
        public List<FileNode> files = new List<FileNode>();

        public FolderNode(DirectoryInfo di, bool IsRoot)
        {
            FullName = di.FullName;
            Name = di.Name;
            Attributes = di.Attributes;
            CreationTime = di.CreationTime;
            LastAccessTime = di.LastAccessTime;
            LastWriteTime = di.LastWriteTime;
            if (IsRoot)
            {
                AddNodes(this, di, di.Parent);
            }
        }

        /// <summary>
        /// 递归添加节点(按名称排序，每次顺序相同)
        /// </summary>
        private static void AddNodes(FolderNode cFolderNode, DirectoryInfo FolderInfo, DirectoryInfo rootParent)
        {
            try
            {
                DirectoryInfo[] currentFolders = FolderInfo.GetDirectories();
                FileInfo[] currentFiles = FolderInfo.GetFiles();
                Array.Sort(currentFolders, delegate(DirectoryInfo a, DirectoryInfo b) { return string.CompareOrdinal(a.Name, b.Name); });
                Array.Sort(currentFiles, delegate(FileInfo a, FileInfo b) { return string.CompareOrdinal(a.Name, b.Name); });

                foreach (FileInfo fi in currentFiles)
                {
                    try
                    {
                        fi.OpenRead().Close();
                        cFolderNode.files.Add(new FileNode(fi, rootParent));
                    }
                    catch (Exception)
                    {
                    }
                }
                foreach (DirectoryInfo sub in currentFolders)
                {
                    FolderNode fnObj = new FolderNode(sub, false);
                    cFolderNode.subFolders.Add(fnObj);
                    AddNodes(fnObj, sub, rootParent);
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// 获取文件夹下的总文件大小
        /// </summary>
        public long getLength()
        {
            long rtn = 0;
            foreach (FolderNode sub in subFolders)
            {
                rtn += sub.getLength();
            }
            foreach (FileNode fn in files)
            {
                rtn += fn.Length;
            }
            return rtn;
        }

        /// <summary>
        /// 获取文件序列：先本文件夹的文件，再依次是各子文件夹
        /// </summary>
        public void getFileOrder(List<FileNode> rtnOrder)
        {
            rtnOrder.AddRange(files);
            foreach (FolderNode sub in subFolders)
            {
                sub.getFileOrder(rtnOrder);
            }
        }

        /// <summary>
        /// 按文件序列遍历所有文件，文件名为 basePath + "\" + 相对路径
        /// </summary>
        public void TraversalFileNode(TraversalFileNodeDelegate method, string basePath)
        {
            List<FileNode> fileOrder = new List<FileNode>();
            getFileOrder(fileOrder);
            foreach (FileNode fn in fileOrder)
            {
                method(fn, basePath + "\\" + fn.RelativeName);
            }
        }

        /// <summary>
        /// 遍历本文件夹及所有子文件夹，先父后子
        /// </summary>
        public void TraversalFolderNode(TraversalFolderNodeDelegate method, string fatherFolderName)
        {
            method(this, fatherFolderName);
            foreach (FolderNode sub in subFolders)
            {
                sub.TraversalFolderNode(method, fatherFolderName + "\\" + Name);
            }
        }
    }
}
