/*
 * Exercises screen sharing in three ways. The first checks how ShareScreenThread.RebuildGroup
 * splits viewers into relay groups. The second is an end-to-end run in which the program shares
 * its screen with itself over loopback TCP. The third checks the viewer window's Escape handling.
 * The end-to-end run needs a window handle and a started TCP listener before
 * ShareScreenThread.InitThread, then AddUser and Start, in that order. It then pumps the message
 * loop until the viewer's picture box receives a frame.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using FileSend.Threads;
using Xunit;

namespace FileSend.Tests
{
    public class ShareScreenTests
    {
        [Fact]
        public void RebuildGroupSplitsViewersIntoRelayGroups()
        {
            List<IPEndPoint> eps = new List<IPEndPoint>();
            for (int i = 1; i <= 7; i++)
            {
                eps.Add(new IPEndPoint(IPAddress.Parse("10.0.0." + i), 5000));
            }
            Hashtable groups = new Hashtable();
            // The table is filled in place: keys are the viewers served directly, and values are
            // the lists each one relays to.
            ShareScreenThread.RebuildGroup(groups, eps, 3);

            // the first three get it straight away and pass it on to the rest of their group
            Assert.Equal(3, groups.Count);
            // With 3 heads, viewer i from index 3 on goes to head i mod 3. Indexes 3 and 6 go to
            // head 0, 4 goes to head 1, and 5 goes to head 2, in that order.
            Assert.Equal(new[] { eps[3], eps[6] }, (List<IPEndPoint>)groups[eps[0]]);
            Assert.Equal(new[] { eps[4] }, (List<IPEndPoint>)groups[eps[1]]);
            Assert.Equal(new[] { eps[5] }, (List<IPEndPoint>)groups[eps[2]]);
        }

        [Fact]
        public void SharedScreenReachesViewerOverTcp()
        {
            MainForm main = new MainForm();
            main.MainSetting = new FileSendSetting();
            main.MainSetting.ShareScreenSetting = FileSendSetting.ShareScreenMode.AllUser;
            // Reading Handle forces the form's window handle to be created before the listener and
            // share thread start using the form.
            IntPtr handle = main.Handle;
            // StartTcpListen is non-public and is called through reflection. After it, TCPListener
            // holds the bound endpoint read just below.
            typeof(MainForm).GetMethod("StartTcpListen", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(main, null);

            // the viewer is this same program on loopback, listed as online under the sharer's UID
            UserNode viewer = new UserNode(main);
            viewer.UID = main.MainSetting.UID;
            viewer.IP = IPAddress.Parse("127.0.0.1");
            // The viewer's port is the one this process just bound, so frames sent to the viewer
            // come back into this same form.
            viewer.TcpPort = ((IPEndPoint)main.TCPListener.LocalEndpoint).Port;
            viewer.ItemInListView = new ListViewItem("自己");
            main.htOnlineUsersList.Add(viewer.UID, viewer);
            // The viewer window is opened before sharing starts because the frame is later looked
            // for in its pbScreen control.
            viewer.ShowShareScreenForm(main);

            ShareScreenThread.InitThread(main);
            ShareScreenThread.AddUser(viewer);
            // The same viewer is added twice; the count of 1 below shows a repeated AddUser does
            // not open a second connection.
            ShareScreenThread.AddUser(viewer);
            ShareScreenThread.Start();
            Assert.Equal(1, ShareScreenThread.GetConnectCount());

            // Find searches all nested controls; indexing [0] throws if no control named pbScreen
            // exists.
            PictureBox pbScreen = (PictureBox)viewer.UserShareScreenForm.Controls.Find("pbScreen", true)[0];
            DateTime end = DateTime.Now.AddSeconds(10);
            // Up to 10 seconds of Application.DoEvents, so window messages for this UI thread keep
            // being processed while waiting for the first frame.
            while (pbScreen.Image == null && DateTime.Now < end)
            {
                Application.DoEvents();
            }
            Assert.NotNull(pbScreen.Image);
            // A frame the size of the primary screen's full bounds shows the whole screen was
            // captured, not a part of it.
            Assert.Equal(Screen.PrimaryScreen.Bounds.Size, pbScreen.Image.Size);

            ShareScreenThread.RemoveUser(viewer);
            // Removing the only viewer brings the connection count back to 0.
            Assert.Equal(0, ShareScreenThread.GetConnectCount());
            main.MainSetting.ShareScreenSetting = FileSendSetting.ShareScreenMode.None;
            viewer.UserShareScreenForm.Dispose();
        }

        // Escape in the viewer's window when it is not in full screen leaves it as it is
        [Fact]
        public void EscapeOutsideFullScreenKeepsTheView()
        {
            MainForm main = new MainForm();
            UserNode sharer = new UserNode(main);
            sharer.ItemInListView = new ListViewItem("共享者");
            ShareScreenForm view = new ShareScreenForm(main, sharer);
            view.Show();
            // The panel and form bounds are recorded before the key press so any resize or move
            // can be detected.
            Control pnlScreen = view.Controls.Find("pnlScreen", true)[0];
            Rectangle form = view.Bounds;
            Rectangle panel = pnlScreen.Bounds;

            // The private KeyDown handler is invoked directly with an Escape key, so no real
            // keyboard input or focus is needed.
            typeof(ShareScreenForm).GetMethod("ShareScreenForm_KeyDown", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(view, new object[] { view, new KeyEventArgs(Keys.Escape) });
            Assert.Equal(form, view.Bounds);
            Assert.Equal(panel, pnlScreen.Bounds);
            view.Dispose();
        }
    }
}
