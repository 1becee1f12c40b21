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

        Friend ReadOnly Property paused() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("paused"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property Working() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("Working"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property _error() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("error"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
