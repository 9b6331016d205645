' COMPILE-CHECKED API SKELETON (empty bodies) inferred from all call sites; see ../ucclient.md. Not the real implementation.
Imports System.Xml
Public Class dbPacket
  Implements IEnumerable
  Public Enum E_ChangeType
    None
  End Enum
  Public ToStringName As String = ""
  Protected m_xNode As XmlElement
  Public ReadOnly Property ToObject As Object
    Get
      Return Nothing
    End Get
  End Property
  Public Overrides Function ToString() As String
    Return ""
  End Function
  Public Sub New()
  End Sub
  Public Sub New(sType As String)
  End Sub
  Public Sub New(sType As String, sValues As Object)
  End Sub
  Public Sub New(x As XmlNode)
  End Sub
  Default Public Property Item(sPath As String, Optional oDefault As Object = Nothing) As Object
    Get
      Return Nothing
    End Get
    Set(value As Object)
    End Set
  End Property
  Public Property Value(sPath As String, Optional oDefault As Object = Nothing) As Object
    Get
      Return Nothing
    End Get
    Set(value As Object)
    End Set
  End Property
  Public Property Attribute(sName As String, Optional sDefault As String = "") As String
    Get
      Return Nothing
    End Get
    Set(value As String)
    End Set
  End Property
  Public Property SubPacket(sPath As Object, Optional bCreate As Boolean = False) As dbPacket
    Get
      Return Nothing
    End Get
    Set(value As dbPacket)
    End Set
  End Property
  Public Function GetSubPacket(sPath As String, Optional bCreate As Boolean = False) As dbPacket
    Return Nothing
  End Function
  Public Sub SetSubPacket(sPath As String, bCreate As Boolean, p As dbPacket)
  End Sub
  Public ReadOnly Property SubPackets As dbPacketList
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property SubPackets(sName As String) As List(Of dbPacket)
    Get
      Return Nothing
    End Get
  End Property
  Public Function GetSubPackets(Optional sName As String = "") As dbPacketList
    Return Nothing
  End Function
  Public Property Data As Byte()
  Public Function HasSubPacket(sPath As String) As Boolean
    Return False
  End Function
  Public Function HasValue(sPath As String) As Boolean
    Return False
  End Function
  Public Property Id As String
  Public ReadOnly Property Name As String
    Get
      Return ""
    End Get
  End Property
  Public Property InnerText As String
  Public Property InnerXml As String
  Public ReadOnly Property OuterXml As String
    Get
      Return ""
    End Get
  End Property
  Public Property XmlElement(Optional sPath As String = "") As XmlElement
    Get
      Return Nothing
    End Get
    Set(value As XmlElement)
    End Set
  End Property
  Public Function Valid() As Boolean
    Return False
  End Function
  Public ReadOnly Property Count As Integer
    Get
      Return 0
    End Get
  End Property
  Public Function Clone(Optional sNewName As String = "") As dbPacket
    Return Nothing
  End Function
  Public Sub Append(p As Object)
  End Sub
  Public Sub AppendValues(sValues As String)
  End Sub
  Public Sub Insert(i As Integer, p As dbPacket)
  End Sub
  Public Function Merge(p As dbPacket, Optional bOverwrite As Boolean = True) As String
    Return ""
  End Function
  Public Sub Remove(oPathOrPacket As Object)
  End Sub
  Public Sub RemoveFromParent()
  End Sub
  Public Sub Rename(sNewName As String)
  End Sub
  Public Sub Sort(sField As String, Optional bDescending As Boolean = False)
  End Sub
  Public Function DebugOutput(Optional sIndent As String = "") As String
    Return ""
  End Function
  Public Function TranslatedDebugOutput(t As Translation) As String
    Return ""
  End Function
  Public ReadOnly Property ToInteger As Integer
    Get
      Return 0
    End Get
  End Property
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Nothing
  End Function
End Class

Public Class dbResult : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sResult As String)
  End Sub
  Public Sub New(sResult As String, oCodeOrPacket As Object, Optional sText As String = "")
  End Sub
  Public Sub New(p As dbPacket)
  End Sub
  Public ReadOnly Property Success As Boolean
    Get
      Return False
    End Get
  End Property
  Public ReadOnly Property Pending As Boolean
    Get
      Return False
    End Get
  End Property
  Public ReadOnly Property ErrorCode As String
    Get
      Return ""
    End Get
  End Property
  Public ReadOnly Property ErrorText As String
    Get
      Return ""
    End Get
  End Property
  Public ReadOnly Property RequestId As String
    Get
      Return ""
    End Get
  End Property
  Public ReadOnly Property Packet As dbPacket
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property FirstEntity As dbPacket
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property Entities(Optional i As Integer = -1) As dbPacketList
    Get
      Return Nothing
    End Get
  End Property
  Public ReadOnly Property Rows(Optional sName As String = "") As dbRows
    Get
      Return Nothing
    End Get
  End Property
End Class

Public Class dbValues : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sValues As Object)
  End Sub
  Public Sub Add(sName As String, sValue As Object)
  End Sub
End Class
Public Class dbFilter : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sFilter As Object)
  End Sub
  Public Sub New(sField As String, oValue As Object, Optional sOperator As String = "EQ")
  End Sub
  Public Sub Add(sField As String, oValue As Object)
  End Sub
  Public Property Data As Byte()
End Class
Public Class dbFields : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sFields As String)
  End Sub
  Public Sub Add(sField As String, sValue As String)
  End Sub
End Class
Public Class dbOptions : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sOptions As String)
  End Sub
  Public Sub Add(sOption As String, sValue As String)
  End Sub
End Class
Public Class dbSorts : Inherits dbPacket
  Public Sub New(sField As String, Optional bDescending As Boolean = False)
  End Sub
End Class
Public Class dbEvents : Inherits dbPacket
  Public Sub New(sFields As String)
  End Sub
End Class
Public Class dbHosts : Inherits dbPacket
  Public Sub New()
  End Sub
  Public Sub New(sHosts As String)
  End Sub
  Public Sub Add(o As Object, s As String)
  End Sub
End Class
Public Class dbRow : Inherits dbPacket
  Public Sub New(x As XmlElement)
  End Sub
End Class
Public Class dbRows : Implements IEnumerable
  Public Sub New(p As dbPacket)
  End Sub
  Public ReadOnly Property Count As Integer
    Get
      Return 0
    End Get
  End Property
  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return Nothing
  End Function
End Class
Public Class Connection : Inherits dbPacket
  Public Created As DateTime
  Public Property Direction As String
  Public Sub New()
  End Sub
  ''' <summary>A connection that starts with the values of p (038 keeps the driver's report so).</summary>
  Public Sub New(p As dbPacket)
    Merge(p)
  End Sub
  Public Property State As String
    Get
      Return Value("State", "")
    End Get
    Set(value As String)
      Me.Value("State") = value
    End Set
  End Property
End Class
Public Class Entity : Inherits dbPacket
  Public Sub New(p As dbPacket, o As Object)
  End Sub
  Public Event Updated(sEntityId As String, Packet As dbPacket, sChanges As String)
  Public Event Removed(sEntityId As String)
End Class
Public Class Entities : Inherits dbPacketList
  Implements IDisposable
  Public Sub New()
    MyBase.New(Nothing)
  End Sub
  Public Event Added(sEntityId As String, _Entity As Entity)
  Public Event Updated(sEntityId As String, _Entity As Entity, sChanges As String)
  Public Event Removed(sEntityId As String)
  Public Property Id As String
  Public Sub Sort(sField As String, Optional bDescending As Boolean = False)
  End Sub
  Default Public Overloads ReadOnly Property Item(xFilter As dbFilter) As dbPacket
    Get
      Return Nothing
    End Get
  End Property
  Public Sub Dispose() Implements IDisposable.Dispose
  End Sub
End Class
Public Class Peer : Inherits dbPacket
  Public Sub New(sId As String, b As Boolean)
  End Sub
  Public Sub New(d As Interfaces.IDevicePeers, sId As String, b As Boolean)
  End Sub
  Public Event Updated(sEntityId As String, Packet As dbPacket, sChanges As String)
  Public Event Removed(sEntityId As String)
  Public ReadOnly Property Picture As System.Drawing.Image
    Get
      Return Nothing
    End Get
  End Property
End Class
