Imports System.IO, System.Runtime.Serialization.Formatters.Binary, System.Security.Cryptography, System.Net, System.Net.Sockets, System.Convert, System.Text, System.Drawing

Namespace FileSend.FileSysNode

    Public Class FileSystem

        ''' <summary>
        ''' Chunk size in bytes for every transfer and hashing loop here. CommonSendFile and
        ''' TcpSendObject stop sending when a read returns fewer than this many bytes, so the loops
        ''' rely on the source filling each buffer until it reaches its end.
        ''' </summary>
        Private Const bufferSize As Integer = 1000

        ''' <summary>
        ''' 获取文件大小用于显示格式化计算
        ''' </summary>
        ''' <param name="fileLength"></param>
        ''' <param name="pointPostion"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getFileLengthLevel(ByVal fileLength As Long, ByVal pointPostion As Integer) As String
            Dim rtn As String = ""
            Select Case fileLength
                Case Is < 0
                    rtn = "未知"
                Case 0 To 1023
                    rtn = fileLength.ToString("N0") + " B"
                Case 1024 To 1048575
                    rtn = (fileLength / 1024).ToString("N" + pointPostion.ToString()) + " KB"
                Case 1048576 To 1073741823L
                    rtn = (fileLength / 1024 / 1024).ToString("N" + pointPostion.ToString()) + " MB"
                Case Else
                    rtn = (fileLength / 1024 / 1024 / 1024).ToString("N" + pointPostion.ToString()) + " GB"
            End Select

            Return rtn
        End Function

        ''' <summary>
        ''' 创建多级目录支持
        ''' </summary>
        ''' <param name="folderName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CreateMultiFolder(ByVal folderName As String) As Boolean
            Try
                If System.IO.Directory.Exists(folderName) Then
                    Return True
                Else
                    ' Ensures the parent exists first by recursing upward until an existing
                    ' ancestor is reached, then creates each level on the way back down.
                    Dim baseFolder As String = System.IO.Path.GetDirectoryName(folderName)
                    If Not Directory.Exists(baseFolder) Then
                        If Not CreateMultiFolder(baseFolder) Then Return False
                    End If
                    System.IO.Directory.CreateDirectory(folderName)
                    Return True
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function
        ''' <summary>
        ''' 通用发送文件方法
        ''' </summary>
        ''' <param name="newFileName"></param>
        ''' <param name="SendStream"></param>
        ''' <remarks></remarks>
        Public Shared Sub CommonSendFile(ByVal newFileName As String, ByVal SendStream As NetworkStream)
            Dim fs As System.IO.FileStream
            Dim ReadByteCount As Integer
            Dim WriteBuffer(bufferSize - 1) As Byte
            fs = New FileStream(newFileName, FileMode.Open, FileAccess.Read, FileShare.Read, 1024 * 1024)

            Try
                Dim byteFileLength() As Byte

                byteFileLength = System.BitConverter.GetBytes(fs.Length)
                SendStream.Write(byteFileLength, 0, byteFileLength.Length)

                If fs.Length <> 0 Then
                    ' A 2500-byte file is read as 1000, 1000 and 500 bytes, and the short read
                    ' ends the loop. A 2000-byte file needs a third read that returns 0, so an
                    ' empty write ends it.
                    Do
                        ReadByteCount = fs.Read(WriteBuffer, 0, bufferSize)
                        SendStream.Write(WriteBuffer, 0, ReadByteCount)
                    Loop While ReadByteCount = bufferSize
                End If
                frmMain.PushDebugMessage(String.Format("文件 {0} 发送完毕,大小:{1}", newFileName, getFileLengthLevel(fs.Length, 2)))
            Catch ex As Exception
                ' The file is closed on failure and the exception is rethrown, so the caller sees
                ' the transfer error.
                fs.Close()
                Throw
            End Try

            fs.Close()
        End Sub
        ''' <summary>
        ''' 通用接收文件方法
        ''' </summary>
        ''' <param name="newFileName"></param>
        ''' <param name="reciveStream"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function CommonRevFile(ByVal newFileName As String, ByVal reciveStream As NetworkStream) As Boolean
            Dim FileLength As Long
            Dim ReadByteCount As Integer
            Dim fs As FileStream = Nothing
            Dim ByteFileLength(7) As Byte

            reciveStream.Read(ByteFileLength, 0, ByteFileLength.Length)
            FileLength = System.BitConverter.ToInt64(ByteFileLength, 0)
            If Not CreateMultiFolder(System.IO.Path.GetDirectoryName(newFileName)) Then
                Throw New IO.DirectoryNotFoundException("创建多级目录失败！")
            End If
            ' The data is collected in a temporary file and only moved over newFileName after the
            ' full length has arrived. A broken transfer therefore never replaces an existing
            ' target.
            Dim TempFileName = System.IO.Path.GetTempFileName()

            fs = New FileStream(TempFileName, FileMode.Create, FileAccess.Write, FileShare.Write)
            Try
                Dim ReadBuffer(bufferSize - 1) As Byte

                ' ReadTimeout is in milliseconds, so a stalled sender makes Read throw after 10 s
                ' and the method returns False.
                reciveStream.ReadTimeout = 10000 '10秒没有数据自动会抛出超时异常，防止恶意用户不停的连接

                If FileLength <> 0 Then
                    Do
                        ' Each request is capped at the bytes still missing so bytes that follow
                        ' the file on the same stream are not consumed. For example, with
                        ' FileLength 2500 the reads request 1000, 1000, then 500.
                        If FileLength - fs.Position < bufferSize Then
                            ReadByteCount = reciveStream.Read(ReadBuffer, 0, Convert.ToInt32(FileLength - fs.Position))
                        Else
                            ReadByteCount = reciveStream.Read(ReadBuffer, 0, ReadBuffer.Length)
                        End If
                        ' Read returning 0 means the peer closed the connection before the
                        ' announced length arrived.
                        If ReadByteCount = 0 Then Throw New IOException("连接已断开，文件未接收完整。")
                        fs.Write(ReadBuffer, 0, ReadByteCount)

                    Loop While fs.Position < FileLength
                End If
                fs.Flush()
                fs.Close()
                If System.IO.File.Exists(newFileName) Then
                    ' Attributes are reset to Normal first, so a read-only existing file can still
                    ' be deleted and replaced.
                    System.IO.File.SetAttributes(newFileName, FileAttributes.Normal)
                    System.IO.File.Delete(newFileName)
                End If
                System.IO.File.Move(TempFileName, newFileName)
                frmMain.PushDebugMessage(String.Format("文件 {0} 下载完成 文件大小:{1}", newFileName, getFileLengthLevel(FileLength, 2)))
                Return True
            Catch ex As Exception
                frmMain.PushDebugMessage("Error From SharedFunction.CommonRevFile. FileName:" & newFileName & " Message:" & ex.Message)
                If System.IO.File.Exists(TempFileName) Then
                    If fs IsNot Nothing Then fs.Close()
                    System.IO.File.Delete(TempFileName)
                End If
                Return False
            End Try
        End Function
        ''' <summary>
        ''' 通用Object转IO流方法
        ''' </summary>
        ''' <param name="infoObj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ToStream(ByVal infoObj As Object) As MemoryStream
            Dim buffer As New MemoryStream
            Dim binFT As New BinaryFormatter
            Try
                binFT.Serialize(buffer, infoObj)
            Catch ex As Exception
                frmMain.PushDebugMessage("ToStream" & ex.Message)
                Return Nothing
            End Try
            Return buffer
        End Function
        ''' <summary>
        ''' 通用IO流转Object
        ''' </summary>
        ''' <param name="out"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ToObject(ByVal [out] As MemoryStream) As Object
            Dim binFT As New BinaryFormatter
            binFT.Binder = New NetObjectBinder
            Try
                [out].Position = 0
                Return binFT.Deserialize([out])
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' 网络对象只还原对方会发送的类型, 其他类型按读取失败处理(ToObject 返回 Nothing)
        ''' </summary>
        Private Class NetObjectBinder
            Inherits System.Runtime.Serialization.SerializationBinder
            ''' <summary>
            ''' Exact types the binder accepts. Arrays and generic lists are listed separately
            ''' because each is a distinct Type.
            ''' </summary>
            Private Shared ReadOnly AllowedTypes() As Type = {GetType(String), GetType(Long), GetType(Hashtable), GetType(FileNode), GetType(FileNode()), GetType(List(Of FileNode)), _
                GetType(FolderNode), GetType(FolderNode()), GetType(List(Of FolderNode)), GetType(FileAttributes), GetType(DirectoryInfo), GetType(Bitmap), _
                GetType(NormalMsg), GetType(SystemMsg), GetType(frmMain.SelfInfoClass), GetType(frmMain.SelfInfoClass.UDPType)}
            ''' <summary>
            ''' Called for each type named in the serialized data. An unresolvable name gives
            ''' Nothing, which is not in the list, so it is rejected the same way as a disallowed
            ''' type.
            ''' </summary>
            Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
                Dim t As Type = Type.GetType(typeName & ", " & assemblyName)
                If Array.IndexOf(AllowedTypes, t) < 0 Then Throw New System.Runtime.Serialization.SerializationException("不接收的对象类型:" & typeName)
                Return t
            End Function
        End Class
        ''' <summary>
        ''' 通用网络发送对象
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <param name="sendStream"></param>
        ''' <remarks></remarks>
        Public Shared Sub TcpSendObject(ByVal obj As Object, ByVal sendStream As NetworkStream)
            Try
                Dim ms As MemoryStream = Nothing
                ms = ToStream(obj)
                ms.Position = 0

                Dim ObjDataLen As Long = ms.Length

                Dim ByteObjDataLen() As Byte = BitConverter.GetBytes(ObjDataLen)

                sendStream.Write(ByteObjDataLen, 0, ByteObjDataLen.Length)
                Dim iRv As Integer
                Dim ReadBuffer(bufferSize - 1) As Byte
                Do
                    iRv = ms.Read(ReadBuffer, 0, bufferSize)
                    sendStream.Write(ReadBuffer, 0, iRv)
                Loop While iRv = bufferSize
                ' Reply 1 means the receiver read the whole payload. It is sent before
                ' deserialization, so it does not mean the object was accepted by the binder.
                iRv = sendStream.ReadByte()
                If iRv = 1 Then
                    frmMain.PushDebugMessage(String.Format("对象发送成功:类型:{0} 字符串:{1}", obj.GetType().ToString(), obj.ToString()))
                Else
                    frmMain.PushDebugMessage("对象发送失败" & obj.ToString)
                End If
            Catch ex As Exception
                frmMain.PushDebugMessage("对象发送失败." & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' 通用网络读取对象
        ''' </summary>
        ''' <param name="revStream"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function TcpRevObject(ByVal revStream As NetworkStream) As Object
            Try
                Dim ms As New MemoryStream()
                Dim ByteObjDataLen(7) As Byte
                revStream.Read(ByteObjDataLen, 0, ByteObjDataLen.Length)
                Dim ObjDataLen As Long = System.BitConverter.ToInt64(ByteObjDataLen, 0)
                ' Payloads over 100 * 1048576 = 104,857,600 bytes are refused and the stream is
                ' closed before any payload is read.
                If ObjDataLen > 100 * 1048576 Then
                    frmMain.PushDebugMessage(String.Format("接收对象长度 {0} 字节，大于最大长度 {1} ，已拒绝接收!", ObjDataLen, 100 * 1048576))
                    revStream.Close()
                    Return Nothing
                End If
                Dim iRv As Integer
                Dim ReadBuffer(bufferSize - 1) As Byte
                Do
                    iRv = revStream.Read(ReadBuffer, 0, bufferSize)
                    If iRv = 0 Then Throw New IOException("连接已断开，对象未接收完整。")
                    ms.Write(ReadBuffer, 0, iRv)
                Loop While ms.Length < ObjDataLen
                revStream.WriteByte(1)
                Return ToObject(ms)
            Catch ex As Exception
                frmMain.PushDebugMessage("读取对象失败.")
                Try
                    ' The failure byte is best effort, since the connection may already be gone,
                    ' so its own error is ignored.
                    revStream.WriteByte(0)
                Catch
                End Try
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' Tcp发送命令到指定IP和端口
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <param name="remoteIP"></param>
        ''' <param name="remotePort"></param>
        ''' <remarks></remarks>
        Public Shared Sub TcpSendCmd(ByVal cmd As String, ByVal remoteIP As String, ByVal remotePort As Integer)
            Dim tcpEnd As New System.Net.IPEndPoint(IPAddress.Parse(remoteIP), remotePort)
            TcpSendCmd(cmd, tcpEnd)
        End Sub
        ''' <summary>
        ''' Tcp发动命令到指定的终结点
        ''' </summary>
        ''' <param name="cmd"></param>
        ''' <param name="remoteIPEndPoint"></param>
        ''' <remarks></remarks>
        Public Shared Sub TcpSendCmd(ByVal cmd As String, ByVal remoteIPEndPoint As System.Net.IPEndPoint)
            Try
                Dim tC As New TcpClient()
                tC.Connect(remoteIPEndPoint)
                TcpSendObject(cmd, tC.GetStream())
                tC.Close()
            Catch ex As Exception
                frmMain.PushDebugMessage("Error From FileSysNode.FileSystem.TcpSendCmd.原因:" & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' 文件是否相同
        ''' </summary>
        ''' <param name="file1"></param>
        ''' <param name="file2"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function IsFileTheSame(ByVal file1 As FileSendUpdate.UpdateFileNode, ByVal file2 As System.IO.FileInfo) As Boolean
            If file1.Length <> file2.Length Then
                Return False
            End If
            If file1.MD5 = GetFileMD5(file2.FullName) Then
                Return True
            End If
            Return False
        End Function
        ''' <summary>
        ''' 获取文件MD5
        ''' </summary>
        ''' <param name="fileName"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetFileMD5(ByVal fileName As String) As String
            If Not My.Computer.FileSystem.FileExists(fileName) Then
                Return String.Empty
            End If
            Dim FS As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim CP As New MD5CryptoServiceProvider
            Dim buff() As Byte = CP.ComputeHash(FS)
            FS.Close()
            ' BitConverter.ToString gives upper-case pairs such as "AB-CD". Removing the dashes
            ' gives the compact form.
            Return BitConverter.ToString(buff).Replace("-", "")
        End Function
        ''' <summary>
        ''' 获取文件局部MD5
        ''' </summary>
        ''' <param name="fileName"></param>
        ''' <param name="length"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetFileMD5(ByVal fileName As String, ByVal length As Long) As String
            If Not My.Computer.FileSystem.FileExists(fileName) Then
                Return String.Empty
            End If
            Dim FS As New FileStream(fileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim CP As New MD5CryptoServiceProvider
            Dim ReadBuffer(bufferSize - 1) As Byte
            Dim ReadByteCount As Integer
            Do While length > 0 '只计算文件前 length 个字节(断点之前的部分)
                ReadByteCount = FS.Read(ReadBuffer, 0, Convert.ToInt32(Math.Min(bufferSize, length)))
                If ReadByteCount = 0 Then Exit Do
                CP.TransformBlock(ReadBuffer, 0, ReadByteCount, ReadBuffer, 0)
                length -= ReadByteCount
            Loop
            ' TransformFinalBlock with zero bytes finishes the hash after the block loop. CP.Hash
            ' is only available after this call.
            CP.TransformFinalBlock(ReadBuffer, 0, 0)
            Dim buff() As Byte = CP.Hash
            FS.Close()
            Return BitConverter.ToString(buff).Replace("-", "")
        End Function
        ''' <summary>
        ''' 获取某个地址返回的代码
        ''' </summary>
        ''' <param name="URL"></param>
        ''' <param name="TimeOut"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetData(ByRef URL As String, Optional ByRef TimeOut As Integer = 25) As String
            Return GetData(URL, System.Text.Encoding.Default, TimeOut)
        End Function
        ''' <summary>
        ''' 获取某个地址返回的代码
        ''' </summary>
        ''' <param name="URL"></param>
        ''' <param name="strEncoding"></param>
        ''' <param name="TimeOut"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetData(ByRef URL As String, ByVal strEncoding As System.Text.Encoding, Optional ByRef TimeOut As Integer = 25) As String
            Dim CookiesList As New List(Of System.Net.Cookie)
            Dim uri As New Uri(URL)
            Dim i As Integer
            Dim strGetData As String = ""
            Dim WebReq As HttpWebRequest = System.Net.WebRequest.Create(uri)
            WebReq.Method = "GET"
            WebReq.Timeout = TimeOut * 1000
            WebReq.Referer = "http://www.homepage.example"
            If CookiesList.Count > 0 Then
                WebReq.CookieContainer = New System.Net.CookieContainer
                For i = 0 To CookiesList.Count - 1
                    WebReq.CookieContainer.Add(CookiesList(i))
                Next i
            End If
            Dim HttpWResp As HttpWebResponse
            Dim sr As StreamReader
            Dim strError As String
            Try
                HttpWResp = WebReq.GetResponse
                sr = New StreamReader(HttpWResp.GetResponseStream, strEncoding)
                strGetData = sr.ReadToEnd()
                HttpWResp.Close()
            Catch ex As Exception
                strError = ex.Message
            Finally
                HttpWResp = Nothing
            End Try
            Return strGetData
        End Function
        ''' <summary>
        ''' 将可序列化对象序列化为Base64字符串
        ''' </summary>
        ''' <param name="obj"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ToBase64String(ByVal obj As Object) As String
            Try
                Dim ms As New MemoryStream()
                Dim bf As New BinaryFormatter
                bf.Serialize(ms, obj)
                Return Convert.ToBase64String(ms.ToArray())
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function
        ''' <summary>
        ''' 从Base64中获取序列化的变量
        ''' </summary>
        ''' <param name="s"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function FromBase64String(ByVal s As String) As Object
            Try
                Dim bf As New BinaryFormatter
                Dim ms As New MemoryStream(Convert.FromBase64String(s))
                Return bf.Deserialize(ms)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function
        ''' <summary>
        ''' 通过Deep返回一个比srcColor颜色深deep的颜色
        ''' </summary>
        ''' <param name="srcColor"></param>
        ''' <param name="deep"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetDeeperColor(ByVal srcColor As Color, ByVal deep As Single) As Color
            Dim newR As Integer = Convert.ToInt32(srcColor.R * deep)
            Dim newG As Integer = Convert.ToInt32(srcColor.G * deep)
            Dim newB As Integer = Convert.ToInt32(srcColor.B * deep)
            If newR > 255 Then newR = 255
            If newG > 255 Then newG = 255
            If newB > 255 Then newB = 255
            Return Color.FromArgb(newR, newG, newB)
        End Function
        ''' <summary>
        ''' 获取当成时分秒
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function getNowTime() As String
            ' TimeOfDay.ToString starts with "hh:mm:ss", and any fraction follows it. For example,
            ' 14:05:09.1234567 is cut to "14:05:09".
            Return Now.TimeOfDay.ToString.Substring(0, 8)
        End Function
        ''' <summary>
        ''' 获取网络质量
        ''' </summary>
        ''' <param name="newIP"></param>
        ''' <param name="newPort"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetNetworkQuality(ByVal newIP As String, ByVal newPort As Integer) As Integer
            Dim testSocket As TcpClient = New TcpClient
            testSocket.SendTimeout = 5000
            testSocket.ReceiveTimeout = 5000
            Try
                Dim t As DateTime = Now
                testSocket.Connect(Net.IPAddress.Parse(newIP), newPort)
                testSocket.Client.Disconnect(False)
                testSocket.Client.Close()
                Dim ts As TimeSpan = Now - t
                Dim d As Double = ts.TotalMilliseconds
                Dim res As Integer = 0
                Select Case d
                    Case Is < 10 : res = 5
                    Case Is < 50 : res = 4
                    Case Is < 300 : res = 3
                    Case Is < 1000 : res = 2
                    Case Else : res = 1
                End Select
                Return res
            Catch ex As Exception
                Return 0
            End Try

        End Function

    End Class

End Namespace
