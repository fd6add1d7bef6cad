Option Strict On
Option Explicit On

Namespace My.Resources

    '''<summary>
    '''  The toolbar icons of the plug-in (My/Resources/Resources.resx).
    '''</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("sellaTia.Brararex.Kanal.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property info_edit_node() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("info_edit_node"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property info_edit_pipe() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("info_edit_pipe"), System.Drawing.Icon)
            End Get
        End Property

        Friend ReadOnly Property long_prof_sew() As System.Drawing.Icon
            Get
                Return CType(ResourceManager.GetObject("long_prof_sew"), System.Drawing.Icon)
            End Get
        End Property
    End Module
End Namespace
