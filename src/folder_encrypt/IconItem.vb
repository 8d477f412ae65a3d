Namespace folder_encrypt
Public Class IconItem
    Public Property icon As String
    Public Property indexer As Int32
    Sub New(ByVal i As String, ByVal d As Int32)
        icon = i
        indexer = d
    End Sub
    ''' <summary>
    ''' Without a second argument, indexer is zero.
    ''' </summary>
    Sub New(ByVal i As String)
        indexer = 0
        icon = i
    End Sub
End Class
End Namespace
