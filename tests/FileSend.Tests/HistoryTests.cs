/*
 * Checks the chat history against one shared MainForm, which the fixture starts over a history
 * file holding plain text instead of a database. Each test writes messages through
 * MainForm.WriteToHistory under UIDs of its own, so tests sharing the one history do not see each
 * other's rows. It then opens a HistoryForm or ChatForm over that history and drives private
 * handlers by reflection. It checks what the labels, tree and text boxes show afterwards.
 */
using System;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using FileSend;
using FileSend.Forms;
using Xunit;

namespace FileSend.Tests
{
    /// <summary>
    /// Starts one MainForm (never closed: closing it ends the process) over a history file that is
    /// not a database. build.sh gives the tests a HOME of their own.
    /// </summary>
    public class HistoryFixture : IDisposable
    {
        /// <summary>
        /// Shared by every test of the class through IClassFixture, so all of them work on the same
        /// open history.
        /// </summary>
        public MainForm Main;

        public HistoryFixture()
        {
            Directory.CreateDirectory(FileSendSetting.SettingFolderPath);
            // Written before the form is built, so the form meets a history file that is not a
            // database when it starts.
            File.WriteAllText(FileSendSetting.ChatHistoryFileName, "not a database");
            // the update check at start would wait on DNS in fs-solo: a closed local port fails at once
            FileSendSetting setting = new FileSendSetting();
            setting.UpdateServerUrl = "http://127.0.0.1:9/";
            setting.SaveSetting();
            Main = new MainForm();
            // Shown here so the first test can find the connection already open.
            Main.Show();
        }

        public void Dispose()
        {
            // Only the history connection is closed here; the form itself stays open, as the
            // summary explains.
            Main.cnnChatHistory.Close();
        }
    }

    public class HistoryTests : IClassFixture<HistoryFixture>
    {
        /// <summary>
        /// Lets the helpers reach the private handlers, fields and controls of the forms.
        /// </summary>
        private const BindingFlags Any = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Instance;
        private MainForm main;

        public HistoryTests(HistoryFixture fixture)
        {
            main = fixture.Main;
        }

        private static object Call(object target, string method, params object[] args)
        {
            // A missing name makes GetMethod return null, and this line then throws. An exception
            // inside the invoked method comes out as TargetInvocationException, which the backup
            // test expects.
            return target.GetType().GetMethod(method, Any).Invoke(target, args);
        }

        private static object Field(object target, string name)
        {
            return target.GetType().GetField(name, Any).GetValue(target);
        }

        private void Write(string uid, string name, int count, string text)
        {
            // The same base tick is used on every call, which lets a test repeat the timestamp of
            // an earlier message on purpose.
            long ticks = new DateTime(2024, 1, 1).Ticks;
            for (int i = 0; i < count; i++)
            {
                Assert.True(main.WriteToHistory(uid, name, ticks + i, text + i, "Arial", 9, Color.Red.ToArgb(), i % 2 == 0));
            }
        }

        private HistoryForm OpenHistory()
        {
            // A fresh HistoryForm per test; each test disposes it at its end.
            HistoryForm history = new HistoryForm(main);
            history.Show();
            return history;
        }

        [Fact]
        public void NonDatabaseHistoryFileIsReplacedAtStart()
        {
            Assert.NotNull(main.cnnChatHistory);
            Assert.Equal(System.Data.ConnectionState.Open, main.cnnChatHistory.State);
            // The planted text is gone, so the file was replaced rather than opened as it was.
            Assert.NotEqual("not a database", File.ReadAllText(FileSendSetting.ChatHistoryFileName));
        }

        [Fact]
        public void MessagesAreStoredOnceAndShownPageByPage()
        {
            Write("PAGE000000000001", "Pager", 31, "line ");
            Assert.False(main.WriteToHistory("PAGE000000000001", "Pager", new DateTime(2024, 1, 1).Ticks, "again", "Arial", 9, 0, true));

            HistoryForm history = OpenHistory();
            history.SelectUser("PAGE000000000001", "陌生人");
            Label pages = (Label)history.Controls.Find("lblPages", true)[0];
            RichTextBox rtb = (RichTextBox)history.Controls.Find("rtbChatHistory", true)[0];
            Assert.Equal("1/2", pages.Text);
            Assert.Contains("line 30", rtb.Text);
            Assert.DoesNotContain("line 0", rtb.Text);

            Call(history, "btnEnd_Click", null, EventArgs.Empty);
            Assert.Equal("2/2", pages.Text);
            Assert.Contains("line 0", rtb.Text);
            Assert.DoesNotContain("line 1", rtb.Text);
            history.Dispose();
        }

        [Fact]
        public void SearchFindsInOneContactOrInAll()
        {
            Write("FIND000000000001", "Finder", 1, "needle one ");
            Write("FIND000000000002", "Other", 1, "needle two ");
            HistoryForm history = OpenHistory();
            RichTextBox rtb = (RichTextBox)history.Controls.Find("rtbChatHistory", true)[0];
            ((ToolStripTextBox)Field(history, "txtSearchContent")).Text = "needle";

            // With no contact chosen in the box, the search covers the messages of every contact.
            Call(history, "btnSearch_Click", null, EventArgs.Empty);
            Assert.Contains("needle one", rtb.Text);
            Assert.Contains("needle two", rtb.Text);

            ((ToolStripComboBox)Field(history, "cbSearchUser")).SelectedItem = "Finder(FIND000000000001)";
            // The item text is name(UID), as the box lists it; choosing it narrows the search to
            // that contact.
            Call(history, "btnSearch_Click", null, EventArgs.Empty);
            Assert.Contains("needle one", rtb.Text);
            Assert.DoesNotContain("needle two", rtb.Text);
            history.Dispose();
        }

        [Fact]
        public void PreviousAndNextAfterASearchKeepTheResults()
        {
            // Messages run from "found 0" to "found 30". The search "found 3" matches only "found
            // 3" and "found 30", so seeing "found 29" would mean the paging fell back to the whole
            // history.
            Write("PAGS000000000001", "Paged", 31, "found ");
            HistoryForm history = OpenHistory();
            history.SelectUser("PAGS000000000001", "陌生人");
            RichTextBox rtb = (RichTextBox)history.Controls.Find("rtbChatHistory", true)[0];
            ((ToolStripTextBox)Field(history, "txtSearchContent")).Text = "found 3";
            Call(history, "btnSearch_Click", null, EventArgs.Empty);

            Call(history, "btnNext_Click", null, EventArgs.Empty);
            Call(history, "btnPre_Click", null, EventArgs.Empty);
            Assert.Contains("found 30", rtb.Text);
            Assert.DoesNotContain("found 29", rtb.Text);
            history.Dispose();
        }

        // A backup that cannot be written leaves the history open, and a backup after it is written whole
        [Fact]
        public void FailedBackupLeavesTheHistoryOpen()
        {
            HistoryForm history = OpenHistory();
            // The folder is never created, so the backup cannot be written.
            string target = Path.Combine(Path.GetTempPath(), "no-such-folder-" + Guid.NewGuid().ToString("N"), "history.bak");
            MethodInvoker save = null;
            // The handler blocks in the modal save dialog. This delegate runs inside the dialog's
            // message loop and posts itself again until the dialog is visible.
            save = delegate
            {
                // the save dialog, typed into and confirmed as a user would
                Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Text == "保存消息记录备份文件到" && f.Visible);
                if (dialog == null)
                {
                    history.BeginInvoke(save);
                    return;
                }
                // Reaches the dialog's private file name box and save button, to type the path and
                // confirm as a user would.
                object owner = dialog.GetType().GetField("owner", Any).GetValue(dialog);
                ((ComboBox)typeof(FileDialog).GetField("fileNameComboBox", Any).GetValue(owner)).Text = target;
                ((Button)typeof(FileDialog).GetField("openSaveButton", Any).GetValue(owner)).PerformClick();
            };
            // Posted before the handler is called, so it runs once the handler's dialog starts
            // pumping messages.
            history.BeginInvoke(save);

            Assert.Throws<TargetInvocationException>(() => Call(history, "备份消息记录ToolStripMenuItem_Click", null, EventArgs.Empty));
            Assert.Equal(ConnectionState.Open, main.cnnChatHistory.State);

            // The delegate captures the variable, so the second run types this new path.
            target = Path.Combine(Path.GetTempPath(), "history-" + Guid.NewGuid().ToString("N") + ".bak");
            history.BeginInvoke(save);
            Call(history, "备份消息记录ToolStripMenuItem_Click", null, EventArgs.Empty);
            Assert.NotEqual(0, new FileInfo(target).Length);
            File.Delete(target);
            history.Dispose();
        }

        [Fact]
        public void DeletedContactLeavesTheHistory()
        {
            Write("DELE000000000001", "Gone", 2, "bye ");
            HistoryForm history = OpenHistory();
            TreeView tree = (TreeView)history.Controls.Find("tvUsers", true)[0];
            // Contacts sit under the 陌生人 group node, keyed by UID.
            Assert.True(tree.Nodes["陌生人"].Nodes.ContainsKey("DELE000000000001"));

            Call(history, "DelUserHistory", "DELE000000000001");
            Call(history, "InitHistoryForm");
            // The tree is rebuilt from the history, so a contact with no rows left has no node.
            Assert.False(tree.Nodes["陌生人"].Nodes.ContainsKey("DELE000000000001"));
            // A repeat of an earlier message is accepted, so the old rows really left the history.
            Assert.True(main.WriteToHistory("DELE000000000001", "Gone", new DateTime(2024, 1, 1).Ticks, "bye 0", "Arial", 9, 0, true));
            history.Dispose();
        }

        [Fact]
        public void ChatWindowShowsTheLastTenMessages()
        {
            // Writes "said 0" to "said 11"; the last ten are "said 2" to "said 11".
            Write("CHAT000000000001", "Chatter", 12, "said ");
            UserNode user = new UserNode(main);
            user.UID = "CHAT000000000001";
            user.UserName = "Chatter";
            user.ItemInListView = ((ListView)main.Controls.Find("lvUsers", true)[0]).Items.Add(user.UID, "Chatter", 1);
            ChatForm chat = new ChatForm(main, user);
            chat.Show();

            Call(chat, "显示消息记录ToolStripMenuItem_Click", null, EventArgs.Empty);
            string shown = ((RichTextBox)chat.Controls.Find("rtbRecive", true)[0]).Text;
            Assert.Contains("said 11", shown);
            Assert.Contains("said 2", shown);
            // The newline makes this match the line "said 1" only, not "said 10" or "said 11".
            Assert.DoesNotContain("said 1\n", shown);
            chat.Dispose();
        }
    }
}
