' Gives the program one place to reach the running WPF application, the Computer, User and Log
' service objects, and a group of window instances. Each service object is held in its own
' provider field and handed out through that provider's GetInstance, so the properties below only
' forward. MyWindows makes window instances on demand and refuses to build a window type again
' while that type is still being built on the same thread.
Namespace My

    <Global.Microsoft.VisualBasic.HideModuleName()>
    Module MyWpfExtension

        Private computerProvider As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private userProvider As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private windowsProvider As New Global.My.MyProject.ThreadSafeObjectProvider(Of MyWindows)
        Private logProvider As New Global.My.MyProject.ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        Friend ReadOnly Property Application() As App
            Get
                ' CType throws InvalidCastException when the current application is not an App,
                ' and yields Nothing when there is no current application.
                Return CType(Global.System.Windows.Application.Current, App)
            End Get
        End Property

        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return computerProvider.GetInstance
            End Get
        End Property

        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return userProvider.GetInstance
            End Get
        End Property

        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return logProvider.GetInstance
            End Get
        End Property

        Friend ReadOnly Property Windows() As MyWindows
            <Global.System.Diagnostics.DebuggerHidden()>
            Get
                Return windowsProvider.GetInstance
            End Get
        End Property

        ''' <summary>
        ''' The attribute names Create__Instance__ and Dispose__Instance__ as the create and dispose
        ''' methods for members of this group, one for each System.Windows.Window type.
        ''' </summary>
        <Global.Microsoft.VisualBasic.MyGroupCollection("System.Windows.Window", "Create__Instance__", "Dispose__Instance__", "My.MyWpfExtenstionModule.Windows")>
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' ThreadStatic gives each thread its own table, which starts as Nothing on every
            ''' thread and is therefore created lazily below.
            ''' </summary>
            <Global.System.ThreadStatic()>
            Private Shared formsBeingCreated As Global.System.Collections.Hashtable

            <Global.System.Diagnostics.DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal instance As T) As T
                Dim result As T
                If instance Is Nothing Then
                    If formsBeingCreated IsNot Nothing Then
                        If formsBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New Global.System.InvalidOperationException("")
                        End If
                    Else
                        formsBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    formsBeingCreated.Add(GetType(T), Nothing)
                    ' Finally removes the key even if the constructor throws, so a failed
                    ' construction does not block later attempts for that type.
                    Try
                        result = New T()
                    Finally
                        formsBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    result = instance
                End If
                Return result
            End Function

            <Global.System.Diagnostics.DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                ' Only clears the caller's reference through ByRef and does not close the window,
                ' so the next create call with Nothing builds a fresh one.
                instance = Nothing
            End Sub

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            <Global.System.Diagnostics.DebuggerHidden()>
            Public Sub New()
                MyBase.New()
            End Sub

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode()
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Friend Function GetMyWindowType() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString()
            End Function
        End Class
    End Module
End Namespace
