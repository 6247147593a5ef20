/*
 * Checks data types and helpers without any window. It covers the presence packet and its XML
 * parsing, a folder tree's file order after binary serialization, and the refusal to deserialize
 * types peers do not send. It also checks MD5 over a file prefix for resume, and the settings
 * file's round trip. Files go into fresh temporary folders, and the settings test puts the user's
 * own settings file back when it ends.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using FileSend;
using Xunit;

namespace FileSend.Tests
{
    public class ModelTests
    {
        private static string NewFolder()
        {
            // A new GUID-named folder under the temp path, so runs never share files.
            string dir = Path.Combine(Path.GetTempPath(), "fs-model-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            return dir;
        }

        // The UDP listener takes a packet as SelfIPInfo only when its root is SelfIPInfo; other XML
        // (the share-screen strings) is not taken for presence.
        [Fact]
        public void PresencePacketParsesOnlyAsSelfIPInfo()
        {
            SelfIPInfo info = new SelfIPInfo();
            info.UID = "0123456789ABCDEF";
            info.Type = SelfIPInfo.UDPType.Respond;
            info.TcpPort = 40001;
            info.IP = "10.1.2.3";
            object parsed;

            // The packet parses back as SelfIPInfo with all four fields unchanged.
            Assert.True(SharedFunction.XmlTryParse(info.ToByte(), typeof(SelfIPInfo), true, out parsed));
            SelfIPInfo back = (SelfIPInfo)parsed;
            Assert.Equal(new object[] { info.UID, info.Type, info.TcpPort, info.IP }, new object[] { back.UID, back.Type, back.TcpPort, back.IP });
            // The same bytes asked for as another type are refused, so the root must match the
            // type asked for.
            Assert.False(SharedFunction.XmlTryParse(info.ToByte(), typeof(string), true, out parsed));
            Assert.False(SharedFunction.XmlTryParse(SharedFunction.XmlToByte("ShareScreen|Ask"), typeof(SelfIPInfo), true, out parsed));
        }

        // Files go in the same order on both sides: a folder's own files, then each subfolder, by name.
        [Fact]
        public void FolderOrderIsOwnFilesThenSubfoldersAndSurvivesTheWire()
        {
            string root = Path.Combine(NewFolder(), "data");
            Directory.CreateDirectory(Path.Combine(root, "z"));
            Directory.CreateDirectory(Path.Combine(root, "m"));
            File.WriteAllText(Path.Combine(root, "b.txt"), "bb");
            File.WriteAllText(Path.Combine(root, "a.txt"), "a");
            File.WriteAllText(Path.Combine(root, "z", "c.txt"), "ccc");
            // Files are created b before a and z before m, so the order checked below comes from
            // names, not creation. The sizes are 1, 2, 3 and 4 bytes, which makes 10.
            File.WriteAllText(Path.Combine(root, "m", "d.txt"), "dddd");

            FolderNode node = new FolderNode(new DirectoryInfo(root), true);
            // Sent through ToBytes and ToObject as over the wire, so the order is checked on the
            // copy a receiver would hold.
            FolderNode sent = (FolderNode)SharedFunction.ToObject(SharedFunction.ToBytes(node));
            List<FileNode> order = new List<FileNode>();
            sent.getFileOrder(order);
            List<string> names = new List<string>();
            // Backslashes are turned to slashes so the paths compare the same on any platform.
            sent.TraversalFileNode(delegate(FileNode fn, string fileName) { names.Add(fileName.Replace('\\', '/')); }, "/save");
            List<string> folders = new List<string>();
            sent.TraversalFolderNode(delegate(FolderNode fn, string father) { folders.Add(father.Replace('\\', '/') + "/" + fn.Name); }, "/save");

            Assert.Equal(10, sent.getLength());
            // Own files a and b first, then subfolder m's d, then z's c, each level sorted by
            // name.
            Assert.Equal(new[] { "a.txt", "b.txt", "d.txt", "c.txt" }, order.ConvertAll(f => f.Name).ToArray());
            Assert.Equal("/save//data/m/d.txt", names[2]);
            // The root, then each subfolder by name, each joined to its parent path.
            Assert.Equal(new[] { "/save/data", "/save/data/m", "/save/data/z" }, folders.ToArray());
        }

        // What comes from a peer is read back only as a type FileSend sends: another (here a list) comes back as
        // nothing, whether over TCP or as an avatar string.
        [Fact]
        public void OnlyTheTypesPeersSendAreReadFromTheWire()
        {
            // An ArrayList stands for a type FileSend does not send.
            System.Collections.ArrayList other = new System.Collections.ArrayList { "a" };

            Assert.Null(SharedFunction.ToObject(SharedFunction.ToBytes(other)));
            Assert.Null(SharedFunction.FromBase64String(SharedFunction.ToBase64String(other)));
        }

        // Resume: the receiver's partial file and the sender's same-length prefix hash alike.
        [Fact]
        public void ResumeHashOfPrefixMatchesThePartialFile()
        {
            string dir = NewFolder();
            byte[] data = new byte[200000];
            // Seed 4 makes the same bytes on every run.
            new Random(4).NextBytes(data);
            string full = Path.Combine(dir, "full.bin");
            string part = Path.Combine(dir, "part.bin");
            File.WriteAllBytes(full, data);
            byte[] prefix = new byte[123457];
            Array.Copy(data, prefix, prefix.Length);
            File.WriteAllBytes(part, prefix);

            // GetFileMD5 with a length hashes that many leading bytes, which match the 123457-byte
            // partial file. One byte fewer gives another hash.
            Assert.Equal(SharedFunction.GetFileMD5(part), SharedFunction.GetFileMD5(full, 123457));
            Assert.NotEqual(SharedFunction.GetFileMD5(part), SharedFunction.GetFileMD5(full, 123456));
        }

        // Settings are one file read back as saved; entries missing from the file keep their defaults.
        [Fact]
        public void SettingsRoundTripAndMissingEntriesKeepDefaults()
        {
            string file = FileSendSetting.SettingFileName;
            // Keeps the user's settings file, if there is one, to put back in finally.
            byte[] kept = File.Exists(file) ? File.ReadAllBytes(file) : null;
            try
            {
                FileSendSetting s = new FileSendSetting();
                s.Name = "小驴";
                s.Groups.Add("同事");
                s.LastSaveFolder = "/tmp/收件";
                // Set twice with the same folder, yet the list read back holds it once.
                s.LastSaveFolder = "/tmp/收件";
                s.ShareScreenSetting = FileSendSetting.ShareScreenMode.JustFriend;
                s.SetBackColor(10, 20, 30);
                s.UserImage = new Bitmap(150, 150);
                Assert.True(s.SaveSetting());
                FileSendSetting r = FileSendSetting.ReadSetting();

                // A new settings object gets a 16-character UID, which is saved and read back
                // unchanged.
                Assert.Equal(16, r.UID.Length);
                Assert.Equal(new object[] { s.UID, "小驴", "同事", FileSendSetting.ShareScreenMode.JustFriend, s.GetBackColor(), new Size(150, 150) },
                             new object[] { r.UID, r.Name, r.Groups[0], r.ShareScreenSetting, r.GetBackColor(), r.UserImage.Size });
                Assert.Equal(new[] { "/tmp/收件" }, r.LastSaveFolderList.ToArray());

                // A file holding only Name, as an older file might.
                File.WriteAllText(file, "<?xml version=\"1.0\"?><FileSendSetting><Name>旧</Name></FileSendSetting>");
                r = FileSendSetting.ReadSetting();
                Assert.Equal("旧", r.Name);
                // Width is absent from that file, so it keeps the value a new settings object has.
                Assert.Equal(new FileSendSetting().Width, r.Width);
            }
            finally
            {
                // Puts back the kept file, or deletes the one this test made.
                if (kept != null) File.WriteAllBytes(file, kept); else File.Delete(file);
            }
        }
    }
}
