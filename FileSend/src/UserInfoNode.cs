/*
 * Carries the local user's profile and system details to a peer; the constructor fills only the
 * machine-derived fields, leaving UID, UserName and PersonalNote for the caller.
 */
using System;
using System.Windows.Forms;

namespace FileSend
{
    /// <summary>
    /// 发给对方的自己的资料(BinaryFormatter)
    /// </summary>
    [Serializable]
    public class UserInfoNode
    {
        public string UID;
        public string UserName;
        public string PersonalNote;
        public Version OSVersion;
        public string OSVersionString;
        public string SoftVersion;
        public bool IsVMRun;

        public UserInfoNode()
        {
            OSVersion = Environment.OSVersion.Version;
            OSVersionString = Environment.OSVersion.VersionString;
            SoftVersion = Application.ProductVersion;
            IsVMRun = SharedFunction.IsVMRun();
        }
    }
}
