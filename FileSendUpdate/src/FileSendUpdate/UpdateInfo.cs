/*
 * Holds the data for one update: the app's name, process ID, versions, folder and file names, the
 * update URLs and a remote address and port.
 */
using System;


namespace FileSendUpdate
{
    [Serializable]
    public class UpdateInfo
    {
        public String AppName;
        public int AppProcessID;
        public String AppVersion;
        public String AppNewVersion;
        public String AppFolderName;
        public String AppExecuteFileName;
        public String AppMainExeFileName;
        public String UpdateFileListUrl;
        public String UpdateFileBaseUrl;
        public String RemoteIPAddress;
        /// <summary>
        /// The port is kept as a string, so any code that needs a number must parse it.
        /// </summary>
        public String RemoteTcpPort;

    }
}
