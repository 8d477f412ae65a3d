Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports folder_encrypt
Imports folder_encrypt.[Shared]

Class App
    '数据库表结构：UserData 的列按 Main_form 读取的位置排列；folder_pwd 供完全解锁按路径删除记录
    Private Shared ReadOnly Schema() As String = {
        "CREATE TABLE UserData (row_id COUNTER PRIMARY KEY, fold_name TEXT(255), fold_path TEXT(255), fold_icon TEXT(50), do_time TEXT(50))",
        "CREATE VIEW folder_pwd AS SELECT fold_path AS id FROM UserData"}

    Private Sub Application_Startup(sender As Object, e As StartupEventArgs)
        '打开程序目录下的 access 数据库，不存在则创建
        Dim dbFile As String = AppState.AppDir & Path.DirectorySeparatorChar & "folder_encrypt.mdb"
        Dim connStr As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & dbFile
        ' isNew is read before the catalog is made, so the schema runs only on the start that
        ' created the file; an existing file is opened as it is.
        Dim isNew As Boolean = Not File.Exists(dbFile)
        If isNew Then
            ' Builds the empty .mdb through a late-bound ADOX catalog, so the connection below has
            ' a file to open.
            CreateObject("ADOX.Catalog").Create(connStr)
        End If
        ' The connection is left open in AppState, where the windows reach it.
        AppState.OleDBConnectionObject = New OleDbConnection(connStr)
        AppState.OleDBConnectionObject.Open()
        If isNew Then
            For Each sql As String In Schema
                ' The statements run in array order, and the view must follow the table because it
                ' selects from UserData.
                Call New OleDbCommand(sql, AppState.OleDBConnectionObject).ExecuteNonQuery()
            Next
        End If

        '无参数：主窗口；文件夹：加密；锁文件：解密
        If e.Args.Length = 0 Then
            ' Only the first argument is read; with none, the main window opens.
            AppState.MainWindow = New Main_form()
            AppState.MainWindow.Show()
        ElseIf Directory.Exists(e.Args(0)) Then
            AppState.FolderPath = e.Args(0)
            Call New lock_code().Show()
        Else
            ' Any argument that is not an existing directory, a path that does not exist included,
            ' goes to the unlock window as a lock file.
            AppState.FilePath = e.Args(0)
            Call New unlock_code().Show()
        End If
    End Sub
End Class
