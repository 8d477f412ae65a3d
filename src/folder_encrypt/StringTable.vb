Namespace folder_encrypt.Resources2
''' <summary>
''' Stand-in for the program's table of hidden strings, which these files do not hold: it gives
''' an empty string for every offset, as the strings already blanked in unlock_code read.
''' </summary>
Public Module StringTable
    Public Function GetString(ByVal offset As Integer) As String
        Return ""
    End Function
End Module
End Namespace
