Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace folder_encrypt
''' <summary>
''' Provides helpers for a folder-encryption tool: MD5 hex hashing and comparison, a seconds
''' timestamp, guarded file and folder deletion and creation, running a cmd command and capturing
''' its output, DES string encryption to Base64 and back, default-encoding text file I/O, and
''' handling of a 32-byte trailer on a file. WriteBinaryFile appends a string to the end of a file,
''' getFilePwd reads the last 32 bytes back as ASCII, and RemoveFilePwd copies everything except
''' those 32 bytes to another file. These three only agree when the appended string encodes to
''' exactly 32 bytes, such as the 32-character hex string from getMd5Hash. EncryptDes and DecryptDes
''' are Shared, and the other members need an instance.
''' </summary>
Public Class Until
    '获取MD5值
    Public Function getMd5Hash(ByVal input As String) As String
        Dim md5Hash As MD5 = New MD5CryptoServiceProvider()
        '将字符串转换成字节数组
        Dim data() As Byte = md5Hash.ComputeHash(Encoding.Default.GetBytes(input))
        Dim sBuilder As New StringBuilder()
        ' Each of the 16 MD5 bytes becomes two lowercase hex digits, giving 32 characters. For
        ' example, byte 10 becomes "0a".
        For i As Integer = 0 To data.Length - 1
            sBuilder.Append(data(i).ToString("x2"))
        Next
        Return sBuilder.ToString()
    End Function
    '验证MD5值
    Public Function verifyMd5Hash(ByVal input As String, ByVal hash As String) As Boolean
        'md5哈希值
        Dim hashOfInput As String = getMd5Hash(input) 'input经过MD5转换后的哈希值
        '哈希值是否一致
        Dim comparer As StringComparer = StringComparer.OrdinalIgnoreCase
        ' The ordinal case-insensitive compare lets an uppercase hex hash match the lowercase
        ' output of getMd5Hash.
        If 0 = comparer.Compare(hashOfInput, hash) Then
            Return True
        Else
            Return False
        End If
    End Function

    '获取当前时间（秒时间戳）
    Public Function getCurrentUnixTime() As Long
        ' DateDiff with "s" gives whole seconds elapsed from the parsed start string to the local
        ' Now.
        Return DateDiff("s", "1970-1-1 08:00:00", Now())
    End Function

    '删除文件
    Public Sub DeleteFile(ByVal fpath As String)
        If File.Exists(fpath) Then
            File.Delete(fpath)
        End If
    End Sub

    '删除文件夹
    Public Sub DeleteFolder(ByVal folder As String)
        If Directory.Exists(folder) Then
            ' Passing True deletes the contents recursively; a non-empty folder would otherwise
            ' throw.
            Directory.Delete(folder, True)
        End If
    End Sub

    '创建文件夹
    Public Sub CreateFolder(ByVal folder As String)
        If Not Directory.Exists(folder) Then
            Directory.CreateDirectory(folder)
        End If
    End Sub

    '执行cmd命令行
    Public Function runCmd(ByVal strCMD As String) As String
        Dim info As New System.Diagnostics.ProcessStartInfo("cmd.exe") '初始化进程
        '启动信息
        info.Arguments = " /c " & strCMD
        info.RedirectStandardError = True '启用错误输出
        info.RedirectStandardOutput = True '启用cmd输出
        ' Redirecting the output streams requires UseShellExecute to be False.
        info.UseShellExecute = False '不使用操作系统shell运行
        info.CreateNoWindow = True '不弹出cmd窗品
        info.WindowStyle = ProcessWindowStyle.Hidden '隐藏新打开的窗体
        '开始
        Dim ps As System.Diagnostics.Process = Process.Start(info) '启动进程
        Dim errorTask = ps.StandardError.ReadToEndAsync() '同时读取错误信息，免得两个管道互相等待
        Dim strOutput As String = ps.StandardOutput.ReadToEnd() '读取所有信息
        Dim strErrorput As String = errorTask.Result '读取错误信息
        ps.WaitForExit() '进程等待
        ' Standard output wins when it has any text. Error text is returned only when standard
        ' output is empty, and "" is returned when both are empty.
        If strOutput.Length = 0 Then '如果没有输出信息
            If strErrorput.Length = 0 Then
                Return ""
            Else
                Return strErrorput
            End If
        Else
            Return strOutput
        End If
    End Function

    'DES加密
    Public Shared Function EncryptDes(ByVal SourceStr As String, Optional ByVal myKey As String = "K8i$m152", Optional ByVal myIV As String = "8956kopl") As String '字符串变量
        Dim provider As DESCryptoServiceProvider '定义一个对象
        provider = New DESCryptoServiceProvider() '初始化对象
        ' DES needs an 8-byte key and IV. Eight ASCII characters encode to 8 UTF-8 bytes, and any
        ' other length makes the setter throw.
        provider.Key = Encoding.UTF8.GetBytes(myKey)
        provider.IV = Encoding.UTF8.GetBytes(myIV)
        Dim stream As New MemoryStream() '初始化内存流对象,创建一个内存流
        Dim coder As New CryptoStream(stream, provider.CreateEncryptor, CryptoStreamMode.Write) '初始化CryptoStream对象(使用加密流)
        Dim write As New StreamWriter(coder) '初始化写流（创建一个写流）
        write.Write(SourceStr) '写入内容到流
        ' The writer is flushed first so its buffered text reaches the CryptoStream.
        ' FlushFinalBlock then pads and writes the last block, and without it the final block
        ' would be missing from the output.
        write.Flush() '把当前写入器缓冲区的数据全部输出
        coder.FlushFinalBlock() '把所有内存的数据全部写入
        stream.Flush() '把缓冲区所有数据到流
        ' GetBuffer can be longer than the data written, so only Length bytes are encoded.
        Return Convert.ToBase64String(stream.GetBuffer, 0, CInt(stream.Length))
    End Function

    'DES解密
    Public Shared Function DecryptDes(ByVal SourceStr As String, Optional ByVal myKey As String = "K8i$m152", Optional ByVal myIV As String = "8956kopl") As String
        Dim outDes As String
        Dim provider As DESCryptoServiceProvider
        Dim buffer As Byte() '定义字节组
        Dim stream As MemoryStream
        Dim coderd As CryptoStream
        Dim sr As StreamReader
        ' A null or empty input is returned unchanged without decrypting.
        If Not (String.IsNullOrEmpty(SourceStr)) Then
            If (SourceStr = "") Then
                Return SourceStr
            Else
                provider = New DESCryptoServiceProvider() '初始化对象
                provider.Key = Encoding.UTF8.GetBytes(myKey)
                provider.IV = Encoding.UTF8.GetBytes(myIV)
                ' Invalid Base64 input, or a key or IV that does not match the encryption, raises
                ' an exception that reaches the caller.
                buffer = Convert.FromBase64String(SourceStr) '将源字符串转换为字节组,并根据base64编码将指定的Unicode 字符串的值存储到等效的 8 位无符号整数的数组。
                stream = New MemoryStream(buffer) '初始化内存流方法
                coderd = New CryptoStream(stream, provider.CreateDecryptor(), CryptoStreamMode.Read) '(使用解密流)
                ' The reader's default UTF-8 decoding matches the StreamWriter default used in
                ' EncryptDes.
                sr = New StreamReader(coderd)
                outDes = sr.ReadToEnd() '读取任何字符到流底部
                Return outDes
            End If
        Else
            Return SourceStr
        End If
    End Function

    '读文件 
    Public Function readFile(ByVal path As String, Optional ByVal encode As Boolean = False) As String
        Dim sw As StreamReader = New StreamReader(path, Encoding.Default) '流读取对象
        Dim readString = sw.ReadToEnd() '从流中读取所有文本，并创建一个存储该文本的字符串对象
        sw.Close() '关闭流
        Return readString
    End Function

    '写文件
    Public Function writeFile(ByVal path As String, ByVal content As String, Optional ByVal encode As Boolean = False, Optional ByVal model As Boolean = False) As Object
        Try
            ' model is the append flag: True appends and False overwrites. The result is a boxed
            ' Boolean, and any exception gives False.
            Dim sw As StreamWriter = New StreamWriter(path, model, Encoding.Default) '流写入对象
            sw.Write(content) '向流中写入内容
            sw.Close() '关闭流
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '添加二进制文件附加数据（默认在末尾追加）
    Public Function WriteBinaryFile(ByVal file_path As String, ByVal add_data As String, Optional ByVal model As Boolean = False) As Boolean
        Dim fs As FileStream
        Try
            ' With model True a missing file is created. Otherwise the file must already exist,
            ' and a missing file ends in the catch with False.
            Dim fileModel = IIf(model, FileMode.OpenOrCreate, FileMode.Open)
            fs = New FileStream(file_path, fileModel) '定义文件流对象: (filePath, fileModel)
            Dim bw As BinaryWriter = New BinaryWriter(fs) '定义二进制文件写入对象
            bw.BaseStream.Seek(0, SeekOrigin.End) '设置写入文件的指针位置（末尾）
            ' The char array is written by BinaryWriter's default UTF-8 encoding, so 32 hex
            ' characters add exactly 32 bytes.
            bw.Write(add_data.ToCharArray()) '写入附加内容（不带长度前缀，RemoveFilePwd 才能去掉全部）
            fs.Close() '关闭文件流对象
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '删除二进制文件末尾32位的字符串(文件密码)
    Public Sub RemoveFilePwd(ByVal source As String, ByVal target As String)
        Dim fs As FileStream = New FileStream(source, FileMode.Open, FileAccess.Read)
        ' FileMode.Create truncates an existing target file.
        Dim targetfs As FileStream = New FileStream(target, FileMode.Create, FileAccess.Write)
        Dim br As BinaryReader = New BinaryReader(fs)
        Dim bw As BinaryWriter = New BinaryWriter(targetfs)
        br.BaseStream.Seek(0, SeekOrigin.Begin)
        bw.BaseStream.Seek(0, SeekOrigin.End)
        ' For a 1000-byte source, endLong is 968, so bytes 0 to 967 are copied. A source shorter
        ' than 32 bytes gives a negative bound and an empty target.
        Dim endLong = br.BaseStream.Length - 32
        While br.BaseStream.Position < endLong
            bw.Write(br.ReadByte()) '写入文件 '顺序读取时readByte会自动后移一位
        End While
        br.Close()
        bw.Close()
    End Sub

    '获取二进制文件末尾32位的字符串(密码)
    Public Function getFilePwd(ByVal source As String) As String
        Dim result As String
        Dim fs As FileStream = Nothing
        Try
            fs = New FileStream(source, FileMode.Open, FileAccess.Read)
            Dim br As BinaryReader = New BinaryReader(fs)
            ' If the file is shorter than 32 bytes, the seek lands before the start and throws, so
            ' "" is returned.
            br.BaseStream.Seek(-32, SeekOrigin.End) '倒数32位
            Dim strBottom() As Byte = br.ReadBytes(32)
            result = Encoding.ASCII.GetString(strBottom) '编码
            br.Close()
            Return result
        Catch ex As Exception
            ' The stream is closed here because on the error path br.Close is never reached.
            If fs IsNot Nothing Then fs.Close()
            Return ""
        End Try
    End Function
End Class
End Namespace
