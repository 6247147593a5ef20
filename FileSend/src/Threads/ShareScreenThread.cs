/*
 * Streams the primary screen to connected viewers. Start launches one background loop that runs
 * while the sharing mode in faForm's settings is not None. On each pass it copies the registered
 * users' endpoints, captures a frame and sends it by TCP to at most three group leaders, each
 * carrying the peers it should forward to. AddUser and RemoveUser change the shared user list
 * under a lock on that list, which also guards thread creation. InitThread must run before Start,
 * since the loop reads faForm on every pass.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Net;
using System.Threading;
using System.Windows.Forms;

namespace FileSend.Threads
{
    /// <summary>
    /// 屏幕共享：定时截取本机屏幕，通过分组转发（每个分组的第一个接收者再转发给组内其余的人）发送给观看者
    /// </summary>
    public static class ShareScreenThread
    {
        /// <summary>
        /// 一帧屏幕数据
        /// </summary>
        [Serializable]
        public class ScreenNode
        {
            public string SourceUID;
            public List<IPEndPoint> remoteEPGroup;
            public int SendXNode;
            public Bitmap screenImage;
        }

        private const int MaxSendXNode = 3;//每一级最多直接发送的分支数

        private static MainForm faForm;
        private static Thread shareThread;
        private static List<UserNode> ConnectUsers = new List<UserNode>();
        private static int _SendImageSeconds = 100;

        /// <summary>
        /// 两帧之间的间隔（毫秒）
        /// </summary>
        public static int SendImageSeconds
        {
            get { return _SendImageSeconds; }
            set { _SendImageSeconds = value; }
        }

        public static void InitThread(MainForm fatherForm)
        {
            faForm = fatherForm;
        }

        public static void Start()
        {
            // Locking here stops two concurrent Start calls from both seeing no live thread and
            // starting two loops.
            lock (ConnectUsers)
            {
                if (shareThread != null && shareThread.IsAlive)
                {
                    return;
                }
                shareThread = new Thread(new ThreadStart(ShareScreen));
                shareThread.IsBackground = true;
                shareThread.Start();
            }
        }

        public static void AddUser(UserNode tmpUN)
        {
            lock (ConnectUsers)
            {
                // UserNode does not override Equals, so this keeps the same instance from being
                // added twice; it is matched by reference.
                if (!ConnectUsers.Contains(tmpUN))
                {
                    ConnectUsers.Add(tmpUN);
                }
            }
        }

        public static void RemoveUser(UserNode tmpUN)
        {
            lock (ConnectUsers)
            {
                ConnectUsers.Remove(tmpUN);
            }
        }

        public static int GetConnectCount()
        {
            lock (ConnectUsers)
            {
                return ConnectUsers.Count;
            }
        }

        public static int GetSendXNode()
        {
            // For example, 5 users give 3 direct branches and 2 users give 2.
            return Math.Min(GetConnectCount(), MaxSendXNode);
        }

        /// <summary>
        /// 把接收者分成最多sendXNode组，每组的第一个作为键，组内其余的作为值（由它转发）
        /// </summary>
        public static void RebuildGroup(Hashtable target, List<IPEndPoint> endpoints, int sendXNode)
        {
            // Order matters: the first sendXNode endpoints create the keys before any later
            // endpoint is appended to the list of endpoints[i % sendXNode]. With seven endpoints
            // A–G and sendXNode 3, A gets [D, G], B gets [E] and C gets [F]. A sendXNode of 0 with
            // any endpoint makes the modulo throw.
            for (int i = 0; i < endpoints.Count; i++)
            {
                if (i < sendXNode)
                {
                    target[endpoints[i]] = new List<IPEndPoint>();
                }
                else
                {
                    ((List<IPEndPoint>)target[endpoints[i % sendXNode]]).Add(endpoints[i]);
                }
            }
        }

        /// <summary>
        /// 截取整个屏幕(32位,Mono下24位图在界面上画不出来;序列化时以PNG传送)
        /// </summary>
        private static Bitmap CaptureScreen()
        {
            Rectangle bounds = Screen.PrimaryScreen.Bounds;
            // The two-argument Bitmap constructor makes a 32bpp ARGB image the size of the primary
            // screen only.
            Bitmap bmp = new Bitmap(bounds.Width, bounds.Height);
            using (Graphics g = Graphics.FromImage(bmp))
            {
                g.CopyFromScreen(bounds.Location, Point.Empty, bounds.Size);
            }
            return bmp;
        }

        private static void ShareScreen()
        {
            int lastCount = -1;
            while (faForm.MainSetting.ShareScreenSetting != FileSendSetting.ShareScreenMode.None)
            {
                try
                {
                    List<IPEndPoint> endpoints = new List<IPEndPoint>();
                    int userCount;
                    // Endpoints are copied under the lock so the slow capture and TCP sends run
                    // without blocking AddUser or RemoveUser; users with no IP are skipped but
                    // still counted in userCount.
                    lock (ConnectUsers)
                    {
                        userCount = ConnectUsers.Count;
                        foreach (UserNode tmpUN in ConnectUsers)
                        {
                            if (tmpUN.IP != null)
                            {
                                endpoints.Add(new IPEndPoint(tmpUN.IP, tmpUN.TcpPort));
                            }
                        }
                    }
                    if (endpoints.Count > 0)
                    {
                        Bitmap screenImage = CaptureScreen();
                        Hashtable htGroup = new Hashtable();
                        RebuildGroup(htGroup, endpoints, MaxSendXNode);
                        foreach (IPEndPoint ep in htGroup.Keys)
                        {
                            ScreenNode sNode = new ScreenNode();
                            sNode.SourceUID = faForm.MainSetting.UID;
                            sNode.remoteEPGroup = (List<IPEndPoint>)htGroup[ep];
                            sNode.SendXNode = MaxSendXNode;
                            // Every leader's node shares this one bitmap, which is disposed only
                            // after all sends return.
                            sNode.screenImage = screenImage;
                            SharedFunction.TcpSendObject(sNode, ep);
                        }
                        screenImage.Dispose();
                    }
                    // lastCount changes only after a push, so while the management form is closed
                    // the new count is pushed once the form exists again.
                    if (lastCount != userCount && SharedFunction.IsFormExist(faForm.frmMangeShareScreen))
                    {
                        faForm.frmMangeShareScreen.PushConnectInfo(userCount, Math.Min(userCount, MaxSendXNode));
                        lastCount = userCount;
                    }
                }
                catch (Exception)
                {
                }
                // A SendImageSeconds of 0 still sleeps 10 ms; failures in a pass are swallowed
                // above so the loop keeps running.
                Thread.Sleep(Math.Max(_SendImageSeconds, 10));
            }
        }
    }
}
