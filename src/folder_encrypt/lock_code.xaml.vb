Imports System.Data.OleDb
Imports System.IO
Imports System.Windows
Imports folder_encrypt.Resources2
Imports folder_encrypt.[Shared]

Namespace folder_encrypt
''' <summary>
''' Password-entry window that hides the folder in AppState.FolderPath, either by renaming it or by
''' running an external archiver, then records the lock in the database.
''' </summary>
Public Class lock_code
    Public Sub New()
        InitializeComponent()
        ' The combo lists icons numbered 1 to 24, so custom choices never collide with 0 (app
        ' default) or 25 (folder default) chosen in lock_btn_Click.
        Dim icons As List(Of IconItem) = New List(Of IconItem)
        For i As Integer = 1 To 24
            icons.Add(New IconItem(AppState.AppDir & StringTable.GetString(58) & i & StringTable.GetString(74), i))
        Next
        ComboBox1.ItemsSource = icons
        ComboBox1.SelectedIndex = 0
    End Sub
    ''' <summary>
    ''' When the program was started with command-line arguments, End stops the whole process
    ''' instead of returning to a main window.
    ''' </summary>
    Private Sub cancel_btn_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles cancel_btn.Click
        Close()
        If Command() <> "" Then
            End
        End If
    End Sub
    ''' <summary>
    ''' Each validation failure re-enables the button before exiting, so the user can retry.
    ''' </summary>
    Private Sub lock_btn_Click(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles lock_btn.Click
        Dim sqlStr As String
        Dim icon_index As Integer
        Try
            lock_btn.IsEnabled = False
            If Not Directory.Exists(AppState.FolderPath) Then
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
            Dim suffix As String = StringTable.GetString(170)
            ' If no radio button is checked, icon_index stays 0 and the suffix keeps the
            ' app-default value set just above.
            If appdefault_icon.IsChecked = True Then
                icon_index = 0
                suffix = StringTable.GetString(170)
            ElseIf folder_defaulticon.IsChecked = True Then
                icon_index = 25
                suffix = StringTable.GetString(182)
            ElseIf custom_icon.IsChecked = True Then
                ' Reads a property of the selected IconItem by name through late binding, giving a
                ' number from 1 to 24.
                icon_index = CInt(CallByName(ComboBox1.SelectedItem, StringTable.GetString(198), CallType.Get))
                suffix = StringTable.GetString(216) & CStr(icon_index)
            End If
            Dim util As [Until] = New [Until]
            lock_btn.IsEnabled = False
            ' The password is hashed twice, and only this second hash is stored, in the marker
            ' file or the archive.
            Dim password_md5 As String = util.getMd5Hash(pwd1.Password)
            password_md5 = util.getMd5Hash(password_md5)
            ' Strips one trailing separator so that the suffix appends to the folder name itself,
            ' not to a path ending in a separator.
            If Right(AppState.FolderPath, 1) = StringTable.GetString(228) Then
                AppState.FolderPath = Strings.Left(AppState.FolderPath, Len(AppState.FolderPath) - 1)
            End If
            Dim fullPath As String = AppState.NormalizePath(AppState.FolderPath)
            If simple_radio.IsChecked = True Then
                ' Time parts are joined without zero padding, so month 1 with day 12 and month 11
                ' with day 2 both yield "112".
                Dim hiddenName As String = Now.Year & Now.Month & Now.Day & Now.Hour & Now.Minute & Now.Second & StringTable.GetString(234)
                Dim hiddenPath As String = AppState.GetParentPath(fullPath) & StringTable.GetString(228) & hiddenName
                Rename(fullPath, hiddenPath)
                SetAttr(hiddenPath, FileAttribute.Hidden)
                ' Writes the stored hash and the hidden folder's new name beside the original
                ' path, so the folder can be found again later.
                util.writeFile(AppState.FolderPath & suffix, StringTable.GetString(316) & password_md5 & StringTable.GetString(342) & hiddenName, False, False)
            Else
                Me.Visibility = Visibility.Visible
                Dim wait As New WaitForm
                wait.Label1.Content = StringTable.GetString(348)
                wait.Show()
                ' The archive is created in the parent folder and then renamed to the folder path
                ' plus suffix.
                Dim archivePath As String = AppState.NormalizePath(AppState.GetParentPath(AppState.FolderPath)) & StringTable.GetString(404)
                cmdStr = AppState.AppDir & StringTable.GetString(420) & archivePath & StringTable.GetString(438) & pwd1.Password & StringTable.GetString(450) & fullPath & StringTable.GetString(458)
                ' The typed password itself, not the hash, goes into the archiver's command line.
                util.runCmd(cmdStr)
                wait.progress1.Value = 60
                ' The archive's existence is the only success check; if it is missing, the source
                ' folder is left untouched.
                If My.Computer.FileSystem.FileExists(archivePath) Then
                    util.WriteBinaryFile(archivePath, password_md5, False)
                    wait.progress1.Value = 80
                    Rename(archivePath, AppState.FolderPath & suffix)
                    ' Runs a command on the source folder only after the archive has been renamed
                    ' into place.
                    util.runCmd(StringTable.GetString(466) & fullPath)
                    wait.progress1.Value = 100
                    wait.Close()
                Else
                    MsgBox(StringTable.GetString(488))
                    wait.Close()
                End If
            End If
            ' A database failure only shows a message; the folder has already been locked by this
            ' point.
            Try
                Dim todate As String = Format(Date.Now, StringTable.GetString(534))
                sqlStr = StringTable.GetString(576) & AppState.GetFileName(AppState.FolderPath) & StringTable.GetString(706) & Trim(AppState.FolderPath) & StringTable.GetString(706) & CStr(icon_index) & StringTable.GetString(706) & todate & StringTable.GetString(716)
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
            ' Any other exception re-enables the button, so the window stays usable.
            MsgBox(StringTable.GetString(736) & ex.Message)
            lock_btn.IsEnabled = True
        End Try
    End Sub

    Private Sub lock_code_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        ' Without a target folder, the window closes and the process ends.
        If AppState.FolderPath = "" Then
            Close()
            End
        End If
        Title = StringTable.GetString(744) & AppState.FolderPath
    End Sub
End Class
End Namespace
