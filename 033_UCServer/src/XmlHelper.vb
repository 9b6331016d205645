' Builds and navigates XML elements owned by the one shared document gxDoc, so nodes made or
' imported here can be appended to each other. StringToElement parses text in a separate document
' and imports the result into gxDoc. CopyElement replaces an element's content with imported
' copies of another's. GetElement walks or builds a backslash-separated path, creating missing
' steps through CreateElement when allowed. Errors go to DealError and execution resumes at the
' next statement.
Imports System.Xml

Public Module XmlHelper

  ''' <summary>
  ''' Nodes from any other XmlDocument must be imported into this one before they can be appended to
  ''' its elements.
  ''' </summary>
  Public gxDoc As XmlDocument = New XmlDocument

#Region "Helper Functions"
  Function CreateElement(ByVal sName As String) As XmlElement
    On Error GoTo PROC_ERR
    If Len(sName) = 0 Then sName = "xml"
    CreateElement = gxDoc.CreateElement(sName)
    Exit Function
PROC_ERR:
    DealError(Err.Description & " @ XmlHelper.CreateElement: " & sName)
    Resume Next
  End Function

  Function StringToElement(ByVal sXml As String) As XmlElement
    On Error GoTo PROC_ERR
    Dim xDoc As XmlDocument = New XmlDocument
    xDoc.XmlResolver = Nothing
    ' Drops text before the first "<"; the appended "<" makes InStr succeed even without markup,
    ' so "abc" becomes "" and returns Nothing, while "ok<a/>" becomes "<a/>".
    If Left(sXml & "<", 1) <> "<" Then
      sXml = Mid(sXml, InStr(sXml & "<", "<"))
    End If
    If Len(sXml) = 0 Then Return Nothing
    xDoc.LoadXml(sXml)
    xDoc.PreserveWhitespace = False
    ' Takes the last top-level node, so a leading XML declaration is skipped.
    Return gxDoc.ImportNode(xDoc.LastChild, True)
PROC_ERR:
    DealError(Err.Description & " @ XmlHelper.StringToElement: " & sXml)
    Resume Next
  End Function

  Sub CopyElement(ByVal nDest As XmlElement, ByVal nSource As XmlElement)
    On Error GoTo PROC_ERR
    If (nDest Is Nothing) Then Exit Sub
    ' Clears the destination even when the source is Nothing; only element and text children are
    ' copied.
    nDest.RemoveAll()
    If (nSource Is Nothing) Then Exit Sub
    Dim aAttr As XmlAttribute
    For Each nCld As XmlNode In nSource.ChildNodes
      If (nCld.NodeType = XmlNodeType.Element) Then
        nDest.AppendChild(gxDoc.ImportNode(nCld, True))
      ElseIf (nCld.NodeType = XmlNodeType.Text) Then
        nDest.AppendChild(gxDoc.ImportNode(nCld, True))
      End If
    Next
    For Each aAttr In nSource.Attributes
      nDest.SetAttribute(aAttr.Name, aAttr.Value)
    Next
    Exit Sub
PROC_ERR:
    DealError(Err.Description & " @ XmlHelper.CopyElement")
    Resume Next
  End Sub

  ''' <summary>
  ''' Path segments split on "\": "#n" picks the nth child node (1-based), "!key" matches an element
  ''' whose id attribute or Id child equals key, anything else matches the element name, all
  ''' case-insensitive. ByRef lets a Nothing root be replaced by a new element.
  ''' </summary>
  Function GetElement(ByRef xNode As XmlElement, ByVal sName As String, ByVal bCanCreate As Boolean) As XmlElement
    On Error GoTo PROC_ERR
    Dim bArray As Boolean = False
    Dim nNode As XmlNode
    ' initialise
    Dim vName As XmlElement
    Dim pParent As Integer = 0

    If Len(sName) = 0 Then Return xNode
    If InStr(sName, " ") > 0 Then sName = Replace(sName, " ", "")

    If xNode Is Nothing Then
      If Not bCanCreate Then Return Nothing
      xNode = CreateElement("")
    End If
    While Left(sName, 1) = "\"
      sName = Mid(sName, 2)
    End While
    ' Before doing a deep search, see if we have the sub-node immediately. easy to read and much quicker.
    pParent = InStr(sName & "\", "\")
    Dim sParent As String = (Left(sName, pParent - 1))
    Dim sChild As String = (Mid(sName, pParent + 1))
    If Left(sParent, 1) = "#" Then
      pParent = 0
      ' an Number only. return the children by number first not by name
      Dim lng As Integer = CInt(Val(Mid(sParent, 2)))
      If lng >= 1 AndAlso lng <= xNode.ChildNodes.Count Then
        nNode = (xNode.ChildNodes(lng - 1))
        GoTo FoundThis
      End If
      ' An out-of-range index falls through, so with bCanCreate "#5" on three children appends
      ' <item id="5">.
      bArray = True
      sParent = Mid(sParent, 2)
      GoTo NotFound
    ElseIf Left(sParent, 1) = "!" Then
      bArray = True
      sParent = Mid(sParent, 2)
      For Each nNode In xNode.ChildNodes

        If nNode.NodeType = XmlNodeType.Element Then
          Dim xId As XmlAttribute = nNode.Attributes("id")
          If xId IsNot Nothing Then
            If (String.Equals(sParent, xId.InnerText, StringComparison.InvariantCultureIgnoreCase)) Then GoTo FoundThis
          End If
          vName = GetElement(nNode, "Id", False)
          If vName IsNot Nothing Then
            If (String.Equals(sParent, vName.InnerText, StringComparison.InvariantCultureIgnoreCase)) Then GoTo FoundThis
          End If
        End If
      Next
    Else
      For Each nNode In xNode.ChildNodes
        If (nNode.NodeType = XmlNodeType.Element) Then
          If (String.Equals(sParent, nNode.Name, StringComparison.InvariantCultureIgnoreCase)) Then GoTo FoundThis
        End If
      Next
    End If
NotFound:
    If Not bCanCreate Then Return Nothing
    If bArray Then
      nNode = CreateElement("item")
      CType(nNode, XmlElement).SetAttribute("id", sParent)
    Else
      nNode = CreateElement(sParent)
    End If
    xNode.AppendChild(nNode)
FoundThis:
    If Len(sChild) > 0 Then
      GetElement = GetElement(nNode, sChild, bCanCreate)
    Else
      GetElement = nNode
    End If
    Exit Function
PROC_ERR:
    DealError(Err.Description & "  @  XmlHelper.GetElement")
    Resume Next
  End Function

#End Region

End Module
