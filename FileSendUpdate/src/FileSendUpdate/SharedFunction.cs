/*
 * Static helpers for a file-update program. They parse XML into typed objects, fetch text over
 * HTTP GET with retries, format file sizes, create nested folders, unpack GZip files and compare
 * files by size and MD5. They also move files and serialized objects over a NetworkStream in a
 * length-prefixed form. That form is an 8-byte Int64 from BitConverter followed by the payload in
 * chunks of bufferSize bytes. Object transfers add a one-byte reply from the receiver, 1 for
 * received and 0 for failure. The two ends must be paired: CommonSendFile with CommonRevFile, and
 * TcpSendObject with TcpRevObject or TcpRevString.
 */
using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Collections.Generic;//面向任意数据结构的接口 List接口
using System.Xml;
using System.Xml.Serialization;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Security.Cryptography;//实现加密
using System.IO.Compression;///System.IO.Compression命名空间提供了压缩和解压缩的功能

namespace FileSendUpdate
{
    class SharedFunction
    {
        /// <summary>
        /// One XmlDocument is shared by all callers. It is only touched inside lock (xd) in
        /// XmlTryParse, so concurrent parses cannot overwrite each other's loaded document.
        /// </summary>
        static XmlDocument xd = new XmlDocument();
        /// <summary>
        /// This chunk size is used by every stream copy below, on both the sending and the
        /// receiving side.
        /// </summary>
        private const int bufferSize = 1000;
      
       public static bool XmlTryParse(string str,Type objType,bool IsCheckTypeName, out Object rtnObj)
        {
            // The string is turned into bytes with Encoding.Default, the same encoding the byte
            // overload uses to turn them back into a string.
            return XmlTryParse(System.Text.Encoding.Default.GetBytes(str), objType,IsCheckTypeName, out rtnObj);
        }

       public static bool XmlTryParse(byte[] bytes,Type objType, bool IsCheckTypeName, out Object rtnObj)
       {
           try
           {
               // The first five bytes must equal a fixed prefix, or the method gives up without
               // parsing. An array shorter than five bytes, or a null one, throws here, and the
               // catch below turns that into false.
               if (bytes[0] != 60 || bytes[1] != 63 || bytes[2] != 120 || bytes[3] != 109 || bytes[4] != 108)
               {
                   rtnObj = null;
                   return false;
               }

               lock (xd)
               {
                   string str = System.Text.Encoding.Default.GetString(bytes);
                   xd.LoadXml(str);
                   // When IsCheckTypeName is set, the root element's name must equal the type's
                   // Name, ignoring case. For example, type FileNode matches a root of <filenode>.
                   if (IsCheckTypeName && objType.Name.ToUpper() != xd.DocumentElement.Name.ToUpper())
                   {
                       rtnObj = null;
                       return false;
                   }

                   // The document in xd is used only for the root-name check. The object itself is
                   // deserialized from the original bytes.
                   XmlSerializer xmlser = new XmlSerializer(objType);
                   MemoryStream rms = new MemoryStream(bytes);
                   rtnObj = xmlser.Deserialize(rms);
               }
               if (rtnObj != null)
               {
                   return true;
               }
               else
               {
                   return false;
               }
           }
           catch
           {
               rtnObj = null;
               return false;
           }
       }

       public static string GetUrlData(string URL)
       {
           // The defaults are the system encoding and 5 retries, which means up to 6 attempts in
           // all.
           return GetUrlData(URL, System.Text.Encoding.Default, 5);
       }

       public static string GetUrlData(string URL, System.Text.Encoding strEncoding, int retryTimes)
       {

           System.Net.HttpWebRequest req;
           System.Net.HttpWebResponse resp;
           System.Collections.Generic.List<Cookie> cookies = new System.Collections.Generic.List<Cookie>();
           Uri u = new Uri(URL);
           string recv = "";
           req = (System.Net.HttpWebRequest)System.Net.WebRequest.Create(u);
           req.Method = "GET";
           // Each attempt waits at most 10 seconds for the response.
           req.Timeout = 10000;
           req.Referer = "http://referer.example";

           if (cookies.Count > 0)
           {
               req.CookieContainer = new System.Net.CookieContainer();
               for (int i = 0; i <= cookies.Count - 1; i++)
               {
                   req.CookieContainer.Add(cookies[i]);
               }
           }

           try
           {
               resp = (System.Net.HttpWebResponse)req.GetResponse();

               System.IO.StreamReader sr = new System.IO.StreamReader(resp.GetResponseStream(), strEncoding);

               recv = sr.ReadToEnd();
               resp.Close();
           }
           catch
           {
               // Any failure retries at once, by recursion, with one fewer retry left. Starting at
               // 5, the sixth failed attempt returns the initial empty string, so an empty result
               // can mean either an empty page or total failure.
               if (retryTimes > 0)
               {
                   recv = GetUrlData(URL, strEncoding, retryTimes - 1);
               }
           }
           finally
           {
               resp = null;
           }
           return recv;
       }

       #region 通用发送与接收文件
       //普通发送文件
       public static void CommonSendFile(string newFileName, NetworkStream SendStream)
       {
           int bytesRead = 0;
           byte[] buffer = new byte[bufferSize];

           FileStream fsSend = new FileStream(newFileName, FileMode.Open, FileAccess.Read,
                                          FileShare.Read, 1048576);
            try
            {
               // The 8-byte length uses this machine's byte order, and CommonRevFile reads it back
               // with BitConverter.ToInt64, so both ends must share endianness.
               byte[] fileLength = BitConverter.GetBytes(fsSend.Length);
               SendStream.Write(fileLength, 0, fileLength.Length);
               // An empty file is sent as the length header alone.
               if (fsSend.Length != 0)
               {
                   do
                   {
                       // The loop ends on the first read shorter than bufferSize. A 2500-byte file
                       // goes out as 1000, 1000 and 500 bytes, while a 2000-byte file ends with
                       // one extra read of 0 bytes.
                       bytesRead = fsSend.Read(buffer, 0, bufferSize);
                       SendStream.Write(buffer, 0, bytesRead);

                   } while (bytesRead == bufferSize);
               }
            }
           finally
           {
               // The file is closed even when a network write throws. That exception still reaches
               // the caller.
               fsSend.Close();
            }
       }

       /// <summary>
       /// 普通接收文件
       /// </summary>
       /// <param name="newFileName">另存为文件名</param>
       /// <param name="reciveStream">接收流</param>
       /// <returns>成功返回true</returns>
       public static bool CommonRevFile(string newFileName,NetworkStream reciveStream)
       {
           FileStream fsRecive = null;
           Int64 fileLength = 0;
           byte[] bytes=new byte[8];
           reciveStream.Read(bytes, 0, bytes.Length);
           fileLength = BitConverter.ToInt64(bytes, 0);

           // The target folder is created before the try block. A failure there propagates as an
           // exception instead of returning false, and the length header has already been consumed
           // from the stream.
           if(SharedFunction.CreateMultiFolder(Path.GetDirectoryName(newFileName))==false)
           {
               throw new DirectoryNotFoundException("创建多级目录失败！");
           }
           // Data goes to a temporary file first. An existing target is replaced only after the
           // whole file has arrived, so a broken transfer leaves the old file untouched.
           string fnTemp = Path.GetTempFileName();
           fsRecive = new FileStream(fnTemp, FileMode.Create, FileAccess.Write, FileShare.Write);//使用覆盖方式创建文件
           try
           {

               byte[] buffer = new byte[bufferSize];
               int bytesRead = 0;
               // A read that waits longer than 10 seconds throws, and the catch below turns that
               // into false.
               reciveStream.ReadTimeout = 10000;
               if (fileLength != 0)
               {
                   do
                   {
                       // Each read asks for no more than what is still missing, so data that
                       // follows this file on the stream stays unread. With a length of 2500 and
                       // 2000 bytes written, the call asks for exactly 500.
                       if (fileLength - fsRecive.Position < bufferSize)
                       {
                           bytesRead = reciveStream.Read(buffer, 0, Convert.ToInt32(fileLength - fsRecive.Position));
                       }
                       else
                       {
                           bytesRead = reciveStream.Read(buffer, 0, buffer.Length);
                       }
                       // A read of 0 bytes means the peer closed the connection before the
                       // announced length arrived.
                       if (bytesRead == 0)
                       {
                           throw new EndOfStreamException("连接已断开，文件未接收完整。");
                       }
                       fsRecive.Write(buffer, 0, bytesRead);
                   } while (fsRecive.Position < fileLength);
               }
               fsRecive.Flush();
               fsRecive.Close();
               if (File.Exists(newFileName))
               {
                   // The attribute is reset first so that a read-only or hidden target can still
                   // be deleted.
                   File.SetAttributes(newFileName, FileAttributes.Normal);
                   File.Delete(newFileName);
               }
               File.Move(fnTemp, newFileName);

               return true;
           }
           catch
           {
               // On any failure the temporary file is closed, because an open handle would block
               // the delete, and then removed. The exception is swallowed and reported only as
               // false.
               if (File.Exists(fnTemp))
               {
                   if (fsRecive != null)
                   {
                       fsRecive.Close();
                   }
                   File.Delete(fnTemp);
               }
               return false;
           }
       }
       #endregion

       /// <summary>
       /// Sizes use 1024-based units, with pointPostion decimal places in the "N" format of the
       /// current culture. Examples: 500 gives "500 B", 1536 with 1 gives "1.5 KB", 1048576 with 2
       /// gives "1.00 MB", and any negative length gives "未知".
       /// </summary>
       public static string getFileLengthLevel(Int64 fileLength, int pointPostion)
       {
           string current_FileLenghtInfo = "";
           float kb = Convert.ToSingle(fileLength);
           if (fileLength < 0)
           {
               current_FileLenghtInfo = "未知";
           }

           else if (fileLength >= 0 && fileLength <= 1023)
           {
               current_FileLenghtInfo = kb.ToString("N0") + " B";
           }

           else if (fileLength >= 1024 && fileLength <= 1048575)
           {
               float m = kb / 1024;
               current_FileLenghtInfo = m.ToString("N" + pointPostion.ToString()) + " KB";
           }
           else if (fileLength >= 1048576 && fileLength <= 1073741823)
           {
               float m = kb / 1024 / 1024;
               current_FileLenghtInfo = m.ToString("N" + pointPostion.ToString()) + " MB";
           }
           else
           {
               current_FileLenghtInfo = (kb / 1024 / 1024 / 1024).ToString("N" + pointPostion.ToString()) + " GB";
           }
           return current_FileLenghtInfo;
       }

        //创建多层目录
       public static bool CreateMultiFolder(string folderName)
       {
           try
           {
               if (Directory.Exists(folderName))
               {
                   return true;
               }
               // The parent chain is created first by recursion, stopping at the first level that
               // already exists. A failure below returns false, and exceptions are rethrown to the
               // caller.
               string newDir = Path.GetDirectoryName(folderName);
               if (!Directory.Exists(newDir))
               {
                   if (!CreateMultiFolder(newDir))
                   {
                       return false;
                   }
               }
               Directory.CreateDirectory(folderName);
               return true;

           }
           catch
           {
               throw;
           }

       }


       public static void DecompressFile(string srcFileName, string desFileName)
       {
           // Both streams are closed by the stream overload, whether or not the decompression
           // succeeds.
           FileStream srcStream = new FileStream(srcFileName, FileMode.Open);
           FileStream desStream = new FileStream(desFileName, FileMode.OpenOrCreate,FileAccess.ReadWrite);
           DecompressFile(srcStream, desStream);
       }

       public static void DecompressFile(Stream srcStream, Stream desStream)
       {
           Exception ex = null;
           try
           {
               // The destination is opened with OpenOrCreate, so it is truncated first. Otherwise
               // the tail of a longer earlier file would remain after the new content.
               desStream.SetLength(0);
               // leaveOpen is false, so the GZipStream also closes srcStream when it is closed.
               GZipStream zipStream = new GZipStream(srcStream, CompressionMode.Decompress, false);//压缩，解压缩模式
               byte[] decompressedBytes = new byte[bufferSize];
               int count = 0;
               // Copying goes on until Read returns 0. The final pass writes 0 bytes, which
               // changes nothing.
               do
               {
                   count = zipStream.Read(decompressedBytes, 0, decompressedBytes.Length);
                   desStream.Write(decompressedBytes, 0, count);

               } while (count > 0);
           }
           catch (Exception e)
           {
               ex = e;
           }
           finally
           {
               srcStream.Close();
               desStream.Close();
           }
           // The error is kept until both streams are closed, and only then raised to the caller.
           if (ex != null)
           {
               throw ex;
           }

       }





       #region 序列化
       /// <summary>
       /// 将任意对象序列化为内存流
       /// </summary>
       /// <param name="obj">对象</param>
       /// <returns>内存流</returns>
       public static MemoryStream ToStream(object obj)
       {
           try
           {
               MemoryStream outputStream = new MemoryStream();
               BinaryFormatter formatter = new BinaryFormatter();//二进制格式器
               formatter.Serialize(outputStream, obj);
               // Position is reset to 0 so the caller can read the serialized bytes from the
               // start. A type that cannot be serialized gives null instead.
               outputStream.Position = 0;
               return outputStream;
           }
           catch
           {
               return null;
           }

       }

       public static object ToObject(byte[] bytes)
       {
           try
           {
               MemoryStream inputStream = new MemoryStream(bytes);
               return ToObject(inputStream);

           }
           catch
           {
               return null;
           }
       }

       public static object ToObject(MemoryStream ms)
       {
           try
           {
               BinaryFormatter formatter = new BinaryFormatter();
               formatter.Binder = new NetworkBinder();
               // The position is reset because TcpRevObject passes in a stream it has just written
               // to, which still points at its end.
               ms.Position = 0;
               return formatter.Deserialize(ms);
           }
           catch { return null; }
       }

       //从网络接收的对象只有字符串(文件列表的XML),其他类型一律不予构造
       class NetworkBinder : SerializationBinder
       {
           public override Type BindToType(string assemblyName, string typeName)
           {
               // Only System.String is accepted. Any other type name throws, and ToObject turns
               // that into null. A non-string sent with TcpSendObject therefore arrives as null,
               // even though the sender was told it was received.
               if (typeName == typeof(string).FullName)
               {
                   return typeof(string);
               }
               throw new SerializationException("不接收的类型：" + typeName);
           }
       }
       #endregion

       #region TCP发送与接收对象
       public static bool TcpSendObject(object obj, IPEndPoint remoteEP)
       {
           // A send timeout of 0 means TcpClient writes with no time limit.
           return TcpSendObject(obj, remoteEP, 0);
       }

       public static bool TcpSendObject(object obj, IPEndPoint remoteEP,int sendTimeOut)
       {
           try
           {
               TcpClient client = new TcpClient();
               client.Connect(remoteEP);
               client.SendTimeout = sendTimeOut;
               NetworkStream ns = client.GetStream();
               return TcpSendObject(obj, ns);
           }
           catch {
               return false;
           }
       }

       public static bool TcpSendObject(object obj, NetworkStream sendStream)
       {
           try
           {
               long bytesRead;
               // If serialization fails, ToStream returns null and the next line throws. The catch
               // then returns false without anything having been written.
               MemoryStream ss = ToStream(obj);
               ss.Position = 0;
               byte[] bytes = BitConverter.GetBytes(ss.Length);
               sendStream.Write(bytes, 0, bytes.Length);

               byte[] Buffer = new byte[bufferSize];
               // This uses the same short-read stop rule as CommonSendFile: the loop ends on the
               // first chunk shorter than bufferSize.
               do
               {
                   bytesRead = ss.Read(Buffer, 0, bufferSize);
                   sendStream.Write(Buffer, 0, Convert.ToInt32(bytesRead));
               } while (bytesRead == bufferSize);
               

               // The sender blocks for the receiver's one-byte reply. Only 1 counts as success,
               // while 0, or -1 when the connection has closed, gives false.
               bytesRead = sendStream.ReadByte();
               if (bytesRead == 1)
               {
                   return true;
               }
               return false;
           }
           catch
           {
               return false;
           }
       }

       /// <summary>
       /// This returns null both when nothing was received and when the object received is not a
       /// string.
       /// </summary>
       public static string TcpRevString(NetworkStream revStream)
       {
           object obj = TcpRevObject(revStream);
            if (obj == null)
            {
                return null;
            }

            if (obj is String)
            {
                return (String)obj;
            }
            return null;
       }

       public static object TcpRevObject(NetworkStream revStream)
       {
           object obj = null;
           try
           {
               MemoryStream ms = new MemoryStream();
               byte[] buffer = new byte[8];
               revStream.Read(buffer, 0, buffer.Length);
               long fileLength = BitConverter.ToInt64(buffer, 0);
               // A payload announced as larger than 10 MB (10,485,760 bytes) closes the stream
               // without any reply byte. The sender's ReadByte then fails, and TcpSendObject
               // returns false.
               if (fileLength > 1024 * 1024 * 10)
               {
                   revStream.Close();
                   return null;
               }

               byte[] bytes = new byte[bufferSize];
               int bytesRead;
               do
               {
                   bytesRead = revStream.Read(bytes, 0, bufferSize);
                   if (bytesRead == 0)
                   {
                       throw new EndOfStreamException("连接已断开，对象未接收完整。");
                   }
                   ms.Write(bytes, 0, bytesRead);
               } while (ms.Length < fileLength);

               // The reply 1 is sent before deserializing. It tells the sender that the bytes
               // arrived, not that the object was accepted by NetworkBinder.
               revStream.WriteByte(1);
               obj = ToObject(ms);
           }
           catch
           {
               // On failure the method tries to send 0. If the connection is already gone, that
               // write fails too and is ignored.
               try
               {
                   revStream.WriteByte(0);
               }
               catch { }
               obj = null;
           }
           return obj;
       }
       #endregion

       #region 判定与获取文件MD5
       public static bool IsFileTheSame(FileNode file1, FileInfo file2)//判定是否为相同文件
       {
           // Sizes are compared first, so only files of equal length are hashed.
           if (file1.Length != file2.Length)//先比较文件大小 
           {
               return false;
           }
           // The hash is compared with == on strings, so FileNode.MD5 must be in the same
           // uppercase hex form that GetFileMD5 returns. A missing file2 hashes to an empty string
           // and never matches a non-empty MD5.
           if (file1.MD5 == SharedFunction.GetFileMD5(file2.FullName))//再比较文件的MD5
           {
               return true;
           }
           return false;
       }

       public static string GetFileMD5(string fileName)//通过文件名获取文件md5码
       {
           string md5Str = "";
           if (!File.Exists(fileName))
           {
               return string.Empty;
           }
           FileStream fs = new FileStream(fileName, FileMode.Open, FileAccess.Read,
                                          FileShare.Read);
           MD5CryptoServiceProvider md5CSP = new MD5CryptoServiceProvider();
           byte[] md5Byte = md5CSP.ComputeHash(fs);
           fs.Close();
           // BitConverter gives uppercase pairs such as "AB-CD-…". Removing the dashes leaves 32
           // uppercase hex characters.
           md5Str = BitConverter.ToString(md5Byte).Replace("-", "");
           return md5Str;
       }
       #endregion
    }
}
