Imports System.Xml

''' <summary>
''' One XML element of the shared document (XmlHelper.gxDoc), read and written by backslash paths:
''' "A\B" walks child names, "#n" is the n-th child counting from 1, "!x" the child whose id attribute or
''' Id child is x. Names match without regard to case.
''' </summary>
Public Class dbPacket
  Implements IEnumerable

  Public Enum E_ChangeType
    None
    Added
    Updated
    Removed
  End Enum

  ''' <summary>The field whose value ToString shows (combo boxes list packets by it).</summary>
  Public ToStringName As String = ""
  Protected m_xNode As XmlElement

  ' ---------------------------------------------------------------------------------------------------------------
  ' Constructors
  ' ---------------------------------------------------------------------------------------------------------------
  Public Sub New()
    m_xNode = XmlHelper.CreateElement("Packet")
  End Sub

  Public Sub New(sType As String)
    m_xNode = XmlHelper.CreateElement(sType)
  End Sub

  ''' <summary>A name and "A=1,B.C=2" pairs, as UCDatabase.DebugToPacket reads them, or a packet or element to copy.</summary>
  Public Sub New(sType As String, sValues As Object)
    m_xNode = XmlHelper.CreateElement(sType)
    If TypeOf sValues Is dbPacket Then
      XmlHelper.CopyElement(m_xNode, CType(sValues, dbPacket).m_xNode)
    ElseIf TypeOf sValues Is XmlElement Then
      XmlHelper.CopyElement(m_xNode, CType(sValues, XmlElement))
    ElseIf sValues IsNot Nothing Then
      SetValues(CStr(sValues), False)
    End If
  End Sub

  Public Sub New(xNode As XmlNode)
    If xNode Is Nothing Then Exit Sub
    If xNode.NodeType = XmlNodeType.Document Then xNode = CType(xNode, XmlDocument).DocumentElement
    If xNode IsNot Nothing AndAlso xNode.OwnerDocument IsNot XmlHelper.gxDoc Then xNode = XmlHelper.gxDoc.ImportNode(xNode, True)
    m_xNode = TryCast(xNode, XmlElement)
  End Sub

  ''' <summary>Sets (or, with bAppend, adds) the "Name=Value" pairs of a comma list; "." in a name is a path step.</summary>
  Protected Sub SetValues(sValues As String, bAppend As Boolean)
    If Len(sValues) = 0 Then Exit Sub
    For Each sPair As String In sValues.Split(","c)
      Dim aItem() As String = sPair.Split("="c)
      Dim sField As String = Replace(Trim(aItem(0)), ".", "\")
      If Len(sField) = 0 Then Continue For
      Dim sValue As String = If(aItem.Length > 1, aItem(1), "")
      If bAppend Then
        Dim p As Integer = InStrRev(sField, "\")
        Dim xParent As XmlElement = XmlHelper.GetElement(m_xNode, Left(sField, Math.Max(p - 1, 0)), True)
        Dim xNew As XmlElement = XmlHelper.CreateElement(Mid(sField, p + 1))
        xNew.InnerText = sValue
        xParent.AppendChild(xNew)
      Else
        Value(sField, True) = sValue
      End If
    Next
  End Sub

  ' ---------------------------------------------------------------------------------------------------------------
  ' Values
  ' ---------------------------------------------------------------------------------------------------------------

  ''' <summary>
  ''' Read: a Boolean second argument gives the sub-packet (created when True); a node with child elements
  ''' gives its sub-packet; otherwise the text, or the default when the path is missing. Write: as Value.
  ''' </summary>
  ''' <summary>The n-th child element, counting from 1 (Nothing past the last).</summary>
  Default Public ReadOnly Property Item(iIndex As Integer) As dbPacket
    Get
      Return SubPacket(iIndex, False)
    End Get
  End Property

  Default Public Property Item(sPath As String, Optional oDefault As Object = Nothing) As Object
    Get
      If TypeOf oDefault Is Boolean Then Return SubPacket(sPath, CBool(oDefault))
      Dim x As XmlElement = XmlHelper.GetElement(m_xNode, sPath, False)
      If x Is Nothing Then Return If(oDefault, "")
      If Len(sPath) > 0 AndAlso HasChildElements(x) Then Return New dbPacket(x)
      Return x.InnerText
    End Get
    Set(value As Object)
      Me.Value(sPath, oDefault) = value
    End Set
  End Property

  ''' <summary>
  ''' Read: the text at the path, or the default when it is missing ("" without one, as callers read .ToString
  ''' of it). Write: creates the path; a blank value is written only when the second argument is True (force),
  ''' else it takes the field away; a packet value replaces the node's content.
  ''' </summary>
  Public Property Value(sPath As String, Optional oDefault As Object = Nothing) As Object
    Get
      If m_xNode Is Nothing Then Return If(oDefault, "")
      Dim x As XmlElement = XmlHelper.GetElement(m_xNode, sPath, False)
      If x Is Nothing Then Return If(oDefault, "")
      Return x.InnerText
    End Get
    Set(value As Object)
      If TypeOf value Is dbPacket Then
        SubPacket(sPath, True) = CType(value, dbPacket)
        Exit Property
      ElseIf TypeOf value Is XmlElement Then
        SubPacket(sPath, True) = New dbPacket(CType(value, XmlElement))
        Exit Property
      End If
      Dim sValue As String = ToText(value)
      ' A blank is written only when forced (Value(path, True)); otherwise it takes the field away.
      If Len(sValue) = 0 AndAlso Not (TypeOf oDefault Is Boolean AndAlso CBool(oDefault)) Then
        If Len(sPath) > 0 Then Remove(sPath)
        Exit Property
      End If
      If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement("Packet")
      Dim x As XmlElement = XmlHelper.GetElement(m_xNode, sPath, True)
      If x IsNot Nothing Then x.InnerText = sValue
    End Set
  End Property

  ''' <summary>Dates are written so that both CDate and SQL read them back.</summary>
  Friend Shared Function ToText(value As Object) As String
    If value Is Nothing OrElse IsDBNull(value) Then Return ""
    If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
    If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
    Return If(TypeOf value Is IConvertible, CStr(value), value.ToString())
  End Function

  Private Shared Function HasChildElements(x As XmlNode) As Boolean
    For Each n As XmlNode In x.ChildNodes
      If n.NodeType = XmlNodeType.Element Then Return True
    Next
    Return False
  End Function

  Public Property Attribute(sName As String, Optional sDefault As String = "") As String
    Get
      If m_xNode Is Nothing OrElse Not m_xNode.HasAttribute(sName) Then Return sDefault
      Return m_xNode.GetAttribute(sName)
    End Get
    Set(value As String)
      If m_xNode Is Nothing Then Exit Property
      If value Is Nothing Then
        m_xNode.RemoveAttribute(sName)
      Else
        m_xNode.SetAttribute(sName, value)
      End If
    End Set
  End Property

  ''' <summary>The sub-packet at a path, or the n-th child element (from 1); when missing, a packet that is not Valid.</summary>
  Public Property SubPacket(sPath As Object, Optional bCreate As Boolean = False) As dbPacket
    Get
      Return New dbPacket(CType(FindSub(sPath, bCreate), XmlNode))
    End Get
    Set(value As dbPacket)
      If value Is Nothing Then
        Dim xOld As XmlElement = FindSub(sPath, False)
        If xOld IsNot Nothing AndAlso xOld IsNot m_xNode AndAlso xOld.ParentNode IsNot Nothing Then xOld.ParentNode.RemoveChild(xOld)
        Exit Property
      End If
      Dim x As XmlElement = FindSub(sPath, True)
      If x IsNot Nothing AndAlso x IsNot value.m_xNode Then XmlHelper.CopyElement(x, value.m_xNode)
    End Set
  End Property

  Private Function FindSub(sPath As Object, bCreate As Boolean) As XmlElement
    If m_xNode Is Nothing Then
      If Not bCreate Then Return Nothing
      m_xNode = XmlHelper.CreateElement("Packet")
    End If
    If TypeOf sPath Is Integer OrElse TypeOf sPath Is Short OrElse TypeOf sPath Is Long Then
      Dim i As Integer = 0
      For Each n As XmlNode In m_xNode.ChildNodes
        If n.NodeType = XmlNodeType.Element Then
          i += 1
          If i = CInt(sPath) Then Return CType(n, XmlElement)
        End If
      Next
      Return Nothing
    End If
    Return XmlHelper.GetElement(m_xNode, CStr(sPath), bCreate)
  End Function

  Public Function GetSubPacket(sPath As String, Optional bCreate As Boolean = False) As dbPacket
    Return SubPacket(sPath, bCreate)
  End Function

  Public Sub SetSubPacket(sPath As String, bCreate As Boolean, p As dbPacket)
    SubPacket(sPath, bCreate) = p
  End Sub

  ''' <summary>The child elements of this packet.</summary>
  Public ReadOnly Property SubPackets As dbPacketList
    Get
      Return New dbPacketList(m_xNode)
    End Get
  End Property

  ''' <summary>The child elements with one name.</summary>
  Public ReadOnly Property SubPackets(sName As String) As List(Of dbPacket)
    Get
      Dim l As New List(Of dbPacket)
      If m_xNode Is Nothing Then Return l
      For Each n As XmlNode In m_xNode.ChildNodes
        If n.NodeType = XmlNodeType.Element AndAlso String.Equals(n.Name, sName, StringComparison.OrdinalIgnoreCase) Then l.Add(New dbPacket(n))
      Next
      Return l
    End Get
  End Property

  Public Function GetSubPackets(Optional sName As String = "") As dbPacketList
    Return New dbPacketList(m_xNode, sName)
  End Function

  Public Function HasSubPacket(sPath As String) As Boolean
    If m_xNode Is Nothing Then Return False
    If Len(sPath) = 0 Then Return HasChildElements(m_xNode)
    Return XmlHelper.GetElement(m_xNode, sPath, False) IsNot Nothing
  End Function

  Public Function HasValue(sPath As String) As Boolean
    If m_xNode Is Nothing Then Return False
    Return XmlHelper.GetElement(m_xNode, sPath, False) IsNot Nothing
  End Function

  Public Property Id As String
    Get
      Return CStr(Value("Id", ""))
    End Get
    Set(value As String)
      Me.Value("Id") = value
    End Set
  End Property

  Public ReadOnly Property Name As String
    Get
      If m_xNode Is Nothing Then Return ""
      Return m_xNode.Name
    End Get
  End Property

  Public Property InnerText As String
    Get
      If m_xNode Is Nothing Then Return ""
      Return m_xNode.InnerText
    End Get
    Set(value As String)
      If m_xNode IsNot Nothing Then m_xNode.InnerText = value
    End Set
  End Property
  ''' <summary>The bytes the packet carries as base64 text (a downloaded file's Data, 019 DownloadPackages).</summary>
  Public Property Data As Byte()
    Get
      Return Convert.FromBase64String(InnerText)
    End Get
    Set(value As Byte())
      InnerText = Convert.ToBase64String(If(value, New Byte() {}))
    End Set
  End Property

  Public Property InnerXml As String
    Get
      If m_xNode Is Nothing Then Return ""
      Return m_xNode.InnerXml
    End Get
    Set(value As String)
      If m_xNode IsNot Nothing Then m_xNode.InnerXml = value
    End Set
  End Property

  Public ReadOnly Property OuterXml As String
    Get
      If m_xNode Is Nothing Then Return ""
      Return m_xNode.OuterXml
    End Get
  End Property

  ''' <summary>The element at a path (this one for ""); writing "" replaces this packet's node.</summary>
  Public Property XmlElement(Optional sPath As String = "") As XmlElement
    Get
      If m_xNode Is Nothing Then Return Nothing
      Return XmlHelper.GetElement(m_xNode, sPath, False)
    End Get
    Set(value As XmlElement)
      ' Passing XmlElement ByRef (as XmlHelper.GetElement takes it) writes the same node back.
      If value Is m_xNode Then Exit Property
      If Len(sPath) = 0 Then
        Dim xNew As XmlElement = CType(XmlHelper.gxDoc.ImportNode(value, True), XmlElement)
        If m_xNode IsNot Nothing AndAlso m_xNode.ParentNode IsNot Nothing Then m_xNode.ParentNode.ReplaceChild(xNew, m_xNode)
        m_xNode = xNew
      Else
        XmlHelper.CopyElement(XmlHelper.GetElement(m_xNode, sPath, True), value)
      End If
    End Set
  End Property

  Public Function Valid() As Boolean
    Return m_xNode IsNot Nothing
  End Function

  ''' <summary>The number of child elements.</summary>
  Public ReadOnly Property Count As Integer
    Get
      If m_xNode Is Nothing Then Return 0
      Dim i As Integer = 0
      For Each n As XmlNode In m_xNode.ChildNodes
        If n.NodeType = XmlNodeType.Element Then i += 1
      Next
      Return i
    End Get
  End Property

  Public ReadOnly Property ToInteger As Integer
    Get
      Return CInt(Val(InnerText))
    End Get
  End Property

  Public ReadOnly Property ToObject As Object
    Get
      Return m_xNode
    End Get
  End Property

  Public Overrides Function ToString() As String
    If Len(ToStringName) > 0 Then Return CStr(Value(ToStringName, ""))
    If m_xNode IsNot Nothing AndAlso Not HasChildElements(m_xNode) Then Return m_xNode.InnerText
    Return OuterXml
  End Function

  ' ---------------------------------------------------------------------------------------------------------------
  ' Structure
  ' ---------------------------------------------------------------------------------------------------------------

  ''' <summary>A deep copy, renamed when a new name is given.</summary>
  Public Function Clone(Optional sNewName As String = "") As dbPacket
    If m_xNode Is Nothing Then Return New dbPacket(CType(Nothing, XmlNode))
    Dim p As New dbPacket(CType(m_xNode.CloneNode(True), XmlNode))
    If Len(sNewName) > 0 Then p.Rename(sNewName)
    p.ToStringName = ToStringName
    Return p
  End Function

  ''' <summary>Appends a copy of a packet or element (or XML text) as the last child.</summary>
  Public Sub Append(p As Object)
    Dim x As XmlNode = Nothing
    If TypeOf p Is dbPacket Then
      x = CType(p, dbPacket).m_xNode
    ElseIf TypeOf p Is XmlNode Then
      x = CType(p, XmlNode)
    ElseIf TypeOf p Is String Then
      x = XmlHelper.StringToElement(CStr(p))
    End If
    If x Is Nothing Then Exit Sub
    If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement("Packet")
    m_xNode.AppendChild(XmlHelper.gxDoc.ImportNode(x, True))
  End Sub

  ''' <summary>Adds "A=1,B=2" as new elements, beside any of the same name.</summary>
  Public Sub AppendValues(sValues As String)
    If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement("Packet")
    SetValues(sValues, True)
  End Sub

  ''' <summary>Inserts a copy of a packet as the child at index i (from 0).</summary>
  Public Sub Insert(i As Integer, p As dbPacket)
    If p Is Nothing OrElse p.m_xNode Is Nothing Then Exit Sub
    Dim xNew As XmlNode = XmlHelper.gxDoc.ImportNode(p.m_xNode, True)
    If i < m_xNode.ChildNodes.Count Then
      m_xNode.InsertBefore(xNew, m_xNode.ChildNodes(i))
    Else
      m_xNode.AppendChild(xNew)
    End If
  End Sub

  ''' <summary>
  ''' Copies the values of p into this packet and returns the changed paths as a comma list ("State,Call\State,").
  ''' A blank value of p changes nothing; with bKeepExisting only the fields this packet lacks are added.
  ''' </summary>
  Public Function Merge(p As dbPacket, Optional bKeepExisting As Boolean = False) As String
    Return Merge(p, False, Not bKeepExisting)
  End Function

  ''' <summary>Merge that may also write blanks (a monitor's update that clears a field).</summary>
  Friend Function Merge(p As dbPacket, bAllowBlank As Boolean, bOverwrite As Boolean) As String
    If p Is Nothing OrElse p.m_xNode Is Nothing Then Return ""
    If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement(p.Name)
    Return MergeNode(m_xNode, p.m_xNode, "", bAllowBlank, bOverwrite)
  End Function

  Private Shared Function MergeNode(xDest As XmlElement, xSrc As XmlElement, sPrefix As String, bAllowBlank As Boolean, bOverwrite As Boolean) As String
    Dim sChanges As String = ""
    For Each a As XmlAttribute In xSrc.Attributes
      If xDest.GetAttribute(a.Name) <> a.Value AndAlso (bOverwrite OrElse Not xDest.HasAttribute(a.Name)) Then xDest.SetAttribute(a.Name, a.Value)
    Next
    For Each n As XmlNode In xSrc.ChildNodes
      If n.NodeType <> XmlNodeType.Element Then Continue For
      Dim xD As XmlElement = XmlHelper.GetElement(xDest, n.Name, False)
      If HasChildElements(n) Then
        If xD Is Nothing Then
          xDest.AppendChild(XmlHelper.gxDoc.ImportNode(n, True))
          sChanges &= sPrefix & n.Name & ","
        Else
          If Not bOverwrite AndAlso Not HasChildElements(xD) AndAlso Len(xD.InnerText) > 0 Then Continue For
          If Not HasChildElements(xD) AndAlso Len(xD.InnerText) > 0 Then xD.InnerText = ""
          sChanges &= MergeNode(xD, CType(n, XmlElement), sPrefix & n.Name & "\", bAllowBlank, bOverwrite)
        End If
      Else
        If Len(n.InnerText) = 0 AndAlso Not bAllowBlank Then Continue For
        If xD Is Nothing Then
          xD = XmlHelper.CreateElement(n.Name)
          xDest.AppendChild(xD)
          xD.InnerText = n.InnerText
          sChanges &= sPrefix & n.Name & ","
        ElseIf bOverwrite AndAlso (xD.InnerText <> n.InnerText OrElse HasChildElements(xD)) Then
          xD.InnerText = n.InnerText
          sChanges &= sPrefix & n.Name & ","
        End If
      End If
    Next
    Return sChanges
  End Function

  ''' <summary>Removes the element at a path, or the child that a packet wraps.</summary>
  Public Sub Remove(oPathOrPacket As Object)
    If m_xNode Is Nothing Then Exit Sub
    Dim x As XmlNode
    If TypeOf oPathOrPacket Is dbPacket Then
      x = CType(oPathOrPacket, dbPacket).m_xNode
    Else
      x = XmlHelper.GetElement(m_xNode, CStr(oPathOrPacket), False)
    End If
    If x IsNot Nothing AndAlso x IsNot m_xNode AndAlso x.ParentNode IsNot Nothing Then x.ParentNode.RemoveChild(x)
  End Sub

  Public Sub RemoveFromParent()
    If m_xNode IsNot Nothing AndAlso m_xNode.ParentNode IsNot Nothing Then m_xNode.ParentNode.RemoveChild(m_xNode)
  End Sub

  ''' <summary>Gives the element another name, in place in its parent.</summary>
  Public Sub Rename(sNewName As String)
    If m_xNode Is Nothing OrElse m_xNode.Name = sNewName Then Exit Sub
    Dim xNew As XmlElement = XmlHelper.CreateElement(sNewName)
    For Each a As XmlAttribute In m_xNode.Attributes
      xNew.SetAttribute(a.Name, a.Value)
    Next
    While m_xNode.HasChildNodes
      xNew.AppendChild(m_xNode.FirstChild)
    End While
    If m_xNode.ParentNode IsNot Nothing Then m_xNode.ParentNode.ReplaceChild(xNew, m_xNode)
    m_xNode = xNew
  End Sub

  ''' <summary>Orders the child elements by one field, as numbers where both are numbers.</summary>
  Public Sub Sort(sField As String, Optional bAscending As Boolean = True)
    If m_xNode Is Nothing Then Exit Sub
    Dim lst As New List(Of XmlElement)
    For Each n As XmlNode In m_xNode.ChildNodes
      If n.NodeType = XmlNodeType.Element Then lst.Add(CType(n, XmlElement))
    Next
    Dim keys As New Dictionary(Of XmlElement, String)
    For Each x In lst
      Dim xF As XmlElement = XmlHelper.GetElement(x, sField, False)
      keys(x) = If(xF Is Nothing, "", xF.InnerText)
    Next
    Dim ordered = lst.OrderBy(Function(x) x, Comparer(Of XmlElement).Create(
      Function(a, b)
        Dim sA As String = keys(a), sB As String = keys(b)
        If IsNumeric(sA) AndAlso IsNumeric(sB) Then Return CDbl(sA).CompareTo(CDbl(sB))
        Return String.Compare(sA, sB, StringComparison.OrdinalIgnoreCase)
      End Function)).ToList()
    If Not bAscending Then ordered.Reverse()
    For Each x In ordered
      m_xNode.AppendChild(x)
    Next
  End Sub

  ''' <summary>One "Name: value" line per field, sub-packets indented.</summary>
  Public Function DebugOutput(Optional sIndent As String = "") As String
    If m_xNode Is Nothing Then Return ""
    Dim sb As New Text.StringBuilder
    For Each n As XmlNode In m_xNode.ChildNodes
      If n.NodeType <> XmlNodeType.Element Then Continue For
      If HasChildElements(n) Then
        sb.Append(sIndent & n.Name & ":" & vbCrLf)
        sb.Append(New dbPacket(n).DebugOutput(sIndent & "  "))
      Else
        sb.Append(sIndent & n.Name & ": " & n.InnerText & vbCrLf)
      End If
    Next
    Return sb.ToString
  End Function

  ''' <summary>The fields as "Name=value" pairs, the names translated.</summary>
  Public Function TranslatedDebugOutput(t As Translation) As String
    Dim s As String = ""
    For Each p As dbPacket In SubPackets
      s &= If(Len(s) > 0, ", ", "") & If(t Is Nothing, p.Name, t.Translate(p.Name)) & "=" & p.InnerText
    Next
    Return s
  End Function

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return SubPackets.GetEnumerator()
  End Function
End Class

''' <summary>A server reply: Result SUCCESS/FAILURE/PENDING, ErrorCode, Description, RequestId, Entities.</summary>
Public Class dbResult : Inherits dbPacket
  Public Sub New()
    MyBase.New("Packet")
  End Sub

  Public Sub New(sResult As String)
    MyBase.New("Packet")
    Value("Result") = sResult
  End Sub

  ''' <summary>(result, error code[, description]) or (result, packet): the packet's copy carries the result.</summary>
  Public Sub New(sResult As String, oCodeOrPacket As Object, Optional sText As String = "")
    MyBase.New("Packet")
    If TypeOf oCodeOrPacket Is dbPacket Then
      Dim p As dbPacket = CType(oCodeOrPacket, dbPacket)
      If p.Valid Then m_xNode = CType(p.Clone().ToObject, XmlElement)
    ElseIf Len(oCodeOrPacket) > 0 Then
      Value("ErrorCode") = CStr(oCodeOrPacket)
    End If
    Value("Result") = sResult
    If Len(sText) > 0 Then Value("Description") = sText
  End Sub

  Public Sub New(p As dbPacket)
    MyBase.New("Packet")
    If p IsNot Nothing AndAlso p.Valid Then m_xNode = CType(p.Clone().ToObject, XmlElement)
  End Sub

  ''' <summary>The result text: SUCCESS, FAILURE or PENDING.</summary>
  Public Overrides Function ToString() As String
    Return CStr(Value("Result", ""))
  End Function

  Public ReadOnly Property Success As Boolean
    Get
      Return UCase(Value("Result", "")) = "SUCCESS"
    End Get
  End Property

  Public ReadOnly Property Pending As Boolean
    Get
      Return UCase(Value("Result", "")) = "PENDING"
    End Get
  End Property

  Public ReadOnly Property ErrorCode As String
    Get
      Return CStr(Value("ErrorCode", ""))
    End Get
  End Property

  Public ReadOnly Property ErrorText As String
    Get
      Dim s As String = CStr(Value("Description", ""))
      If Len(s) = 0 Then s = UCDatabase.GetText("ErrorText", ErrorCode)
      Return s
    End Get
  End Property

  Public ReadOnly Property RequestId As String
    Get
      Return CStr(Value("RequestId", ""))
    End Get
  End Property

  Public ReadOnly Property Packet As dbPacket
    Get
      Return New dbPacket(m_xNode)
    End Get
  End Property

  ''' <summary>The first entity of the reply, or an empty packet when there is none.</summary>
  Public ReadOnly Property FirstEntity As dbPacket
    Get
      Dim p As dbPacket = SubPacket("Entities\#1")
      If Not p.Valid Then p = New dbPacket("Entity")
      Return p
    End Get
  End Property

  Public ReadOnly Property Entities As dbPacketList
    Get
      Return New dbPacketList(XmlElement("Entities"))
    End Get
  End Property

  Public ReadOnly Property Rows(Optional sName As String = "Entities") As dbRows
    Get
      Return New dbRows(SubPacket(sName))
    End Get
  End Property
End Class

''' <summary>The Values of a request: "A=1,B=2" or Add(name, value).</summary>
Public Class dbValues : Inherits dbPacket
  Public Sub New()
    MyBase.New("Values")
  End Sub

  Public Sub New(sValues As Object)
    MyBase.New("Values", sValues)
  End Sub

  Public Sub Add(sName As String, sValue As Object)
    Value(sName, True) = sValue
  End Sub
End Class

''' <summary>
''' The Filter of a request: one element per field, the comparison in its Operator attribute; repeated names
''' are ORed by the server; "All" matches everything.
''' </summary>
Public Class dbFilter : Inherits dbPacket
  Public Sub New()
    MyBase.New("Filter")
  End Sub

  Public Sub New(sFilter As Object)
    MyBase.New("Filter")
    If TypeOf sFilter Is dbPacket Then
      XmlHelper.CopyElement(m_xNode, CType(sFilter, dbPacket).XmlElement)
    ElseIf sFilter IsNot Nothing Then
      ' Field names keep their dots: the server reads "Device.ShortName" as a join.
      For Each sPair As String In CStr(sFilter).Split(","c)
        Dim a() As String = sPair.Split("="c)
        If Len(Trim(a(0))) > 0 Then Add(Trim(a(0)), If(a.Length > 1, a(1), ""))
      Next
    End If
  End Sub

  Public Sub New(sField As String, oValue As Object, Optional sOperator As String = "EQ")
    MyBase.New("Filter")
    Add(sField, oValue)
    If UCase(sOperator) <> "EQ" Then CType(m_xNode.LastChild, XmlElement).SetAttribute("Operator", sOperator)
  End Sub

  ''' <summary>Adds a field beside any of the same name (with an operator other than EQ: as its Operator attribute).</summary>
  Public Sub Add(sField As String, oValue As Object, Optional sOperator As String = "EQ")
    Dim x As XmlElement = XmlHelper.CreateElement(sField)
    x.InnerText = ToText(oValue)
    If UCase(sOperator) <> "EQ" Then x.SetAttribute("Operator", sOperator)
    m_xNode.AppendChild(x)
  End Sub
End Class

''' <summary>The Fields of a request: "Id,Name,Call\All".</summary>
Public Class dbFields : Inherits dbPacket
  Public Sub New()
    MyBase.New("Fields")
  End Sub

  Public Sub New(sFields As String)
    MyBase.New("Fields", sFields)
  End Sub

  Public Sub Add(sField As String, sValue As String)
    Value(sField, True) = sValue
  End Sub
End Class

''' <summary>The options of a request ("MaxRows=10,PageNo=2", "CanCreate", "InitialValues"...).</summary>
Public Class dbOptions : Inherits dbPacket
  Public Sub New()
    MyBase.New("Options")
  End Sub

  Public Sub New(sOptions As String)
    MyBase.New("Options", sOptions)
  End Sub

  Public Sub Add(sOption As String, sValue As String)
    Value(sOption, True) = sValue
  End Sub
End Class

''' <summary>The Sort of a request: the field with its Order attribute.</summary>
Public Class dbSorts : Inherits dbPacket
  Public Sub New(sField As String, Optional bDescending As Boolean = False)
    MyBase.New("Sort")
    Dim x As XmlElement = XmlHelper.GetElement(m_xNode, sField, True)
    x.SetAttribute("Order", If(bDescending, "DESC", "ASC"))
  End Sub
End Class

''' <summary>The Events a monitor asks for: "State,Text".</summary>
Public Class dbEvents : Inherits dbPacket
  Public Sub New(sFields As String)
    MyBase.New("Events", sFields)
  End Sub
End Class

''' <summary>The Hosts of a HOST request: "Id[=HostId]" per entity hosted.</summary>
Public Class dbHosts : Inherits dbPacket
  Public Sub New()
    MyBase.New("Hosts")
  End Sub

  Public Sub New(sHosts As String)
    MyBase.New("Hosts")
    For Each sPair As String In Split(sHosts, ",")
      If Len(Trim(sPair)) = 0 Then Continue For
      Dim a() As String = sPair.Split("="c)
      Add(Trim(a(0)), If(a.Length > 1, a(1), ""))
    Next
  End Sub

  ''' <summary>Adds a host entry: the entity's Id (or a packet of its fields) and the host's own id for it.</summary>
  Public Sub Add(o As Object, s As String)
    Dim xHost As XmlElement = XmlHelper.CreateElement("Host")
    m_xNode.AppendChild(xHost)
    Dim p As New dbPacket(CType(xHost, XmlNode))
    If TypeOf o Is dbPacket Then
      XmlHelper.CopyElement(xHost, CType(o, dbPacket).XmlElement)
    Else
      p.Value("Id") = CStr(o)
    End If
    p.Value("HostId") = s
  End Sub
End Class

Public Class dbRow : Inherits dbPacket
  Public Sub New(x As XmlElement)
    MyBase.New(CType(x, XmlNode))
  End Sub
End Class

''' <summary>The child elements of a packet as dbRow objects.</summary>
Public Class dbRows : Implements IEnumerable
  Private m_xNode As XmlElement

  Public Sub New(p As dbPacket)
    If p IsNot Nothing Then m_xNode = p.XmlElement
  End Sub

  Public ReadOnly Property Count As Integer
    Get
      Return New dbPacketList(m_xNode).Count
    End Get
  End Property

  Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return New dbPacketEnumerator("ROW", m_xNode, "")
  End Function
End Class

''' <summary>A call leg as the drivers keep it: the packet's values, when it was made, its state and direction.</summary>
Public Class Connection : Inherits dbPacket
  Public Created As DateTime = Now

  Public Sub New()
    MyBase.New("Connection")
  End Sub

  Public Sub New(p As dbPacket)
    MyBase.New("Connection")
    If p IsNot Nothing AndAlso p.Valid Then m_xNode = CType(p.Clone().ToObject, XmlElement)
  End Sub

  Public Property Direction As String
    Get
      Return CStr(Value("Direction", ""))
    End Get
    Set(value As String)
      Me.Value("Direction") = value
    End Set
  End Property

  Public Property State As String
    Get
      Return CStr(Value("State", ""))
    End Get
    Set(value As String)
      Me.Value("State") = value
    End Set
  End Property
End Class
