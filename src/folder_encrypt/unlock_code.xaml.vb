Imports Microsoft.VisualBasic.FileIO
Imports System.IO
Imports System.Security.Cryptography
Imports Microsoft.Win32
Imports System.Windows
Imports System.Windows.Threading
Imports System.Data.OleDb

Namespace folder_encrypt
Public Class unlock_code

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Disables the button at once and re-enables it on every early exit and in the Catch, so it
    ''' stays disabled only after a successful unlock. The entered password is run through
    ''' getMd5Hash twice, and both unlock paths compare against that double hash.
    ''' </summary>
    Private Sub deloc_click(sender As Object, e As RoutedEventArgs) Handles deloc_btn.Click
        Try
            Me.deloc_btn.IsEnabled = False
            Dim da As Until = New Until()
            [Shared].AppState.FilePath = Trim([Shared].AppState.FilePath)
            If Me.entry_pwd.Password = "" Then
                MsgBox("", vbOKOnly)
                Me.deloc_btn.IsEnabled = True
                Exit Sub
            End If

            '获取删除秘钥信息
            Dim pwd_str As String = da.getMd5Hash(Me.entry_pwd.Password)
            pwd_str = da.getMd5Hash(pwd_str)

            ' Files under 5 * 1024 = 5120 bytes are read as a text lock record. A 5119-byte file
            ' takes this branch, while a 5120-byte file goes straight to unlock_file.
            If (New FileInfo([Shared].AppState.FilePath)).Length < (5 * 1024) Then
                Dim lock_text As String = da.readFile([Shared].AppState.FilePath, False)
                If InStr(lock_text, "") > 0 Then
                    Dim pwd_info() As String = Split(lock_text, "\")
                    ' UBound = 2 means the backslash split gave exactly three fields. For example,
                    ' "x\h\dir" gives index 1 "h", which is compared with the hash, and index 2
                    ' "dir", which names the folder beside the lock file.
                    If UBound(pwd_info) = 2 Then
                        ' Both sides are trimmed, so spaces around the stored hash still match.
                        If Trim(pwd_info(1)) = Trim(pwd_str) Then
                            '移除只读隐藏属性
                            SetAttr(Trim([Shared].AppState.GetParentPath([Shared].AppState.FilePath) & "" & Trim(pwd_info(2))), vbNormal)

                            ' Rename runs before Kill. If the rename throws, the Catch is reached
                            ' and the lock file is kept.
                            If Me.full_delock.IsChecked Then
                                '完全解锁，则恢复到上级目录，不恢复主目录
                                Rename(Trim([Shared].AppState.GetParentPath([Shared].AppState.FilePath) & "" & Trim(pwd_info(2))), Strings.Left([Shared].AppState.FilePath, InStr([Shared].AppState.FilePath, "") - 1))
                                Kill([Shared].AppState.FilePath)
                            Else
                                '临时解锁，只复制到恢复目录中
                                da.DeleteFolder([Shared].AppState.AppDir & "")
                                da.CreateFolder([Shared].AppState.AppDir & "")
                                My.Computer.FileSystem.CopyDirectory(Trim([Shared].AppState.GetParentPath([Shared].AppState.FilePath) & "" & Trim(pwd_info(2))), [Shared].AppState.AppDir & "" & Strings.Left([Shared].AppState.GetFileName([Shared].AppState.FilePath), InStr([Shared].AppState.GetFileName([Shared].AppState.FilePath), "") - 1))
                                SetAttr(Trim([Shared].AppState.GetParentPath([Shared].AppState.FilePath) & "" & Trim(pwd_info(2))), FileAttribute.Hidden)
                            End If
                        Else
                            MsgBox("无效的密匙解锁！", vbInformation)
                            Me.deloc_btn.IsEnabled = True
                            Exit Sub
                        End If
                    Else
                        MsgBox("无效的主目录", vbInformation)
                        Me.deloc_btn.IsEnabled = True
                        Exit Sub
                    End If
                ElseIf Not unlock_file(pwd_str, [Shared].AppState.FilePath, Me.tmp_delock.IsChecked.Value) Then
                    Me.deloc_btn.IsEnabled = True
                    Exit Sub
                End If
            ElseIf Not unlock_file(pwd_str, [Shared].AppState.FilePath, Me.tmp_delock.IsChecked.Value) Then
                Me.deloc_btn.IsEnabled = True
                Exit Sub
            End If

            ' Only a full unlock removes the cached row. OleDb binds "?" by position, so the order
            ' of Parameters matters, not the "@id" name.
            If Me.full_delock.IsChecked Then
                Dim tmp_path As String = Strings.Left([Shared].AppState.FilePath, InStr([Shared].AppState.FilePath, "") - 1)

                '删除密码缓存
                Dim sql_cmd As String = "DELETE FROM folder_pwd WHERE id=?"
                Dim cmd As OleDbCommand = New OleDbCommand
                cmd.Connection = [Shared].AppState.OleDBConnectionObject
                cmd.CommandText = sql_cmd
                cmd.Parameters.AddWithValue("@id", Trim(tmp_path))
                cmd.ExecuteNonQuery()
            Else
                ' After a temporary unlock, Explorer opens on AppDir, where the copy was placed.
                Process.Start("explorer.exe", Trim([Shared].AppState.AppDir & ""))
            End If

            ' When started with command-line arguments, the process ends after closing. Otherwise
            ' the main window is called late-bound through CallByName.
            Me.Close()
            '判断程序是否已经开启
            If Command() <> "" Then
                End
            End If
            CallByName([Shared].AppState.MainWindow, "", CallType.Method)
        Catch ex As Exception
            MsgBox(ex.Message)
            '恢复按钮，允许再次按下
            Me.deloc_btn.IsEnabled = True
            Exit Sub
        End Try
    End Sub

    '解锁成功返回 True；密码错误或出错返回 False，调用方不再删除记录
    Private Function unlock_file(pwd_hash As String, file_path As String, is_tmp As Boolean) As Boolean
        ' PrepareFile and NormalizePath run before the stored hash is read, so getFilePwd and
        ' every later step use the normalised path. A wrong password returns before the wait form
        ' is shown.
        Dim da As Until = New Until()
        Dim wait_form As WaitForm = New WaitForm()
        Try
            [Shared].AppState.PrepareFile(file_path)
            file_path = [Shared].AppState.NormalizePath(file_path)
            Dim file_pwd As String = da.getFilePwd(file_path)
            ' The comparison is exact, with no Trim, unlike the lock-record path.
            If pwd_hash <> file_pwd Then
                MsgBox("无效的密匙解锁！", vbOKOnly)
                Return False
            End If
            wait_form.Label1.Content = ""
            wait_form.Show()

            da.RemoveFilePwd(file_path, file_path & "")
            wait_form.progress1.Value = 30
            Dim parent_dir As String = [Shared].AppState.GetParentPath(file_path)

            Dim run_str As String
            ' Temporary mode empties and recreates AppDir and sends the output there. Full mode
            ' sends it to the file's parent directory.
            If is_tmp Then
                '临时解锁，只复制到恢复目录中
                da.DeleteFolder([Shared].AppState.AppDir & "")
                da.CreateFolder([Shared].AppState.AppDir & "")
                ' The command string is given the typed password itself, not its hash.
                run_str = [Shared].AppState.AppDir & "" & file_path & "" & "" & Me.entry_pwd.Password & "" & [Shared].AppState.AppDir & ""
            Else
                run_str = [Shared].AppState.AppDir & "" & file_path & "" & "" & Me.entry_pwd.Password & "" & parent_dir & ""
            End If
            da.runCmd(run_str)
            wait_form.progress1.Value = 90

            ' Cleanup runs only after runCmd returns. The original file is deleted only in full
            ' mode and only if its parent directory still exists.
            Kill(file_path & "")
            If Not is_tmp Then
                If Directory.Exists(parent_dir) Then
                    Kill(file_path)
                End If
            End If
            wait_form.progress1.Value = 100
            wait_form.Close()
            Return True
        Catch ex As Exception
            ' Any exception shows its message, closes the wait form and returns False, so
            ' deloc_click re-enables its button.
            MsgBox(ex.Message)
            wait_form.Close()
            Return False
        End Try
    End Function

    Private Sub cancel_click(sender As Object, e As RoutedEventArgs) Handles cancel_btn.Click
        Me.Close()
        ' This uses the same rule as after a successful unlock: a command-line launch ends the
        ' whole process.
        If Command() <> "" Then
            End
        End If
    End Sub

    Private Sub unlock_code_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Without a target path the window closes and the program ends, so the title line never
        ' runs on an empty path.
        If [Shared].AppState.FilePath = "" Then
            Me.Close()
            End
        End If
        '初始化标题栏
        Me.Title = "" & Strings.Left([Shared].AppState.FilePath, InStr([Shared].AppState.FilePath, "") - 1)
    End Sub
End Class
End Namespace
