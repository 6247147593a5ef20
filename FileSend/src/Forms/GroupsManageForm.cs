/*
 * Lets the user add, rename and delete contact groups, keeping several places in step on the
 * parent form: this form's tile list, the groups of the parent's user list, the group names in its
 * settings, and the GroupName of its UserNode entries. On load, the tile list is filled from the
 * parent's list-view groups. Selecting an item enables rename and delete for every name except
 * three built-in ones. The context menu and the Delete key call the same button handlers, so they
 * get the same checks.
 */
#region

using System;
using System.Collections.Generic;
using System.Windows.Forms;
using FileSend.MyControls;

#endregion

namespace FileSend.Forms
{
    /// <summary>
    /// 群组管理
    /// </summary>
    public class GroupsManageForm : MyForm
    {
        /// <summary>
        /// Parent window whose user list, settings and user tables are read and changed in place;
        /// set once by the constructor.
        /// </summary>
        private MainForm faForm;
        /// <summary>
        /// The single header every tile goes under; it is created in the Load handler, so items can
        /// only be added after Load has run.
        /// </summary>
        private ListViewGroup GroupGroup;
        private System.ComponentModel.IContainer components;
        private MyButton btnAddGroup;
        private MyButton btnRenameGroup;
        private MyButton btnDelGroup;
        private ImageList ilGroup;
        internal MyListView lvGroups;
        private ColumnHeader chName;
        private ColumnHeader chPersonalNote;
        private ColumnHeader chNull;
        private ContextMenuStrip cmsGroup;
        private ToolStripMenuItem 添加ToolStripMenuItem;
        private ToolStripMenuItem 修改ToolStripMenuItem;
        private ToolStripMenuItem 删除ToolStripMenuItem;

        #region 构造函数
        /// <summary>
        /// 初始化 GroupsManage 类的新实例
        /// </summary>
        /// <param name="fatherForm">对应父窗体</param>
        public GroupsManageForm(MainForm fatherForm)
        {
            InitializeComponent();
            faForm = fatherForm;
        }
        #endregion

        #region 析构函数
        /// <summary>
        /// 清理所有正在使用的资源。
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // components owns the image list and the context menu, so disposing it releases both.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion

        #region 窗体设计器生成的代码

        /// <summary>
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GroupsManageForm));
            this.btnAddGroup = new FileSend.MyControls.MyButton();
            this.btnRenameGroup = new FileSend.MyControls.MyButton();
            this.btnDelGroup = new FileSend.MyControls.MyButton();
            this.ilGroup = new System.Windows.Forms.ImageList(this.components);
            this.lvGroups = new FileSend.MyControls.MyListView();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chPersonalNote = new System.Windows.Forms.ColumnHeader();
            this.chNull = new System.Windows.Forms.ColumnHeader();
            this.cmsGroup = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.添加ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.修改ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.删除ToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.cmsGroup.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnAddGroup
            // 
            this.btnAddGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnAddGroup.BorderWidth = 1;
            this.btnAddGroup.ImageLeftPosition = 0.1F;
            this.btnAddGroup.Location = new System.Drawing.Point(12, 245);
            this.btnAddGroup.Name = "btnAddGroup";
            this.btnAddGroup.RoundRectWidth = 2;
            this.btnAddGroup.Size = new System.Drawing.Size(38, 23);
            this.btnAddGroup.TabIndex = 1;
            this.btnAddGroup.Text = "添加";
            this.btnAddGroup.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnAddGroup.UseVisualStyleBackColor = true;
            this.btnAddGroup.Click += new System.EventHandler(this.btnAddGroup_Click);
            // 
            // btnRenameGroup
            // 
            this.btnRenameGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnRenameGroup.BorderWidth = 1;
            this.btnRenameGroup.Enabled = false;
            this.btnRenameGroup.ImageLeftPosition = 0.1F;
            this.btnRenameGroup.Location = new System.Drawing.Point(56, 245);
            this.btnRenameGroup.Name = "btnRenameGroup";
            this.btnRenameGroup.RoundRectWidth = 2;
            this.btnRenameGroup.Size = new System.Drawing.Size(38, 23);
            this.btnRenameGroup.TabIndex = 1;
            this.btnRenameGroup.Text = "修改";
            this.btnRenameGroup.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnRenameGroup.UseVisualStyleBackColor = true;
            this.btnRenameGroup.Click += new System.EventHandler(this.btnRenameGroup_Click);
            // 
            // btnDelGroup
            // 
            this.btnDelGroup.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnDelGroup.BorderWidth = 1;
            this.btnDelGroup.Enabled = false;
            this.btnDelGroup.ImageLeftPosition = 0.1F;
            this.btnDelGroup.Location = new System.Drawing.Point(100, 245);
            this.btnDelGroup.Name = "btnDelGroup";
            this.btnDelGroup.RoundRectWidth = 2;
            this.btnDelGroup.Size = new System.Drawing.Size(38, 23);
            this.btnDelGroup.TabIndex = 1;
            this.btnDelGroup.Text = "删除";
            this.btnDelGroup.TextAlign = System.Drawing.StringAlignment.Center;
            this.btnDelGroup.UseVisualStyleBackColor = true;
            this.btnDelGroup.Click += new System.EventHandler(this.btnDelGroup_Click);
            // 
            // ilGroup
            // 
            this.ilGroup.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ilGroup.ImageStream")));
            this.ilGroup.TransparentColor = System.Drawing.Color.Transparent;
            this.ilGroup.Images.SetKeyName(0, "Groups(20).png");
            this.ilGroup.Images.SetKeyName(1, "UserGroup(20).png");
            // 
            // lvGroups
            // 
            this.lvGroups.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lvGroups.BackColor = System.Drawing.Color.White;
            this.lvGroups.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lvGroups.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chName,
            this.chPersonalNote,
            this.chNull});
            this.lvGroups.ContextMenuStrip = this.cmsGroup;
            this.lvGroups.FullRowSelect = true;
            this.lvGroups.HideSelection = false;
            this.lvGroups.LargeImageList = this.ilGroup;
            this.lvGroups.Location = new System.Drawing.Point(1, 30);
            this.lvGroups.MultiSelect = false;
            this.lvGroups.Name = "lvGroups";
            this.lvGroups.Size = new System.Drawing.Size(154, 210);
            this.lvGroups.TabIndex = 14;
            this.lvGroups.Text = "myListView1";
            this.lvGroups.TileSize = new System.Drawing.Size(137, 26);
            this.lvGroups.UseCompatibleStateImageBehavior = false;
            this.lvGroups.View = System.Windows.Forms.View.Tile;
            this.lvGroups.SelectedIndexChanged += new System.EventHandler(this.lvGroups_SelectedIndexChanged);
            this.lvGroups.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lvGroups_KeyUp);
            // 
            // chNull
            // 
            this.chNull.Width = 0;
            // 
            // cmsGroup
            // 
            this.cmsGroup.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.添加ToolStripMenuItem,
            this.修改ToolStripMenuItem,
            this.删除ToolStripMenuItem});
            this.cmsGroup.Name = "cmsGroup";
            this.cmsGroup.Size = new System.Drawing.Size(101, 70);
            this.cmsGroup.Opening += new System.ComponentModel.CancelEventHandler(this.cmsGroup_Opening);
            // 
            // 添加ToolStripMenuItem
            // 
            this.添加ToolStripMenuItem.Name = "添加ToolStripMenuItem";
            this.添加ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.添加ToolStripMenuItem.Text = "添加";
            this.添加ToolStripMenuItem.Click += new System.EventHandler(this.添加ToolStripMenuItem_Click);
            // 
            // 修改ToolStripMenuItem
            // 
            this.修改ToolStripMenuItem.Name = "修改ToolStripMenuItem";
            this.修改ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.修改ToolStripMenuItem.Text = "修改";
            this.修改ToolStripMenuItem.Click += new System.EventHandler(this.修改ToolStripMenuItem_Click);
            // 
            // 删除ToolStripMenuItem
            // 
            this.删除ToolStripMenuItem.Name = "删除ToolStripMenuItem";
            this.删除ToolStripMenuItem.Size = new System.Drawing.Size(100, 22);
            this.删除ToolStripMenuItem.Text = "删除";
            this.删除ToolStripMenuItem.Click += new System.EventHandler(this.删除ToolStripMenuItem_Click);
            // 
            // GroupsManageForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.ClientLeft = 18;
            this.ClientSize = new System.Drawing.Size(156, 280);
            this.ClientTop = 478;
            this.Controls.Add(this.lvGroups);
            this.Controls.Add(this.btnDelGroup);
            this.Controls.Add(this.btnRenameGroup);
            this.Controls.Add(this.btnAddGroup);
            this.DoubleBuffered = true;
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "GroupsManageForm";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "分组管理";
            this.Load += new System.EventHandler(this.GroupsManageForm_Load);
            this.cmsGroup.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region 事件方法
        /// <summary>
        /// 窗体载入时
        /// </summary>
        private void GroupsManageForm_Load(object sender, EventArgs e)
        {
            // The name is both key and header, and every tile added later is attached to this one
            // group.
            GroupGroup = new ListViewGroup("分组", "分组");
            lvGroups.Groups.Add(GroupGroup);

            ListViewItem item;
            // Each of the parent's groups becomes a tile whose key and text are the group's Name,
            // so later lookups by name (Items[name], ContainsKey) find it; image 0 is the default.
            foreach (ListViewGroup group in faForm.lvUsers.Groups)
            {
                item = lvGroups.Items.Add(group.Name, group.Name, 0);
                item.Group = GroupGroup;
            }

            // Names listed in settings switch to image 1. Example: parent groups 我的好友, 陌生人 and 同事
            // with settings [同事] leave only 同事 on image 1.
            foreach (String name in faForm.MainSetting.Groups)
            {
                item = lvGroups.Items[name];
                item.ImageIndex = 1;
            }
        }
        /// <summary>
        /// 分组项选择状态改变
        /// </summary>
        private void lvGroups_SelectedIndexChanged(object sender, EventArgs e)
        {
            // MultiSelect is off, so at most one item is selected here.
            if (lvGroups.SelectedItems.Count > 0)
            {
                switch (lvGroups.SelectedItems[0].Text)
                {
                    // These three names are refused rename and delete; the context menu and the
                    // Delete key follow the enabled state set here.
                    case "我的好友":
                    case "陌生人":
                    case "黑名单":
                        btnRenameGroup.Enabled = false;
                        btnDelGroup.Enabled = false;
                        break;
                    default:
                        btnRenameGroup.Enabled = true;
                        btnDelGroup.Enabled = true;
                        break;
                }
            }
            else
            {
                btnRenameGroup.Enabled = false;
                btnDelGroup.Enabled = false;
            }
        }
        /// <summary>
        /// 添加分组
        /// </summary>
        private void btnAddGroup_Click(object sender, EventArgs e)
        {
            string groupName = SharedFunction.InputBox("添加分组", "请输入分组名称:");
            // A null result returns without any message, while an empty or blank name gets a
            // warning.
            if (groupName == null)
            {
                return;
            }
            groupName = groupName.Trim();
            if (groupName == string.Empty)
            {
                MessageBox.Show("分组名不能为空!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Tile keys are group names, so this check rejects a name that is already shown;
            // ListView key lookups ignore case, so "Work" also blocks "work".
            if (lvGroups.Items.ContainsKey(groupName))
            {
                MessageBox.Show("该分组已经存在!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // A new group gets image 1, like the other names in settings, and is added under the
            // same name as key and header on the parent, so rename and delete can find it by key.
            ListViewItem item = lvGroups.Items.Add(groupName, groupName, 1);
            item.Group = GroupGroup;
            faForm.MainSetting.Groups.Add(groupName);
            faForm.lvUsers.Groups.Add(groupName, groupName);
        }
        /// <summary>
        /// 修改分组名称
        /// </summary>
        private void btnRenameGroup_Click(object sender, EventArgs e)
        {
            ListViewItem item = lvGroups.SelectedItems[0];
            if (item == null)
            {
                MessageBox.Show("请选择要修改的分组!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The current name is offered as the default input.
            string newName = SharedFunction.InputBox("修改分组名", "请输入新的分组名称:", item.Name);
            if (newName == null)
            {
                return;
            }
            newName = newName.Trim();
            if (newName == string.Empty)
            {
                MessageBox.Show("分组名不能为空!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Keeping the same name is also rejected here, because the item's own key already
            // matches.
            if (lvGroups.Items.ContainsKey(newName))
            {
                MessageBox.Show("该分组已经存在!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // The old name is needed afterwards to find the parent's group and the users to move,
            // so it is read before the item changes.
            string oldName = item.Name;
            item.Name = newName;
            item.Text = newName;
            // The parent's group is renamed in place rather than replaced, so the user items
            // already assigned to it stay in it.
            ListViewGroup group = faForm.lvUsers.Groups[oldName];
            group.Name = newName;
            group.Header = newName;

            // Remove then Add moves the name to the end of the settings list.
            faForm.MainSetting.Groups.Remove(oldName);
            faForm.MainSetting.Groups.Add(newName);

            //更改好友和陌生人列表中的用户资料
            foreach (UserNode user in faForm.htFriendList.Values)
            {
                if (user.GroupName == oldName)
                {
                    user.GroupName = newName;
                }
            }
            // Both tables are scanned because a user in the renamed group can be held in either
            // one; every match takes the new name.
            foreach (UserNode user in faForm.htOnlineUsersList.Values)
            {
                if (user.GroupName == oldName)
                {
                    user.GroupName = newName;
                }
            }
        }
        /// <summary>
        /// 删除分组
        /// </summary>
        private void btnDelGroup_Click(object sender, EventArgs e)
        {
            ListViewItem item = lvGroups.SelectedItems[0];
            if (item == null)
            {
                MessageBox.Show("请选择要删除的分组!", Application.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            string groupName = item.Name;

            //判断组中是否有成员
            List<UserNode> friends = new List<UserNode>();
            // Members are collected before anything is removed, so they can still be reassigned
            // afterwards; only the friend table is scanned here.
            foreach (UserNode user in faForm.htFriendList.Values)
            {
                if (user.GroupName == groupName)
                {
                    friends.Add(user);
                }
            }
            // The user is asked to confirm only when the group has members, so an empty group is
            // deleted straight away; Cancel leaves everything unchanged.
            if (friends.Count > 0 && MessageBox.Show("选定的分组将被删除，组内联系人将会移至系统默认分组“我的好友”。您确定要删除该分组吗？", "删除分组",
                MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) == DialogResult.Cancel)
            {
                return;
            }

            item.Remove();
            faForm.MainSetting.Groups.Remove(groupName);

            foreach (UserNode friend in friends)
            {
                // Members move to the built-in default group by name.
                friend.GroupName = "我的好友";
            }
            // The parent's group is looked up by its key before it is removed.
            faForm.lvUsers.Groups.Remove(faForm.lvUsers.Groups[groupName]);
        }
        /// <summary>
        /// 右键菜单刷新
        /// </summary>
        private void cmsGroup_Opening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // An enabled rename button means a group that can be edited is selected: the menu then
            // shows only rename and delete, otherwise only add.
            if (btnRenameGroup.Enabled)
            {
                this.添加ToolStripMenuItem.Visible = false;

                this.修改ToolStripMenuItem.Visible = true;
                this.删除ToolStripMenuItem.Visible = true;
            }
            else
            {
                this.添加ToolStripMenuItem.Visible = true;

                this.修改ToolStripMenuItem.Visible = false;
                this.删除ToolStripMenuItem.Visible = false;
            }
        }
        /// <summary>
        /// 添加菜单单击时
        /// </summary>
        private void 添加ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // The menu items call the button handlers directly, so both paths share the same input
            // checks.
            btnAddGroup_Click(sender, e);
        }
        /// <summary>
        /// 修改菜单单击时
        /// </summary>
        private void 修改ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            btnRenameGroup_Click(sender, e);
        }
        /// <summary>
        /// 删除菜单单击时
        /// </summary>
        private void 删除ToolStripMenuItem_Click(object sender, EventArgs e)
        {
            btnDelGroup_Click(sender, e);
        }
        /// <summary>
        /// 按键弹起时
        /// </summary>
        private void lvGroups_KeyUp(object sender, KeyEventArgs e)
        {
            // Delete acts only when the delete button is enabled, so the key does nothing when no
            // item or a built-in group is selected.
            if (e.KeyData == Keys.Delete && btnDelGroup.Enabled)
            {
                btnDelGroup_Click(sender, e);
            }
        }
        #endregion
    }

}
