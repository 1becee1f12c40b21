Namespace My.Resources

    ' The project's icons (blank placeholders), read from Resources.resx.
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("GalmeTix.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ' Each icon is read once and the same object handed out after that: Mono's NotifyIcon rebuilds and disposes its
        ' tray bitmap for every new Icon object that it is given, while its window may be painting it.
        Private ReadOnly icons As New Global.System.Collections.Concurrent.ConcurrentDictionary(Of String, System.Drawing.Icon)

        Private Function GetIcon(name As String) As System.Drawing.Icon
            Return icons.GetOrAdd(name, Function(key) CType(ResourceManager.GetObject(key), System.Drawing.Icon))
        End Function

        Friend ReadOnly Property paused() As System.Drawing.Icon
            Get
                Return GetIcon("paused")
            End Get
        End Property

        Friend ReadOnly Property Working() As System.Drawing.Icon
            Get
                Return GetIcon("Working")
            End Get
        End Property

        Friend ReadOnly Property _error() As System.Drawing.Icon
            Get
                Return GetIcon("error")
            End Get
        End Property
    End Module
End Namespace
