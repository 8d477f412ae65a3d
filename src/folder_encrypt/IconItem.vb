' Pairs an icon path string with an integer index; both stay public and settable after
' construction.
Namespace folder_encrypt
Public Class IconItem
    Public Property icon As String
    Public Property indexer As Int32
    Sub New(ByVal iconPath As String, ByVal index As Int32)
        icon = iconPath
        indexer = index
    End Sub
    Sub New(ByVal iconPath As String)
        ' The single-argument form sets the index to 0.
        indexer = 0
        icon = iconPath
    End Sub
End Class
End Namespace
