' Main window of the folder lock tool: it sets its title from a saved registry setting and refills
' its list from the UserData table each time it is activated. It passes work to the other windows
' through shared AppState fields. Locking stores the chosen folder in AppState.FolderPath before
' opening lock_code, and unlocking builds AppState.FilePath from the selected row before opening
' unlock_code. The shared OleDb connection is closed on unload.
Imports System
Imports System.Data.OleDb
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports Microsoft.VisualBasic.CompilerServices
Imports System.Diagnostics

Namespace folder_encrypt
Partial Public Class Main_form
    Inherits Window
    Private Sub Main_form_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        '读取注册表文件储存的项目地址
        Dim savedKey As String = Trim(GetSetting([Shared].AppState.AppName, "Setting", "Key", ""))
        ' In VB an empty string compares equal to Nothing, so a missing setting and a blank one
        ' both show the register prompt.
        If savedKey = Nothing Then
            Me.Title = "请先注册目标文件夹"
        Else
            Me.Title = "文件夹加密锁"
        End If
    End Sub
    Private Sub ListView1_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles ListView1.MouseDoubleClick
        UnlockSelectedFolder()
    End Sub
    Private Sub Lock_btn_Click(sender As Object, e As RoutedEventArgs) Handles Lock_btn.Click
        Try
            ' 创建 FolderBrowserDialog 实例
            Dim folderDialog As New System.Windows.Forms.FolderBrowserDialog()
            folderDialog.Description = "请选择一个文件夹"
            folderDialog.ShowNewFolderButton = False
            ' 显示对话框
            folderDialog.ShowDialog()
            ' The dialog result is not checked, so a cancel is caught only by the empty-path test
            ' below; NormalizePath must return an empty string for an empty selection.
            [Shared].AppState.FolderPath = [Shared].AppState.NormalizePath(folderDialog.SelectedPath)
            ' 文件夹路径不为空，继续执行逻辑
            If [Shared].AppState.FolderPath <> "" Then
                Dim lockWindow As New lock_code()
                ' The window is shown non-modally, so this handler returns while the lock window
                ' is still open.
                lockWindow.Show()
            End If
        Catch ex As Exception
            MsgBox(ex.Message) ' 捕获并显示任何异常消息
        End Try
    End Sub
    Private Sub Unlock_btn_Click(sender As Object, e As RoutedEventArgs) Handles Unlock_btn.Click
        UnlockSelectedFolder()
    End Sub
    ''' <summary>
    ''' Opens unlock_code on the selected folder's lock file: its path followed by the suffix that
    ''' lock_code picks for the recorded icon setting.
    ''' </summary>
    Private Sub UnlockSelectedFolder()
        Dim item As DataItem = TryCast(ListView1.SelectedItem, DataItem)
        If item Is Nothing Then
            Exit Sub
        End If
        Dim suffix As String
        ' For example, "0" takes string 170 and "25" takes string 182, while "7" takes string 216
        ' with "7" added after it.
        If item.fold_icon = "0" Then
            suffix = Resources2.StringTable.GetString(170)
        ElseIf item.fold_icon = "25" Then
            suffix = Resources2.StringTable.GetString(182)
        Else
            suffix = Resources2.StringTable.GetString(216) & item.fold_icon
        End If
        ' The path and suffix are joined with no separator, so any separator must be part of the
        ' suffix.
        [Shared].AppState.FilePath = item.fold_path & suffix
        Dim unlockWindow As New unlock_code()
        unlockWindow.Show()
    End Sub
    Private Sub Reg_btn_Click(sender As Object, e As RoutedEventArgs) Handles Reg_btn.Click
        Dim regrom As New regrom_mem()
        regrom.Show()
    End Sub
    Private Sub Autor_btn_Click(sender As Object, e As RoutedEventArgs) Handles Autor_btn.Click
        '跳转作者链接
        Dim link_url As String = "https://author.example/"
        Process.Start(link_url)
    End Sub
    ''' <summary>
    ''' After the connection is closed and set to Nothing, other windows that use the shared
    ''' connection will find it gone.
    ''' </summary>
    Private Sub Main_Form_Unloaded(sender As Object, e As RoutedEventArgs) Handles Me.Unloaded
        'access数据库
        [Shared].AppState.OleDBConnectionObject.Close()
        [Shared].AppState.OleDBConnectionObject = Nothing
    End Sub
    ''' <summary>
    ''' The list is rebuilt on every activation, so changes to the table made while another window
    ''' was active show up when focus returns.
    ''' </summary>
    Private Sub Main_Form_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        '设置内容宽度
        ListView1.Width = Me.Width
        '使用 OleDbDataAdapter 读取数据
        Dim adapter As New OleDbDataAdapter("SELECT * FROM UserData", [Shared].AppState.OleDBConnectionObject)
        ' 创建一个 DataSet 用于存储数据
        Dim userDataSet As New DataSet()
        ' 使用 Fill 方法将数据填充到 DataSet 中
        adapter.Fill(userDataSet, "UserData")
        '先把listview清空
        ListView1.Items.Clear()
        If userDataSet.Tables.Count > 0 Then
            For i As Integer = 0 To userDataSet.Tables(0).Rows.Count - 1
                Dim row As DataRow = userDataSet.Tables(0).Rows(i)
                ' SELECT * makes the values depend on column order: column 2 is passed first, then
                ' 1, 3 and 4, and column 0 is not used.
                ListView1.Items.Add(New DataItem(row.ItemArray(2).ToString(), row.ItemArray(1).ToString(), row.ItemArray(3).ToString(), row.ItemArray(4).ToString()))
            Next i
        End If
    End Sub


End Class
End Namespace
