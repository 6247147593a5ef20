using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace FileSend
{
    /// <summary>
    /// 自己的设置，以XML格式保存在配置文件夹中(文件中没有的项保持默认值)
    /// </summary>
    public class FileSendSetting
    {
        public enum ShareScreenMode
        {
            None,
            JustFriend,
            AllUser
        }

        #region 文件和文件夹
        public static readonly string SettingFolderPath = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "FileSend");
        public static readonly string SettingFileName = Path.Combine(SettingFolderPath, "Setting.xml");
        public static readonly string ChatHistoryFileName = Path.Combine(SettingFolderPath, "History.mdb");
        public static readonly string ChatPictureFolderPath = Path.Combine(SettingFolderPath, "ChatPicture");
        public static readonly string FriendIconFolderPath = Path.Combine(SettingFolderPath, "FriendIcon");
        public static readonly string FriendListFileName = Path.Combine(SettingFolderPath, "FriendList.xml");
        #endregion

        #region 设置项
        public string UID = Guid.NewGuid().ToString("N").Substring(0, 16).ToUpper();
        public string Name = Environment.UserName;
        public string PersonalNote = string.Empty;
        public View UserListView = View.Tile;
        public List<string> Groups = new List<string>();
        public string BackLogo;
        public int ColorH, ColorS, ColorB;
        public int Left = 100;
        public int Top = 100;
        public int Width = 250;
        public int Height = 580;
        public bool IsShowRemarkName = true;
        public bool IsShowStrangerGroup = true;
        public bool IsShowBlacklistGroup = false;
        public bool IsShowAllOnlineUser = true;
        public bool IsShowSelf = false;
        public ShareScreenMode ShareScreenSetting = ShareScreenMode.None;
        public List<string> LastSaveFolderList = new List<string>();
        /// <summary>
        /// 官方升级服务器的地址
        /// </summary>
        public string UpdateServerUrl = "http://updates.example/Update/";

        private double _ColorAlpha = 1;
        /// <summary>
        /// 窗口的不透明度，设置时应用到所有打开的窗口
        /// </summary>
        public double ColorAlpha
        {
            get { return _ColorAlpha; }
            set
            {
                _ColorAlpha = value;
                foreach (Form frm in Application.OpenForms)
                {
                    frm.Opacity = value;
                }
            }
        }

        private string _LastSaveFolder = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments);
        /// <summary>
        /// 上次保存文件的文件夹，同时加入到LastSaveFolderList
        /// </summary>
        public string LastSaveFolder
        {
            get { return _LastSaveFolder; }
            set
            {
                _LastSaveFolder = value;
                if (!string.IsNullOrEmpty(value) && !LastSaveFolderList.Contains(value))
                {
                    LastSaveFolderList.Add(value);
                }
            }
        }

        /// <summary>
        /// 自己的头像
        /// </summary>
        [XmlIgnore]
        public Image UserImage;

        /// <summary>
        /// 头像在配置文件中的形式(PNG的Base64)
        /// </summary>
        public string UserImageData
        {
            get
            {
                if (UserImage == null)
                {
                    return null;
                }
                MemoryStream ms = new MemoryStream();
                new Bitmap(UserImage).Save(ms, System.Drawing.Imaging.ImageFormat.Png);
                return Convert.ToBase64String(ms.ToArray());
            }
            set
            {
                UserImage = string.IsNullOrEmpty(value) ? null : new Bitmap(new MemoryStream(Convert.FromBase64String(value)));
            }
        }
        #endregion

        public FileSendSetting()
        {
            SharedFunction.RGB2HSB(Color.LightSkyBlue, out ColorH, out ColorS, out ColorB);
        }

        public Color GetBackColor()
        {
            return SharedFunction.HSB2RGBColor(ColorH, ColorS, ColorB);
        }

        public void SetBackColor(int H, int S, int B)
        {
            ColorH = H;
            ColorS = S;
            ColorB = B;
        }

        /// <summary>
        /// 读取设置，没有或无法读取时返回新的设置(并保存，以保留UID)
        /// </summary>
        public static FileSendSetting ReadSetting()
        {
            try
            {
                if (File.Exists(SettingFileName))
                {
                    using (StreamReader oSR = new StreamReader(SettingFileName, Encoding.UTF8))
                    {
                        FileSendSetting setting = (FileSendSetting)new XmlSerializer(typeof(FileSendSetting)).Deserialize(oSR);
                        if (setting != null)
                        {
                            return setting;
                        }
                    }
                }
            }
            catch (Exception)
            {
            }
            FileSendSetting newSetting = new FileSendSetting();
            newSetting.SaveSetting();
            return newSetting;
        }

        /// <summary>
        /// 保存设置
        /// </summary>
        /// <returns>是否成功</returns>
        public bool SaveSetting()
        {
            try
            {
                if (!Directory.Exists(SettingFolderPath))
                {
                    Directory.CreateDirectory(SettingFolderPath);
                }
                using (StreamWriter oSW = new StreamWriter(SettingFileName, false, Encoding.UTF8))
                {
                    new XmlSerializer(typeof(FileSendSetting)).Serialize(oSW, this);
                }
                return true;
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
