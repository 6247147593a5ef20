/*
 * Three xunit tests that drive the program's WinForms windows in this process and need a real
 * display. Pump runs the message loop between steps so that timers, paints and posted events take
 * effect. Private fields and methods are reached through reflection. Screen coordinates matter:
 * Cursor.Position moves the real pointer, and the palette test uses the external xdotool tool to
 * click.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using FileSend.MyControls;
using Xunit;

namespace FileSend.Tests
{
    public class ControlsTests
    {
        /// <summary>
        /// Calls Application.DoEvents, sleeping 10 ms between passes, until ms milliseconds have
        /// gone; the time is checked before each pass, so ms of 0 pumps nothing.
        /// </summary>
        private static void Pump(int ms)
        {
            Stopwatch sw = Stopwatch.StartNew();
            while (sw.ElapsedMilliseconds < ms)
            {
                Application.DoEvents();
                Thread.Sleep(10);
            }
        }

        // The palette opened by 更改外观 stays open while it is used, its swatch recolours every open
        // window at once, and a click on another window of the program closes it
        [Fact]
        public void PaletteStaysOpenRecoloursEveryOpenWindowAndClosesOnAClickElsewhere()
        {
            MainForm main = new MainForm();
            // The main window gets a fresh default setting before its toolbar button is clicked.
            main.MainSetting = new FileSendSetting();
            MyForm chat = new MyForm();
            MyForm history = new MyForm();
            chat.StartPosition = FormStartPosition.Manual;
            chat.Bounds = new Rectangle(700, 500, 300, 200);
            chat.Show();
            history.Show();
            ((ToolStripButton)typeof(MainForm).GetField("btnFormColor", BindingFlags.NonPublic | BindingFlags.Instance)
                .GetValue(main)).PerformClick();
            // Single throws unless the click left exactly one ColorForm open, so this line also
            // checks that no second palette appeared.
            ColorForm palette = Application.OpenForms.OfType<ColorForm>().Single();
            // The palette must still be visible after half a second of pumped events, not merely
            // right after it opened.
            Pump(500);
            Assert.True(palette.Visible);

            // Controls.Find searches child controls recursively, and [0] throws when no control is
            // named Label4.
            Label pink = (Label)palette.Controls.Find("Label4", true)[0];
            // Label has no PerformClick, so its protected OnClick is invoked through reflection to
            // raise Click as a user's click would.
            typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(pink, new object[] { EventArgs.Empty });

            // The static AllBackColor and both open instances must change together.
            Assert.Equal(Color.Pink, MyForm.AllBackColor);
            Assert.Equal(Color.Pink, chat.BackColor);
            Assert.Equal(Color.Pink, history.BackColor);
            // 850,600 lies inside chat's bounds (700 to 1000 across, 500 to 700 down), so the real
            // click lands on another window of the program; WaitForExit ensures the click has been
            // sent before pumping.
            Process.Start("xdotool", "mousemove 850 600 click 1").WaitForExit();
            Pump(500);
            // IsDisposed shows the palette was closed, not only hidden.
            Assert.True(palette.IsDisposed);
            chat.Dispose();
            history.Dispose();
        }

        [Fact]
        public void WindowAtTopEdgeHidesWhenMouseLeavesAndShowsAgain()
        {
            MyForm form = new MyForm();
            form.StartPosition = FormStartPosition.Manual;
            form.Bounds = new Rectangle(300, 0, 200, 150);
            form.IsCanHiden = true;
            form.Show();

            // 400,50 lies inside the form (300 to 500 across, 0 to 150 down), so the 800 ms pump
            // lets the form notice the pointer over it before the pointer leaves.
            Cursor.Position = new Point(400, 50);
            Pump(800);
            Cursor.Position = new Point(900, 700);
            Pump(800);
            // With a height of 150 and its top at the screen edge, the hidden form keeps only 2 *
            // sideHeight pixels on screen, so Top becomes -150 + 2 * sideHeight.
            Assert.Equal(-150 + 2 * MyForm.sideHeight, form.Top);

            // WhenMouseEnter is called directly instead of moving the pointer, and Top must be
            // back at 0 at once, with no pumping.
            form.WhenMouseEnter();
            Assert.Equal(0, form.Top);
            form.Dispose();
        }

        // A list in details view, scrolled sideways, draws each cell under its column, and draws a row
        // that has more cells than columns
        [Fact]
        public void DetailsViewDrawsCellsUnderTheirColumnsWhenScrolled()
        {
            // Application.ThreadException is where the message loop sends exceptions thrown while
            // painting, so a failure in the custom drawing is caught here instead of ending the
            // test.
            Exception thrown = null;
            ThreadExceptionEventHandler caught = delegate(object sender, ThreadExceptionEventArgs e) { thrown = e.Exception; };
            Application.ThreadException += caught;
            Form form = new Form();
            form.StartPosition = FormStartPosition.Manual;
            form.Bounds = new Rectangle(100, 100, 300, 200);
            MyListView list = new MyListView();
            list.View = View.Details;
            list.Dock = DockStyle.Fill;
            list.Columns.Add("名称", 200);
            list.Columns.Add("端口", 200);
            // The row gets three cells while the list has two columns, so the drawing must cope
            // with the extra cell "more".
            ListViewItem item = list.Items.Add("a");
            // A wide run of dark glyphs, so that drawn text leaves dark pixels where the check
            // below looks.
            item.SubItems.Add("WWWWWWWW");
            item.SubItems.Add("more");
            form.Controls.Add(list);
            form.Show();
            ((ScrollBar)typeof(ListView).GetField("h_scroll", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(list)).Value = 100;
            // Refresh repaints at once with the new horizontal offset.
            list.Refresh();
            Pump(300);
            // The handler is removed before asserting, so it does not stay attached for later
            // tests.
            Application.ThreadException -= caught;
            Assert.Null(thrown);

            // the row as the list draws it over the native one (under Mono the native item view covers the
            // list's own drawing on screen): scrolled by 100, the second column spans 100 to 300
            Bitmap shot = new Bitmap(list.Width, list.Height);
            // The private DrawListViewItem paints the row into the bitmap, so the pixels can be
            // checked.
            using (Graphics g = Graphics.FromImage(shot))
            {
                typeof(MyListView).GetMethod("DrawListViewItem", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(list, new object[] { item, g });
            }
            bool text = false;
            // After scrolling by 100, the second column starts at x 100; the band from 100 to 189,
            // across the item's rows, is where its text should begin.
            for (int x = 100; x < 190; x++)
            {
                for (int y = item.Bounds.Top; y < item.Bounds.Bottom; y++)
                {
                    // Any pixel with a brightness under 0.5 in the band counts as text.
                    text |= shot.GetPixel(x, y).GetBrightness() < 0.5f;
                }
            }
            Assert.True(text);
            // Disposing the form also disposes the list it holds.
            form.Dispose();
        }
    }
}
