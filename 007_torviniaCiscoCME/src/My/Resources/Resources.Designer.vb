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
                    resourceMan = New Global.System.Resources.ResourceManager("torviniaCiscoCME.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        Friend ReadOnly Property CcSkinny() As Byte()
            Get
                Return CType(ResourceManager.GetObject("CcSkinny"), Byte())
            End Get
        End Property

        Friend ReadOnly Property ccCmeTsp() As Byte()
            Get
                Return CType(ResourceManager.GetObject("ccCmeTsp"), Byte())
            End Get
        End Property
    End Module
End Namespace
