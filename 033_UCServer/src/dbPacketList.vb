' Wraps one XML element whose element children are records, each usually carrying an Id child
' element, and gives list-style access to them as dbPacket objects. Lookups by value, Replace and
' Remove compare an element's inner text without regard to case and act on the first match only.
' Add and Replace store deep clones of the given packets, so later edits to those packets do not
' reach the list, and both create a container element named Packet when none exists. Changes lock
' on the container element, and because its child list is live, changing it while a
' dbPacketEnumerator walks it makes that enumerator throw.
Imports System.Xml
Public Class dbPacketList : Implements IEnumerable

  ' ---------------------------------------------------------------------------------------------------------------
  ' Class to return a list of packet objects
  ' ---------------------------------------------------------------------------------------------------------------

  ' Member variables
  Protected m_xNode As XmlElement
  ''' <summary>
  ''' Child element name that filters Count and enumeration. For the enumerator a value starting
  ''' with '/' is an XPath query, and an empty value means no filter.
  ''' </summary>
  Protected m_Name As String = ""

  ' ---------------------------------------------------------------------------------------------------------------
  ' Methods
  ' ---------------------------------------------------------------------------------------------------------------
  Public Sub New(xNode As XmlElement)
    m_xNode = xNode
  End Sub

  ' ----------------------------------------------------------------------------------------
  Public Sub New(xNode As XmlElement, sName As String)
    m_xNode = xNode
    m_Name = sName
  End Sub

  ' ----------------------------------------------------------------------------------------
  Public Function GetEnumerator() As System.Collections.IEnumerator Implements IEnumerable.GetEnumerator
    ' Each call returns a fresh enumerator that yields dbPacket wrappers rather than dbRow.
    Return New dbPacketEnumerator("Packet", m_xNode, m_Name)
  End Function

  ' ---------------------------------------------------------------------------------------------------------------
  ' Properties
  ' ---------------------------------------------------------------------------------------------------------------

  ' ----------------------------------------------------------------------------------------
  ReadOnly Property Packet As dbPacket
    Get
      ' Wraps the container element itself, not one of its records.
      Return New dbPacket(m_xNode)
    End Get
  End Property

  ' ----------------------------------------------------------------------------------------
  ReadOnly Property Count As Integer
    Get
      On Error GoTo ErrorHandler

      Dim iCount As Integer = 0

      If m_xNode Is Nothing Then Return 0
      ' Counts element children, matching m_Name as a plain name; unlike the enumerator, it does
      ' not treat a leading '/' as an XPath query.
      For i As Integer = 0 To m_xNode.ChildNodes.Count - 1
        If Len(m_Name) > 0 Then
          If Not UCase(m_xNode.ChildNodes(i).Name) = UCase(m_Name) Then Continue For
        End If
        If m_xNode.ChildNodes(i).NodeType = XmlNodeType.Element Then iCount += 1
      Next

      Return iCount

ErrorHandler:  ' ========================================================================================

      DealError(Err.Description & "  @  dbPacketList.Count-Get")
      Resume Next

    End Get
  End Property

  ' ----------------------------------------------------------------------------------------
  ReadOnly Property GetIDs As String
    Get
      On Error GoTo ErrorHandler

      Dim sList = ""
      If m_xNode Is Nothing Then Return sList
      ' Ignores m_Name. Each element child with an Id adds its text and a comma, so Ids 7 and 9
      ' give "7,9," and a list with no Ids gives an empty string.
      For i As Integer = 0 To m_xNode.ChildNodes.Count - 1
        If m_xNode.ChildNodes(i).NodeType = XmlNodeType.Element Then
          Dim xNode = XmlHelper.GetElement(m_xNode.ChildNodes(i), "Id", False)
          If xNode IsNot Nothing Then
            sList &= xNode.InnerText & ","
          End If
        End If
      Next
      Return sList

ErrorHandler:  ' ========================================================================================

      DealError(Err.Description & "  @  dbPacketList.Count-Get")
      Resume Next

    End Get
  End Property

  ' ----------------------------------------------------------------------------------------
  Default ReadOnly Property Item(iIndex As Integer) As dbPacket
    Get
      On Error GoTo ErrorHandler

      If m_xNode Is Nothing Then Return Nothing
      Dim oOrg As dbPacket

      SyncLock m_xNode
        ' The index counts every child node, text and comments included, so it can differ from the
        ' positions that Count and the enumerator reach when the container holds non-element
        ' nodes.
        oOrg = New dbPacket(m_xNode.ChildNodes(iIndex))
      End SyncLock

      Return oOrg

ErrorHandler:  ' ========================================================================================

      DealError(Err.Description & "  @  dbPacketList.Item")
      Resume Next

    End Get
  End Property

  ' ----------------------------------------------------------------------------------------
  Default ReadOnly Property Item(sId As String) As dbPacket
    Get
      On Error GoTo ErrorHandler
      ' Matching is case-insensitive, so "ab1" finds a record whose Id is "AB1"; with duplicate
      ' Ids the first in document order wins.
      sId = UCase(sId)
      Dim oOrg As dbPacket

      SyncLock m_xNode
        Dim xNode As XmlElement
        Dim xRet As XmlElement
        For Each xRet In m_xNode.ChildNodes.OfType(Of XmlElement)()
          xNode = XmlHelper.GetElement(xRet, "Id", False)
          If Not xNode Is Nothing Then
            If UCase(xNode.InnerText) = sId Then
              oOrg = New dbPacket(xRet)
              Return oOrg
            End If
          End If
        Next
      End SyncLock

      ' Reached when no element child has a matching Id.
      Return Nothing

ErrorHandler:  ' ========================================================================================

      DealError(Err.Description & "  @  dbPacketList.Item2")
      Resume Next

    End Get
  End Property

  ' ----------------------------------------------------------------------------------------
  Default ReadOnly Property Item(sKey As String, sValue As String) As dbPacket
    Get
      On Error GoTo ErrorHandler
      sValue = UCase(sValue)
      Dim oOrg As dbPacket

      SyncLock m_xNode
        Dim xNode As XmlElement
        Dim xRet As XmlElement
        For Each xRet In m_xNode.ChildNodes.OfType(Of XmlElement)()
          ' sKey names the child element to test and is passed as given; only the value is
          ' upper-cased before comparing.
          xNode = XmlHelper.GetElement(xRet, sKey, False)
          If Not xNode Is Nothing Then
            If UCase(xNode.InnerText) = sValue Then
              oOrg = New dbPacket(xRet)
              Return oOrg
            End If
          End If
        Next
      End SyncLock

      Return Nothing

ErrorHandler:  ' ========================================================================================

      DealError(Err.Description & "  @  dbPacketList.Item3")
      Resume Next

    End Get
  End Property

  ' ---------------------------------------------------------------------------------------------------------------
  ' Functions
  ' ---------------------------------------------------------------------------------------------------------------

  ' ----------------------------------------------------------------------------------------
  Public Sub Add(Packet As dbPacket)
    On Error GoTo ErrorHandler
    ' Created lazily, so a list built from Nothing can still collect packets.
    If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement("Packet")

    SyncLock m_xNode
      ' A deep clone is appended, so the list owns its copy and the caller's packet stays separate
      ' from it.
      m_xNode.AppendChild(Packet.XmlElement.Clone())
    End SyncLock

    Exit Sub

ErrorHandler:  ' ========================================================================================

    DealError(Err.Description & "  @  dbPacketList.Add")
    Resume Next

  End Sub

  ' ----------------------------------------------------------------------------------------
  Public Sub Replace(Packet As dbPacket, bAdd As Boolean)
    On Error GoTo ErrorHandler

    If Packet Is Nothing Then Exit Sub
    ' Packets that are Nothing or not Valid leave the list unchanged.
    If Not Packet.Valid Then Exit Sub
    If m_xNode Is Nothing Then m_xNode = XmlHelper.CreateElement("Packet")
    Dim sId As String = UCase(Packet.Id)

    SyncLock m_xNode
      Dim xNode As XmlElement
      Dim xRet As XmlElement
      For Each xRet In m_xNode.ChildNodes.OfType(Of XmlElement)()
        xNode = XmlHelper.GetElement(xRet, "Id", False)
        If Not xNode Is Nothing Then
          If UCase(xNode.InnerText) = sId Then
            ' Only the first record with the same Id is swapped. Exit Sub ends the loop before the
            ' changed child list is read again, and leaving the SyncLock block releases the lock.
            m_xNode.ReplaceChild(Packet.XmlElement.Clone(), xRet)
            Exit Sub
          End If
        End If
      Next
      ' When no record has this Id, a copy is appended instead, if bAdd asks for it.
      If bAdd Then m_xNode.AppendChild(Packet.XmlElement.Clone())
    End SyncLock

    Exit Sub

ErrorHandler:  ' ========================================================================================

    DealError(Err.Description & "  @  dbPacketList.Replace")
    Resume Next

  End Sub

  ' ----------------------------------------------------------------------------------------
  Public Function Remove(sId As String) As Boolean
    On Error GoTo ErrorHandler

    ' Without a container there is nothing to remove.
    If m_xNode Is Nothing Then Return False
    sId = UCase(sId)

    SyncLock m_xNode
      Dim xNode As XmlElement
      Dim xRet As XmlElement
      For Each xRet In m_xNode.ChildNodes.OfType(Of XmlElement)()
        xNode = XmlHelper.GetElement(xRet, "Id", False)
        If Not xNode Is Nothing Then
          If UCase(xNode.InnerText) = sId Then
            ' Only the first match is removed, and the method returns at once, so the loop never
            ' continues over the changed list; later records with the same Id stay.
            m_xNode.RemoveChild(xRet)
            Return True
          End If
        End If
      Next
    End SyncLock

    ' False when no element child's Id matches.
    Return False

ErrorHandler:  ' ========================================================================================

    DealError(Err.Description & "  @  dbPacketList.Remove")
    Resume Next

  End Function

End Class
