Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(), _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(), _
     Global.Microsoft.VisualBasic.HideModuleNameAttribute()> _
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Private resourceCulture As Global.System.Globalization.CultureInfo

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("torviniaNec.Resources", GetType(Resources).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        Friend ReadOnly Property CYG_ACLSet() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CYG_ACLSet", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property CYG_COMT() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CYG_COMT", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property CYG_INST() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CYG_INST", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property CYG_TSP() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CYG_TSP", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property CYG_TSPUI() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("CYG_TSPUI", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property N2IPACLSet() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("N2IPACLSet", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property N2IPCOMT() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("N2IPCOMT", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property N2IPINST() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("N2IPINST", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property N2IPTSP() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("N2IPTSP", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property N2IPTSPUI() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("N2IPTSPUI", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property Uni_C_01() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Uni_C_01", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property

        Friend ReadOnly Property Uni_C_Msgs() As Byte()
            Get
                Dim obj As Object = ResourceManager.GetObject("Uni_C_Msgs", resourceCulture)
                Return CType(obj, Byte())
            End Get
        End Property
    End Module
End Namespace
