' Carries a folder entry's name, path, icon and time as plain strings, all set together by the
' constructor and left open to later change.
Namespace folder_encrypt
Public Class DataItem
    Public Property fold_name As String
    Public Property fold_path As String
    Public Property fold_icon As String
    Public Property do_time As String

    ''' <summary>
    ''' Arguments come path first, then name, which differs from the property declaration order.
    ''' </summary>
    Sub New(ByVal fpath As String, ByVal fname As String, ByVal ficon As String, ByVal dotime As String)
        fold_path = fpath
        fold_name = fname
        fold_icon = ficon
        do_time = dotime
    End Sub
End Class
End Namespace
