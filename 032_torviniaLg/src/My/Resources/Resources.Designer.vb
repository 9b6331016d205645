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
                    resourceMan = New Global.System.Resources.ResourceManager("torviniaLg.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Packet() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Packet"), Byte())
            End Get
        End Property

        Friend ReadOnly Property ProtocolLibLdksp() As Byte()
            Get
                Return CType(ResourceManager.GetObject("ProtocolLibLdksp"), Byte())
            End Get
        End Property

        Friend ReadOnly Property Ldksp() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Ldksp"), Byte())
            End Get
        End Property
    End Module
End Namespace
