' Stand-in for the mshtml COM library (the HTML document of the Windows web browser control), which
' Mono lacks: the members that the drivers call, over HtmlAgilityPack.
Imports HtmlAgilityPack

Public Interface IHTMLDocument2
    Sub write(ParamArray psarray() As Object)
    Sub close()
    ReadOnly Property all As IHTMLElementCollection
End Interface

Public Interface IHTMLElementCollection
    Inherits IEnumerable
    ''' <summary>The element with that id or name, or the element at that index.</summary>
    Function item(Optional name As Object = Nothing, Optional index As Object = Nothing) As Object
End Interface

Public Interface IHTMLElement
    ReadOnly Property className As String
    ReadOnly Property innerHTML As String
    ''' <summary>The child elements, indexable from 0.</summary>
    ReadOnly Property children As Object
End Interface

Public Interface IHTMLTable
    ReadOnly Property rows As IHTMLElementCollection
End Interface

Public Class HTMLDocumentClass
    Implements IHTMLDocument2

    Private m_Text As New System.Text.StringBuilder
    Private m_Document As HtmlDocument

    Public Sub write(ParamArray psarray() As Object) Implements IHTMLDocument2.write
        For Each o As Object In psarray
            m_Text.Append(o)
        Next
    End Sub

    Public Sub close() Implements IHTMLDocument2.close
        m_Document = New HtmlDocument
        m_Document.LoadHtml(m_Text.ToString)
    End Sub

    Public ReadOnly Property all As IHTMLElementCollection Implements IHTMLDocument2.all
        Get
            Return New HTMLElementCollection(m_Document.DocumentNode.Descendants().Where(Function(n) n.NodeType = HtmlNodeType.Element))
        End Get
    End Property
End Class

Public Class HTMLElementCollection
    Implements IHTMLElementCollection

    Private m_Nodes As List(Of HtmlNode)

    Public Sub New(nodes As IEnumerable(Of HtmlNode))
        m_Nodes = nodes.ToList
    End Sub

    Default Public ReadOnly Property Index(i As Integer) As Object
        Get
            Return New HTMLElement(m_Nodes(i))
        End Get
    End Property

    Public Function item(Optional name As Object = Nothing, Optional index As Object = Nothing) As Object Implements IHTMLElementCollection.item
        If TypeOf name Is String Then
            ' Only the first element with that id or name is returned. mshtml's item gives a
            ' collection when several elements match.
            Dim n As HtmlNode = m_Nodes.FirstOrDefault(Function(x) x.Id = name OrElse x.GetAttributeValue("name", "") = name)
            Return If(n Is Nothing, Nothing, New HTMLElement(n))
        End If
        Return Me.Index(CInt(If(index, name)))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_Nodes.Select(Function(n) New HTMLElement(n)).GetEnumerator()
    End Function
End Class

Public Class HTMLElement
    Implements IHTMLElement, IHTMLTable

    Private m_Node As HtmlNode

    Public Sub New(node As HtmlNode)
        m_Node = node
    End Sub

    Public ReadOnly Property className As String Implements IHTMLElement.className
        Get
            Return m_Node.GetAttributeValue("class", "")
        End Get
    End Property

    Public ReadOnly Property innerHTML As String Implements IHTMLElement.innerHTML
        Get
            Return m_Node.InnerHtml
        End Get
    End Property

    Public ReadOnly Property children As Object Implements IHTMLElement.children
        Get
            Return New HTMLElementCollection(m_Node.ChildNodes.Where(Function(n) n.NodeType = HtmlNodeType.Element))
        End Get
    End Property

    ''' <summary>The rows of a table, also those inside its head and body sections.</summary>
    Public ReadOnly Property rows As IHTMLElementCollection Implements IHTMLTable.rows
        Get
            ' Descendants also picks up the rows of tables nested inside this one. mshtml's rows
            ' holds only the table's own rows.
            Return New HTMLElementCollection(m_Node.Descendants("tr"))
        End Get
    End Property
End Class
