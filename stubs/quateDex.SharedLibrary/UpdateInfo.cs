// Stands in for the UpdateInfo class of quateDex.SharedLibrary, the maker's shared library (not to be had).
// Same fields as FileSendUpdate.UpdateInfo (001): written as XML with the root UpdateInfo, which the updater reads.
using System;


namespace quateDex.SharedLibrary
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
        public String RemoteTcpPort;

    }
}
