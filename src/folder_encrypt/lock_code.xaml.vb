Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports folder_encrypt.Resources2
Imports folder_encrypt.[Shared]

Namespace folder_encrypt
Public Class lock_code
    Public Sub New()
        InitializeComponent()
        Dim lis As List(Of IconItem) = New List(Of IconItem)
        Dim temp As IconItem
        For i As Integer = 1 To 24
            temp = New IconItem(CStr(AppState.AppDir & StringTable.GetString(58) & i & StringTable.GetString(74)), i)
            lis.Add(temp)
        Next
        ComboBox1.ItemsSource = lis
        ComboBox1.SelectedIndex = 0
    End Sub
    Private Sub cancel_btn_Click(ByVal d As Object, ByVal i As RoutedEventArgs) Handles cancel_btn.Click
        Close()
        If Command() <> "" Then
            End
        End If
    End Sub
    Private Sub lock_btn_Click(ByVal d As Object, ByVal i As RoutedEventArgs) Handles lock_btn.Click
        Dim sqlStr As String
        Dim icon_index As Integer
        Try
            lock_btn.IsEnabled = False
            If Not Directory.Exists(AppState.file_path) Then
                MsgBox(StringTable.GetString(86))
                lock_btn.IsEnabled = True
                Exit Sub
            End If
            If pwd1.Password = "" Or pwd2.Password = "" Then
                MsgBox(StringTable.GetString(124))
                lock_btn.IsEnabled = True
                Exit Sub
            End If
            If pwd1.Password <> pwd2.Password Then
                MsgBox(StringTable.GetString(146) & pwd1.Password, MsgBoxStyle.Information)
                lock_btn.IsEnabled = True
                Exit Sub
            End If
            Dim cmdStr As String
            Dim passwordstr As String = StringTable.GetString(170)
            If appdefault_icon.IsChecked = True Then
                icon_index = 0
                passwordstr = StringTable.GetString(170)
            ElseIf folder_defaulticon.IsChecked = True Then
                icon_index = 25
                passwordstr = StringTable.GetString(182)
            ElseIf custom_icon.IsChecked = True Then
                icon_index = CInt(CallByName(ComboBox1.SelectedItem, StringTable.GetString(198), CallType.Get))
                passwordstr = StringTable.GetString(216) & CStr(icon_index)
            End If
            Dim util As [Until] = New [Until]
            lock_btn.IsEnabled = False
            Dim password_md5 As String = util.getMd5Hash(pwd1.Password)
            password_md5 = util.getMd5Hash(password_md5)
            If Right(AppState.file_path, 1) = StringTable.GetString(228) Then
                AppState.file_path = Strings.Left(AppState.file_path, Len(AppState.file_path) - 1)
            End If
            Dim flolderName As String = AppState.NormalizePath(AppState.file_path)
            If simple_radio.IsChecked = True Then
                Dim kk As String = Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & StringTable.GetString(234)
                Dim newfloder As String = AppState.GetParentPath(flolderName) & StringTable.GetString(228) & kk
                Rename(flolderName, newfloder)
                SetAttr(AppState.GetParentPath(flolderName) & StringTable.GetString(228) & kk, FileAttribute.Hidden)
                util.writeFile(AppState.file_path & passwordstr, StringTable.GetString(316) & password_md5 & StringTable.GetString(342) & kk, False, False)
            Else
                Me.Visibility = Visibility.Visible
                Dim wait As New WaitForm
                wait.Label1.Content = StringTable.GetString(348)
                wait.Show()
                Dim txt_location As String = AppState.NormalizePath(AppState.GetParentPath(AppState.file_path)) & StringTable.GetString(404)
                cmdStr = CStr(AppState.AppDir & StringTable.GetString(420) & txt_location & StringTable.GetString(438) & pwd1.Password & StringTable.GetString(450) & flolderName & StringTable.GetString(458))
                util.runCmd(cmdStr)
                wait.progress1.Value = 60
                If My.Computer.FileSystem.FileExists(txt_location) Then
                    util.WriteBinaryFile(txt_location, password_md5, False)
                    wait.progress1.Value = 80
                    Rename(txt_location, AppState.file_path & passwordstr)
                    util.runCmd(StringTable.GetString(466) & flolderName)
                    wait.progress1.Value = 100
                    wait.Close()
                Else
                    MsgBox(StringTable.GetString(488))
                    wait.Close()
                End If
            End If
            Try
                Dim todate As String = Format(Date.Now, StringTable.GetString(534))
                sqlStr = StringTable.GetString(576) & AppState.GetFileName(AppState.file_path) & StringTable.GetString(706) & Trim(AppState.file_path) & StringTable.GetString(706) & CStr(icon_index) & StringTable.GetString(706) & todate & StringTable.GetString(716)
                Dim com As New OleDb.OleDbCommand
                com.Connection = AppState.OleDBConnectionObject
                com.CommandText = sqlStr
                com.ExecuteNonQuery()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Close()
            If Command() <> "" Then
                End
            Else
                CallByName(AppState.MainWindow, StringTable.GetString(724), CallType.Method)
            End If


        Catch ex As Exception
            MsgBox(StringTable.GetString(736) & ex.Message)
            lock_btn.IsEnabled = True
        End Try
    End Sub

    Private Sub lock_code_Loaded(ByVal d As Object, ByVal i As RoutedEventArgs) Handles Me.Loaded
        If AppState.file_path = "" Then
            Close()
            End
        End If
        Title = StringTable.GetString(744) & AppState.file_path
    End Sub
End Class
End Namespace
