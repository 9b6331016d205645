' Walks the element children of an XML node, or the nodes an XPath expression selects from it, and
' hands each one out wrapped as a dbRow or dbPacket. The constructor fixes the node list and its
' size once. MoveNext advances a shared position past non-element nodes and, when a plain name was
' given, past children whose name differs regardless of case. Current then wraps the node at that
' position. Both compare the live list's count with the size taken at construction and throw
' InvalidOperationException when they differ, so the XML must not gain or lose nodes during a
' walk.
Imports System.Xml
Friend Class dbPacketEnumerator : Implements IEnumerator

  ' ---------------------------------------------------------------------------------------------------------------
  ' Class to enumerate packet or row objects
  ' ---------------------------------------------------------------------------------------------------------------

  ' Member variables
  Private m_Type As String
  ''' <summary>
  ''' Node count captured at construction; it stays 0 when no node was given.
  ''' </summary>
  Private m_TotCount As Integer = 0
  ''' <summary>
  ''' -1 means before the first node; MoveNext raises it before testing each node.
  ''' </summary>
  Private m_Position As Integer = -1
  Private m_xNode As XmlElement
  Private m_xList As XmlNodeList = Nothing
  Private m_Name As String = ""

  ' ---------------------------------------------------------------------------------------------------------------
  ' Methods
  ' ---------------------------------------------------------------------------------------------------------------
  Public Sub New(sType As String, xNode As XmlElement, sName As String)
    On Error GoTo ErrorHandler

    ' Upper-cased so that Current picks dbRow for any casing of "Row"; every other value yields
    ' dbPacket.
    m_Type = UCase(sType)
    m_xNode = xNode
    ' With no node the list stays Nothing and the count stays 0, and MoveNext returns False at
    ' once.
    If m_xNode Is Nothing Then
    ElseIf Left(sName, 1) = "/" Then
      m_xList = m_xNode.SelectNodes(sName)
    Else
      ' Any other name, empty included, enumerates all child nodes and leaves filtering to
      ' MoveNext; an empty name matches every element child.
      m_Name = sName
      m_xList = m_xNode.ChildNodes
    End If

    If Not m_xList Is Nothing Then m_TotCount = m_xList.Count
    Exit Sub

ErrorHandler:  ' ========================================================================================

    DealError(Err.Description & "  @  dbPacketEnumerator.New")
    Resume Next

  End Sub

  ' ------------------------------------------------------------
  ' Properties
  ' ------------------------------------------------------------
  ReadOnly Property Current() As Object Implements IEnumerator.Current
    Get
      On Error GoTo ErrorHandler

      ' The handler below passes these throws on to the caller rather than logging them.
      If m_TotCount <> m_xList.Count Then Throw New InvalidOperationException("Collection has changed during enumeration.") : Exit Property
      If m_Position >= m_TotCount Then Throw New InvalidOperationException("Enumeration value is invalid.") : Exit Property

      If m_Type = "ROW" Then
        Return New dbRow(CType(m_xList(m_Position), XmlElement))
      Else
        Return New dbPacket(CType(m_xList(m_Position), XmlElement))
      End If

ErrorHandler:  ' ========================================================================================

      If TypeOf Err.GetException() Is InvalidOperationException Then Throw Err.GetException()
      DealError(Err.Description & "  @  dbPacketEnumerator.Current")
      Resume Next

    End Get
  End Property

  ' ------------------------------------------------------------
  ' Methods
  ' ------------------------------------------------------------
  Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
    On Error GoTo ErrorHandler

    If m_xNode Is Nothing Then Return False
    If m_TotCount <> m_xList.Count Then Throw New InvalidOperationException("Collection has changed during enumeration.") : Exit Function

    While (m_Position + 1) < m_TotCount
      m_Position = m_Position + 1

      If Len(m_Name) > 0 Then
        ' Names are compared without regard to case, so "row" matches <Row>.
        If Not UCase(m_xList(m_Position).Name) = UCase(m_Name) Then Continue While
      End If
      ' Text, comment and whitespace nodes are skipped. With children <A/>, text, <B/> and no
      ' name, successive calls stop at positions 0 and 2.
      If m_xList(m_Position).NodeType = XmlNodeType.Element Then Return True

    End While

    ' Once the list is exhausted the position stays at the last index.
    Return False

ErrorHandler:  ' ========================================================================================

    If TypeOf Err.GetException() Is InvalidOperationException Then Throw Err.GetException()
    DealError(Err.Description & "  @  dbPacketEnumerator.MoveNext")
    Resume Next

  End Function

  ' ----------------------------------------------------------------------------------------
  Public Sub Reset() Implements IEnumerator.Reset
    On Error GoTo ErrorHandler

    ' Only the position is cleared and the count taken at construction is kept, so a list changed
    ' since then still throws on the next MoveNext.
    m_Position = -1
    Exit Sub

ErrorHandler:  ' ========================================================================================

    DealError(Err.Description & "  @  dbPacketEnumerator.Reset")
    Resume Next

  End Sub

End Class
