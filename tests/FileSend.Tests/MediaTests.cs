/*
 * Checks the media path in two tests. One places a video and then an audio call with the program
 * itself as the peer on loopback. It checks that the contact picture keeps changing and that sound
 * reaches the played-sound file, and that hanging up or closing the window stops the sound. The
 * other feeds FifoStream from a writer thread while the test thread reads it in pieces of another
 * size.
 */
using System;
using System.Drawing;
using System.IO;
using System.Net;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using FileSend.Media;
using Xunit;

namespace FileSend.Tests
{
    public class MediaTests
    {
        private static void Click(ChatForm chat, string handler)
        {
            // Invokes a private handler with a null sender and empty arguments, as a click would.
            typeof(ChatForm).GetMethod(handler, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(chat, new object[] { null, EventArgs.Empty });
        }
        private static Bitmap Grab(Control control)
        {
            // CopyFromScreen reads what is on screen, so the control must be shown and not covered
            // for the shot to show its picture.
            Bitmap shot = new Bitmap(control.Width, control.Height);
            using (Graphics g = Graphics.FromImage(shot))
            {
                g.CopyFromScreen(control.PointToScreen(Point.Empty), Point.Empty, shot.Size);
            }
            return shot;
        }
        private static void Pump(int ms)
        {
            // Runs the message loop for ms milliseconds, so work posted to this UI thread from
            // network threads gets done while the test waits.
            for (DateTime end = DateTime.Now.AddMilliseconds(ms); DateTime.Now < end; Thread.Sleep(10))
            {
                Application.DoEvents();
            }
        }

        // The peer accepts video, frames and sound travel over TCP and are shown and played; hanging up ends both,
        // and so does closing the chat window
        [Fact]
        public void VideoAndAudioChatReachThePeerUntilHangUp()
        {
            MainForm main = new MainForm();
            main.MainSetting = new FileSendSetting();
            // Reading Handle creates the window handle without showing the form.
            IntPtr handle = main.Handle;
            typeof(MainForm).GetMethod("StartTcpListen", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(main, null);
            // the peer is this same program on loopback, listed as online under its own UID
            UserNode peer = new UserNode(main);
            peer.UID = main.MainSetting.UID;
            peer.IP = IPAddress.Loopback;
            // The peer's TCP port is the one the form just started listening on, so the call comes
            // back to this same program.
            peer.TcpPort = ((IPEndPoint)main.TCPListener.LocalEndpoint).Port;
            peer.ItemInListView = new ListViewItem("自己");
            // A blank 150×150 avatar stands in for the picture a listed contact carries.
            peer.UserImage = new Bitmap(150, 150);
            main.htOnlineUsersList.Add(peer.UID, peer);
            peer.ShowChatForm(main);
            ChatForm chat = peer.UserChatForm;
            Control pbUserIcon = chat.Controls.Find("pbUserIcon", true)[0];
            // The test reads played sound from this file in the Personal folder, and measures its
            // length to tell whether playback goes on.
            string played = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), "FileSend-waveout.raw");

            Click(chat, "btnVideo_Click");
            chat.PushVideo(true); // the peer's Video|Connect: it accepted
            Pump(1500);
            Bitmap first = Grab(pbUserIcon);
            Pump(500);
            Bitmap second = Grab(pbUserIcon);
            // Two shots 500 ms apart differ at this pixel, so new frames keep arriving.
            Assert.NotEqual(first.GetPixel(100, 60), second.GetPixel(100, 60));

            Click(chat, "btnAudio_Click");
            Pump(1500);
            byte[] sound = File.ReadAllBytes(played);
            // At least one non-zero byte, so real sound was played, not silence.
            Assert.Contains(sound, b => b != 0);

            Click(chat, "btnMediaRefuse_Click");
            long length = new FileInfo(played).Length;
            Pump(500);
            // The length is unchanged 500 ms after hanging up, so playback stopped; the video
            // button is usable again.
            Assert.Equal(length, new FileInfo(played).Length);
            Assert.True(((ToolStrip)chat.Controls.Find("tsMain", true)[0]).Items["btnVideo"].Enabled);

            // closing the chat window during an audio call ends it
            Click(chat, "btnAudio_Click");
            // As with video, the peer's reply that it accepted the call.
            chat.PushAudio(true);
            Pump(1000);
            // The file has grown since the hang-up, so this second call plays sound again.
            Assert.NotEqual(length, new FileInfo(played).Length);
            chat.Close();
            length = new FileInfo(played).Length;
            Pump(500);
            // No growth after Close, so closing the window ended the call.
            Assert.Equal(length, new FileInfo(played).Length);
            File.Delete(played);
        }

        // the network thread writes sound blocks while the player thread reads other-sized pieces
        [Fact]
        public void FifoStreamKeepsOrderAcrossThreads()
        {
            FifoStream fifo = new FifoStream();
            const int total = 300000;
            Thread writer = new Thread(delegate()
            {
                // Block sizes change each round: 1, 998, 1995, 2992, 3989, 4986, 5983, then 5983 %
                // 5000 + 997 = 1980. So writes never line up with the 4096-byte reads.
                for (int sent = 0, size = 1; sent < total; sent += size, size = size % 5000 + 997)
                {
                    // The last block is cut to what is left, so exactly total bytes are written.
                    size = Math.Min(size, total - sent);
                    byte[] block = new byte[size];
                    // Each byte holds its position mod 251, a period that does not line up with
                    // the block or read sizes, so a byte that comes out of order shows a wrong
                    // value.
                    for (int i = 0; i < size; i++) block[i] = (byte)((sent + i) % 251);
                    fifo.Write(block, 0, size);
                }
            });
            writer.Start();
            byte[] piece = new byte[4096];
            int got = 0;
            // Bounds the loop at 20 seconds; a short total is then caught by the count check
            // below.
            DateTime until = DateTime.Now.AddSeconds(20);
            while (got < total && DateTime.Now < until)
            {
                int n = fifo.Read(piece, 0, piece.Length);
                for (int i = 0; i < n; i++) Assert.Equal((byte)((got + i) % 251), piece[i]);
                got += n;
            }
            writer.Join();
            Assert.Equal(total, got);
            // All written bytes were read, so nothing is left.
            Assert.Equal(0, fifo.Length);
            fifo.Write(piece, 0, 100);
            fifo.Flush();
            // Flush after a write of 100 bytes leaves the stream empty.
            Assert.Equal(0, fifo.Length);
        }
    }
}
