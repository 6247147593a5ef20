/*
 * A message record that carries a UDP message kind, a UID, a TCP port and an IP, turned into XML
 * bytes by SharedFunction.XmlToByte.
 */
using System;

namespace FileSend
{
    /// <summary>
    /// UDP上线、确认、心跳等消息(XML格式)
    /// </summary>
    public class SelfIPInfo
    {
        public enum UDPType
        {
            Online,
            SureIP,
            Respond,
            Offline,
            HeartBeat
        }

        public string UID;
        public UDPType Type;
        public int TcpPort;
        public string IP;

        public byte[] ToByte()
        {
            return SharedFunction.XmlToByte(this);
        }
    }
}
