Imports System.Data.OleDb
Imports System.IO

Namespace folder_encrypt.Shared
''' <summary>
''' The program's globals, shared by the start and every window.
''' </summary>
Public Module AppState
    '注册表中储存设置的程序名
    Public ReadOnly AppName As String = "folder_encrypt"
    '要加密的文件夹
    Public FolderPath As String = ""
    '要解密的锁文件
    Public FilePath As String = ""
    '程序所在目录（末尾不带分隔符）
    Public ReadOnly AppDir As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    '程序启动时打开的 access 数据库连接
    Public OleDBConnectionObject As OleDbConnection
    Public MainWindow As Main_form

    '路径所在的文件夹
    Public Function GetParentPath(ByVal fpath As String) As String
        Return Path.GetDirectoryName(fpath)
    End Function

    '路径的最后一段
    Public Function GetFileName(ByVal fpath As String) As String
        Return Path.GetFileName(fpath)
    End Function

    '完整路径，空字符串保持为空
    Public Function NormalizePath(ByVal fpath As String) As String
        If fpath = "" Then
            Return ""
        End If
        Return Path.GetFullPath(fpath)
    End Function

    '清除文件属性，以便读取和删除
    Public Sub PrepareFile(ByVal fpath As String)
        File.SetAttributes(fpath, FileAttributes.Normal)
    End Sub

    ''' <summary>
    ''' Stand-in for the registration check: its algorithm is not in these files, so it always
    ''' refuses. It returns a lone NUL character, which no typed or pasted entry holds, and which
    ''' no entry, an empty one included, equals.
    ''' </summary>
    Public Function ComputeCode(ByVal user As String) As String
        Return ChrW(0)
    End Function
End Module
End Namespace
