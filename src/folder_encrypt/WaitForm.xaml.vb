' A WPF window that can be dragged by pressing the left mouse button anywhere on it, and stays
' above other windows once loaded.
Imports System.Windows
Imports System.Windows.Input

Namespace folder_encrypt
Public Class WaitForm

    Public Sub New()
        Call InitializeComponent()
    End Sub

    Private Sub WaitForm_MouseLeftButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs) Handles Me.MouseLeftButtonDown
        ' DragMove needs the left button held down, which this event guarantees.
        Call Me.DragMove()
    End Sub

    Private Sub WaitForm_Loaded(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Me.Loaded
        Me.Topmost = True
    End Sub

End Class
End Namespace
