' Keeps in-memory records built from XML packets, data rows or reader records, each identified by
' an Id, along with a shared collection of them. dbEntity wraps one packet's XML and holds HostId,
' State and host sessions as plain fields beside it. Its default Value property sends those names
' to the fields and everything else to the packet, and the constructors lift State out of the XML.
' dbEntityArray keys entities by Id under a lock on its dictionary, merges a re-added Id into the
' stored object, and answers lookups, filter tests and sorted, paged copies. Errors go to
' DealErrorSvr, and in the On Error methods execution resumes at the next statement.
Imports UCServer.modUCServer

Friend Class dbEntity
    Inherits dbPacket

    Public HostId As String
    Public HostSession As ServerTcpSession
    Public PriorityHostId As String
    Public PriorityHostSession As ServerTcpSession
    Public PriorityHostCommands As String

    ''' <summary>
    ''' Held here rather than in the XML: the constructors take it out of the packet, Value("State")
    ''' reads and writes this field, and GetEntities writes it back into output copies.
    ''' </summary>
    Public State As String
    ''' <summary>
    ''' Element name the constructors give the XML; Clone passes it to the new entity.
    ''' </summary>
    Private m_Type As String

    Public Sub New(sType As String, Optional xEntity As dbPacket = Nothing)

        MyBase.New()

        On Error GoTo ErrorHandler

        m_Type = sType

        ' With no source packet, or one without an element, a fresh element named sType is made;
        ' otherwise the source element is cloned, so edits here leave xEntity untouched, and the
        ' clone is renamed.
        If (xEntity Is Nothing) OrElse (xEntity.XmlElement("") Is Nothing) Then
            m_xNode = CreateElement(sType)
        Else
            m_xNode = xEntity.XmlElement("").Clone
            Rename(sType)
        End If

        ' Every entity gets an Id, a new GUID when the packet has none; Valid and the
        ' dbEntityArray key depend on it.
        If Len(Me("Id", "")) = 0 Then Me("Id") = GetGuid(False)

        ' State moves from the XML into the field, UNKNOWN when absent, and the XML copy is
        ' blanked so the field is the value in use.
        State = MyBase.Value("State", "UNKNOWN")
        MyBase.Value("State") = ""

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.New")
        Resume Next

    End Sub


    ''' <summary>
    ''' New based on values from the Row
    ''' </summary>
    ''' <param name="sType"></param>
    ''' <param name="Row"></param>
    ''' <remarks></remarks>
    Public Sub New(sType As String, Row As DataRow)

        MyBase.New(sType)
        m_Type = sType

        On Error GoTo ErrorHandler

        Dim sXML As String = ""

        With Row.Table
            Dim Column As DataColumn

            ' A non-empty Settings column holds the entity's whole XML and replaces the element
            ' made by MyBase.New; its root is renamed to sType.
            If .Columns.Contains("Settings") Then sXML = Row("Settings") & ""
            If Len(sXML) > 0 Then
                m_xNode = StringToElement(sXML)
                Rename(sType)
            End If


            ' Columns are set through this class's Value, so a HostId column lands in the HostId
            ' field and HostSessionId, HostSessionIP and ContactId columns are dropped.
            For Each Column In .Columns
                If UCase(Column.ColumnName) <> "SETTINGS" Then
                    Me(Column.ColumnName) = Row(Column.ColumnName)
                End If
            Next
        End With

        ' Set after the columns, so it overrides any State column.
        State = "UNKNOWN"

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.New2")
        Resume Next

    End Sub

    ''' <summary>
    ''' New based on the current record of a reader, as New(sType, Row) builds one from a row.
    ''' </summary>
    Public Sub New(sType As String, rdr As System.Data.Common.DbDataReader)

        MyBase.New(sType)
        m_Type = sType

        On Error GoTo ErrorHandler

        Dim i As Integer
        For i = 0 To rdr.FieldCount - 1
            ' Settings is found in a first pass so the XML base is in place before the second pass
            ' writes columns into it; writes made before m_xNode is replaced would be lost.
            If UCase(rdr.GetName(i)) = "SETTINGS" AndAlso Len(rdr.GetValue(i) & "") > 0 Then
                m_xNode = StringToElement(rdr.GetValue(i) & "")
                Rename(sType)
            End If
        Next
        ' Only the first underscore becomes a path separator: Agent_Name goes to Agent\Name,
        ' Call_Hist_Id to Call\Hist_Id.
        For i = 0 To rdr.FieldCount - 1
            ' A joined entity's field comes as ENTITY_Field (BuildSqlFields): it goes under Entity\Field
            If UCase(rdr.GetName(i)) <> "SETTINGS" Then Me(Replace(rdr.GetName(i), "_", "\", 1, 1)) = rdr.GetValue(i)
        Next
        State = "UNKNOWN"

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.New3")
        Resume Next

    End Sub

    Public Overrides Function Equals(_Entity As Object) As Boolean

        On Error GoTo ErrorHandler

        ' Equal means the same object or the same Id; the argument is late bound, so an object
        ' without Id raises an error that is reported and then falls through to Return False.
        If _Entity Is Me Then Return True
        If Id = _Entity.Id Then Return True

        Return False

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.Equals")
        Resume Next

    End Function

    ''' <summary>
    ''' HostId and State map to the fields; HostSessionId comes from the live session and is empty
    ''' when there is none or it is not Valid; HostSessionIP and ContactId always read empty and
    ''' ignore writes; other names go to the packet, with oDefaultOrForce as the default on read.
    ''' </summary>
    Default Public Overloads Property Value(sField As String, Optional oDefaultOrForce As Object = Nothing) As Object
        Get
            Select Case UCase(sField)
                Case "HOSTID" : Return HostId
                Case "HOSTSESSIONID"
                    If HostSession Is Nothing Then Return ""
                    If Not HostSession.Valid Then Return ""
                    If HostSession.m_Session Is Nothing Then Return ""
                    Return HostSession.m_Session.Id
                Case "HOSTSESSIONIP"
                    If HostSession Is Nothing Then Return ""
                    If Not HostSession.Valid Then Return ""
                    Return ""
                Case "STATE" : Return State
                Case "CONTACTID" : Return ""
                Case Else
                    Return MyBase.Value(sField, oDefaultOrForce)
            End Select
        End Get
        Set(oNewValue As Object)
            Select Case UCase(sField)
                Case "HOSTID" : HostId = oNewValue
                Case "HOSTSESSIONID"
                Case "HOSTSESSIONIP"
                Case "CONTACTID"
                Case "STATE" : State = oNewValue
                Case Else
                    MyBase.Value(sField, oDefaultOrForce) = oNewValue
            End Select
        End Set
    End Property


    Public ReadOnly Property ClassType As String
        Get

            On Error GoTo ErrorHandler

            ' Upper-cased so callers compare ClassType without case; empty when the field is
            ' missing.
            Return UCase(Me("ClassType", ""))

            Exit Property
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  dbEntity.ClassType")
            Resume Next

        End Get
    End Property


    Public Function Valid() As Boolean

        On Error GoTo ErrorHandler

        Return Len(Id) > 0

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.Valid")
        Resume Next

    End Function

    ''' <summary>
    ''' returns true if _Entity matches the Filter
    ''' </summary>
    ''' <param name="xFilter"></param>
    ''' <param name="bDefaultIsMatch">true when packet field has no value, the Filter is used as a Match</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function TestFilter(xFilter As dbPacket, Optional bDefaultIsMatch As Boolean = False) As Boolean

        On Error GoTo ErrorHandler

        '-- matches...
        '       Machine,HostId,x@~x,index1,index2,index3
        '   or  Index1,Index2,Index3
        '-> index2 could fit, who knows? Depends on the recList order
        '-> same for index3
        '   if there is no Machine or HostId, then the list of Index is to be longer

        Dim bMatch As Boolean
        ' sWhatToMatch collects the tags of fields still failing, sMatched those already
        ' satisfied; different field names must all be satisfied, while repeated entries for one
        ' field act as alternatives.
        Dim sWhatToMatch As String = ""
        Dim sMatched As String = ""

        ' Nothing never matches; an All sub packet matches everything, and a filter with no sub
        ' packets returns True because nothing is left to match.
        If xFilter Is Nothing Then Return False

        If xFilter.HasSubPacket("All") Then Return True

        Dim sField, sOper, sTag, sValue As String

        For Each xField As dbPacket In xFilter.SubPackets
            sField = xField.Name
            ' EQ, the default, wants a match and NE a mismatch; with any other operator the field
            ' is always left unmet.
            sOper = xField.Attribute("Operator", "EQ")

            sTag = UCase("<" & sField & ">")
            ' With bDefaultIsMatch, a field the entity lacks takes the filter's own text, so it
            ' compares equal.
            If bDefaultIsMatch Then
                sValue = Me(sField, xField.ToString)
            Else
                sValue = Me(sField, "")
            End If

            ' A field name already satisfied is not tested again.
            If InStr(sMatched, sTag) <= 0 Then
                ' Id fields match when the entity value occurs anywhere in the filter text,
                ' ignoring case, so one entry can list several ids: filter a1,b2 matches HostId
                ' b2. An empty value never matches.
                If UCase(Right(sField, 2)) = "ID" Then
                    ' A CallId holding the marker x@~ is replaced by CallHistoryId, which uses the
                    ' same marker as its default.
                    If sTag = "<CALLID>" And sValue = "x@~" Then sValue = Me("CallHistoryId", "x@~")
                    bMatch = InStr(xField.ToString, sValue, vbTextCompare) > 0 AndAlso Len(sValue) > 0
                Else
                    ' Other fields need the whole text to be equal, ignoring case.
                    bMatch = UCase(xField.ToString) = UCase(sValue)
                End If
            End If


            ' Example: entries State=IDLE then State=BUSY on a BUSY entity. The first fails and
            ' adds <STATE> to sWhatToMatch; the second matches and removes it, so the result is
            ' True.
            If bMatch AndAlso sOper = "EQ" Then
                sWhatToMatch = Replace(sWhatToMatch, sTag, "", 1, -1, vbTextCompare)
                sMatched &= sTag
            ElseIf Not bMatch AndAlso sOper = "NE" Then
                sWhatToMatch = Replace(sWhatToMatch, sTag, "", 1, -1, vbTextCompare)
                sMatched &= sTag
            Else
                If InStr(sWhatToMatch, sTag) = 0 Then
                    sWhatToMatch &= sTag
                End If
            End If

        Next

        Return Len(sWhatToMatch) = 0

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntity.TestFilter")
        Resume Next
    End Function

    Public Function Clone() As dbEntity

        On Error GoTo ErrorHandler

        ' The constructor clones the XML and keeps the Id; the fields that live outside the XML
        ' are copied afterwards, the sessions as shared references.
        Dim retval As New dbEntity(m_Type, Me)

        retval.PriorityHostCommands = PriorityHostCommands
        retval.PriorityHostId = PriorityHostId
        retval.PriorityHostSession = PriorityHostSession
        retval.HostSession = HostSession
        retval.HostId = HostId
        retval.State = State

        Return retval

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbPacket.Clone")
        Resume Next

    End Function

End Class


Friend Class dbEntityArray

    ''' <summary>
    ''' Keyed by entity Id; every method that touches it, except Count, locks on it.
    ''' </summary>
    Friend m_Dictionary As Dictionary(Of String, dbEntity) = New Dictionary(Of String, dbEntity)
    Private m_Type As String


    Public Sub New(sType As String, rdr As System.Data.Common.DbDataReader)
        MyBase.New()

        ' The type is stored upper-cased and names the XML element of each entity built here; a
        ' Nothing reader leaves the collection empty.
        m_Type = UCase(sType)
        If rdr Is Nothing Then Exit Sub

        Do While rdr.Read
            Add(New dbEntity(m_Type, rdr))
        Loop
    End Sub

    Public ReadOnly Property Count

        Get
            On Error GoTo ErrorHandler

            Return m_Dictionary.Count

            Exit Property
ErrorHandler:
            DealErrorSvr(Err.Description & "  @  dbEntityArray.Count")
            Resume Next
        End Get

    End Property

    Public Sub Add(ByRef _Entity As dbEntity)
        On Error GoTo ErrorHandler

        SyncLock m_Dictionary
            ' A re-added Id is merged into the stored object instead of replacing it, so
            ' references to it held elsewhere stay current.
            If m_Dictionary.ContainsKey(_Entity.Id) Then
                For Each xField As dbPacket In m_Dictionary(_Entity.Id).SubPackets
                    ' Names starting xx_ or sp_ on the stored entity, in any case, are blanked on
                    ' the incoming one.
                    If InStr("xx_,sp_,", Left(xField.Name, 3) & ",", vbTextCompare) > 0 Then
                        _Entity(xField.Name) = ""
                    ElseIf InStr(",HOSTID,HOSTSESSIONIP,STATE,DIRECTIONSTATE,CONTACTSTATE,DNDSTATE,FORWARDSTATE,USERSTATE,AGENTSTATE,MESSAGESTATE,CURRENTTEL,CURRENTDEVICEID,REGISTEREDDEVICES,ACDGROUPS,REASON,CHANGES,", "," & xField.Name & ",", vbTextCompare) > 0 Then
                        If Not _Entity.HasValue(xField.Name) Then _Entity(xField.Name) = xField.ToObject
                    End If
                Next
                ' Only the XML is swapped, so the stored object's own HostId, State and session
                ' fields stay as they were; the ByRef parameter is then pointed at the stored
                ' object so the caller continues with it.
                m_Dictionary(_Entity.Id).XmlElement("") = _Entity.XmlElement("")
                _Entity = m_Dictionary(_Entity.Id)
            Else
                m_Dictionary.Add(_Entity.Id, _Entity)
            End If
        End SyncLock

        Exit Sub
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.Add")
        Resume Next
    End Sub

    Public Function AddNew(Optional sId As String = "", Optional xValues As dbPacket = Nothing) As dbEntity
        On Error GoTo ErrorHandler

        ' xValues is cloned, not shared; sId, or a new GUID, overrides any Id it carries.
        Dim _Entity As New dbEntity(m_Type, xValues)
        _Entity("Id") = IIf(Len(sId) > 0, sId, GetGuid(False))

        ' Add may swap _Entity for an already stored entity with the same Id, so the one returned
        ' is the stored one.
        Add(_Entity)
        Return _Entity

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.AddNew")
        Resume Next
    End Function



    Public Function GetEntity(sId As String) As dbEntity
        Dim retval As dbEntity = Nothing

        Try
            SyncLock m_Dictionary
                ' An unknown Id gives Nothing rather than an error.
                If m_Dictionary.ContainsKey(sId) Then
                    retval = m_Dictionary(sId)
                End If
            End SyncLock

        Catch ex As System.Collections.Generic.KeyNotFoundException
        Catch Exp As Exception
            DealErrorSvr(Exp.Message & "  @  dbEntityArray.GetEntity")
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' returns the first _Entity that matches the xFilter
    ''' </summary>
    ''' <param name="xFilter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetEntity(xFilter As dbPacket) As dbEntity
        Dim retval As dbEntity = Nothing

        Try

            SyncLock m_Dictionary
                ' The first match in the dictionary's enumeration order, not in any sort; Exit Try
                ' leaves the SyncLock, which releases the lock.
                For Each _Entity As dbEntity In m_Dictionary.Values
                    If _Entity.TestFilter(xFilter, False) Then
                        retval = _Entity
                        Exit Try
                    End If

                Next
            End SyncLock


        Catch ex As Collections.Generic.KeyNotFoundException
        Catch Exp As Exception
            DealErrorSvr(Exp.Message & "  @  dbEntityArray.GetEntity2")
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Copies of the records that match xFilter, with only the fields listed in sFields (and Id, State) unless
    ''' it is empty or holds All, ordered by the comma list sSort (a field may end in " desc"), from the
    ''' iStart-th (1 first) match, at most iMax of them.
    ''' </summary>
    Public Function GetEntities(xFilter As dbPacket, sFields As String, sSort As String, iStart As Integer, iMax As Integer) As dbPacket
        On Error GoTo ErrorHandler

        Dim oList As New List(Of dbEntity)
        Dim oResult As New dbPacket("Entities")
        ' Fields are projected unless sFields is empty or names All in any case, e.g. Name,all.
        Dim bAll As Boolean = Len(sFields) = 0 OrElse InStr("," & sFields & ",", ",All,", CompareMethod.Text) > 0

        SyncLock m_Dictionary
            For Each _Entity As dbEntity In m_Dictionary.Values
                ' Clones are taken under the lock, so the sorting and paging below work on copies
                ' and never change stored entities.
                If _Entity.TestFilter(xFilter, False) Then oList.Add(_Entity.Clone())
            Next
        End SyncLock

        Dim aSorts() As String = Split(sSort, ",")
        ' Keys are applied last to first and each sort keeps ties in order, so the first key ends
        ' up primary: Name,State desc orders by Name and, within one Name, by State descending.
        For i As Integer = aSorts.Length - 1 To 0 Step -1
            If Len(Trim(aSorts(i))) > 0 Then oList = SortedBy(oList, Trim(aSorts(i)))
        Next

        ' iStart 11 and iMax 10 skip 10 and take 10, giving matches 11 to 20; iStart below 1
        ' counts as 1, and iMax of 0 or less takes all.
        For Each _Entity As dbEntity In oList.Skip(Math.Max(iStart, 1) - 1).Take(IIf(iMax > 0, iMax, Integer.MaxValue))
            Dim oOut As dbPacket = _Entity
            If Not bAll Then
                oOut = New dbPacket(m_Type)
                ' Id is always written first and skipped in the list, so it is not written twice;
                ' listed fields the entity lacks come out empty.
                oOut.Value("Id") = _Entity.Id
                For Each sField As String In Split(sFields, ",")
                    If Len(sField) > 0 AndAlso UCase(sField) <> "ID" Then oOut.Value(sField) = _Entity(sField, "")
                Next
            End If
            ' oOut is typed dbPacket, so this goes through the base Value into the XML, putting
            ' back the State the constructor took out.
            oOut.Value("State") = _Entity.State
            oResult.Append(oOut)
        Next

        Return oResult

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.GetEntities")
        Resume Next
    End Function

    ''' <summary>The list ordered by one field (text, ignoring case; "Field desc" turns it round), keeping the order of equal ones.</summary>
    Private Shared Function SortedBy(oList As List(Of dbEntity), sSort As String) As List(Of dbEntity)
        ' Example: Name DESC sorts descending on Name; the five characters " desc" are cut off and
        ' the rest is trimmed.
        Dim bDesc As Boolean = LCase(sSort).EndsWith(" desc")
        Dim sField As String = If(bDesc, Trim(Left(sSort, Len(sSort) - 5)), sSort)
        ' Each key is read once as text, so numbers sort as strings: 10 comes before 9.
        Dim aKeys As List(Of String) = oList.Select(Function(e) CStr(e(sField, ""))).ToList()
        Dim aOrder As IEnumerable(Of Integer) = Enumerable.Range(0, oList.Count)
        ' Indices are ordered rather than entities; LINQ OrderBy is stable, which GetEntities
        ' relies on for multi-key sorts.
        aOrder = If(bDesc, aOrder.OrderByDescending(Function(n) aKeys(n), StringComparer.OrdinalIgnoreCase),
                           aOrder.OrderBy(Function(n) aKeys(n), StringComparer.OrdinalIgnoreCase))
        Return aOrder.Select(Function(n) oList(n)).ToList()
    End Function

    Public Function Remove(sId As String) As Boolean
        On Error GoTo ErrorHandler

        Dim retval As Boolean = False

        SyncLock m_Dictionary
            ' True only when an entity with that Id was there to remove.
            If m_Dictionary.ContainsKey(sId) Then
                m_Dictionary.Remove(sId)
                retval = True
            End If
        End SyncLock

        Return retval

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.Remove")
        Resume Next
    End Function


    Public Function GetValue(sId As String, ByRef sValName As String, sDefault As String, Optional ToUpper As Boolean = False) As String
        On Error GoTo ErrorHandler

        Dim retval As String = ""

        SyncLock m_Dictionary
            ' A missing Id returns an empty string, not sDefault; sDefault applies only when the
            ' entity exists but lacks the field.
            If m_Dictionary.ContainsKey(sId) Then
                If ToUpper Then
                    retval = UCase(m_Dictionary(sId)(sValName, sDefault))
                Else
                    retval = m_Dictionary(sId)(sValName, sDefault)
                End If
            End If
        End SyncLock

        Return retval

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.GetValue")
        Resume Next
    End Function

    Public Function GetValue(sId As String, ByRef sValName As String) As Object
        On Error GoTo ErrorHandler

        Dim retval As Object = ""

        SyncLock m_Dictionary
            If m_Dictionary.ContainsKey(sId) Then
                ' No default is passed, so a missing field gives whatever the packet returns for
                ' an absent value; a missing Id gives an empty string.
                retval = m_Dictionary(sId)(sValName)
            End If
        End SyncLock

        Return retval

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.GetValue")
        Resume Next
    End Function


    Public Function GetItem(sId As String) As dbEntity
        On Error GoTo ErrorHandler

        Dim retval As dbEntity = Nothing

        SyncLock m_Dictionary
            ' Same lookup as GetEntity(sId): Nothing for an unknown Id.
            If m_Dictionary.ContainsKey(sId) Then
                retval = m_Dictionary(sId)
            End If
        End SyncLock

        Return retval

        Exit Function
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  dbEntityArray.GetItem")
        Resume Next
    End Function

    ''' <summary>
    ''' returns the first _Entity that matches the xFilter
    ''' </summary>
    ''' <param name="xFilter"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetItem(xFilter As dbPacket) As dbEntity
        Dim retval As dbEntity = Nothing

        Try

            SyncLock m_Dictionary
                ' Same search as GetEntity(xFilter): the first match in enumeration order, without
                ' defaults.
                For Each _Entity As dbEntity In m_Dictionary.Values
                    If _Entity.TestFilter(xFilter, False) Then
                        retval = _Entity
                        Exit Try
                    End If

                Next
            End SyncLock


        Catch ex As Collections.Generic.KeyNotFoundException
        Catch Exp As Exception
            DealErrorSvr(Exp.Message & "  @  dbEntityArray.GetItem2")
        End Try

        Return retval
    End Function


End Class
