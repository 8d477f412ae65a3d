Imports System.Windows

Namespace folder_encrypt
Partial Public Class regrom_mem
    ''' <summary>
    ''' Ansi marshals all three arguments as single-byte strings, and callers compare the returned
    ''' string against "pass" exactly.
    ''' </summary>
    Private Declare Ansi Function check_grant Lib "grant.dll" (ByVal key As String, ByVal lo As String, ByVal uin As String) As String

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Button_Click(d As Object, i As RoutedEventArgs) Handles reg_btn.Click
        Dim s As String = ""
        Dim t As Long
        s = CStr([Shared].AppState.ComputeCode(Text1.Text))

        ' This is an exact string comparison, and on any mismatch no setting is written.
        If Text2.Text = s Then
            SaveSetting(CStr([Shared].AppState.AppName), Resources2.StringTable.GetString(2584), Resources2.StringTable.GetString(2610), Resources2.StringTable.GetString(2620))
            SaveSetting(CStr([Shared].AppState.AppName), Resources2.StringTable.GetString(2584), Resources2.StringTable.GetString(2694), Text1.Text)
            SaveSetting(CStr([Shared].AppState.AppName), Resources2.StringTable.GetString(2584), Resources2.StringTable.GetString(2700), s)
            t = New Until().getCurrentUnixTime()
            ' The time is stored as a decimal string, under the same key that check_reg updates.
            SaveSetting(CStr([Shared].AppState.AppName), Resources2.StringTable.GetString(2584), Resources2.StringTable.GetString(2706), CStr(t))
            MsgBox("注册成功")
            ' End follows Close, so the whole process terminates rather than returning to another
            ' window.
            Me.Close()
            End
        Else
            MsgBox("没有授权信息", MsgBoxStyle.Exclamation)
        End If
    End Sub

    Public Function check_reg(username As String, userkey As String) As Boolean
        Dim t As Long
        ' Any reply other than exactly "pass", including an empty string, fails and leaves the
        ' settings unchanged.
        If check_grant(userkey, "", username) <> "pass" Then
            Return False
        Else
            t = New Until().getCurrentUnixTime()
            SaveSetting(CStr([Shared].AppState.AppName), Resources2.StringTable.GetString(2584), Resources2.StringTable.GetString(2706), CStr(t))
            Return True
        End If
    End Function

    Private Sub Window_Loaded(d As Object, i As RoutedEventArgs) Handles Me.Loaded
        Label1.Content = "osted.eng.red"
    End Sub

    Private Sub cancel_btn_Click(d As Object, i As RoutedEventArgs) Handles cancel_btn.Click
        Me.Close()

    End Sub

End Class
End Namespace
