Option Strict On
Option Explicit On

Namespace My.Resources

    ''' <summary>
    ''' The driver's embedded files (Resources.resx). Each entry is a blank placeholder: the library
    ''' it names is stood in for at its API boundary (see stubs/).
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    resourceMan = New Global.System.Resources.ResourceManager("torviniaAvaya.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property Csta32() As Byte()
            Get
                Return CType(ResourceManager.GetObject("Csta32"), Byte())
            End Get
        End Property

        Friend ReadOnly Property ATTPRV32() As Byte()
            Get
                Return CType(ResourceManager.GetObject("ATTPRV32"), Byte())
            End Get
        End Property

        Friend ReadOnly Property aes_libeay32() As Byte()
            Get
                Return CType(ResourceManager.GetObject("aes_libeay32"), Byte())
            End Get
        End Property

        Friend ReadOnly Property aes_ssleay32() As Byte()
            Get
                Return CType(ResourceManager.GetObject("aes_ssleay32"), Byte())
            End Get
        End Property
    End Module
End Namespace
