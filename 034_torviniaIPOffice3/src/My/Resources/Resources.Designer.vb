Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>The project's resources (Resources.resx): the vendor files, as blank placeholders.</summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("torviniaIPOffice3.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property devlink() As Byte()
            Get
                Return CType(ResourceManager.GetObject("devlink"), Byte())
            End Get
        End Property

        Friend ReadOnly Property tspi2w() As Byte()
            Get
                Return CType(ResourceManager.GetObject("tspi2w"), Byte())
            End Get
        End Property
    End Module
End Namespace
