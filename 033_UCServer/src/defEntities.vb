' Defines two handlers derived from defBase that adjust request messages around the base
' processing. defExtraData tags Get, Create, Set, Delete and Monitor requests for several entity
' kinds with a two-letter EntityType and lets the base do the work. Create, Set and Delete then
' reload that entity type, and Delete also removes equipment whose EnterpriseId matches the
' deleted id. For CONNECTION and CALL requests, defLive lifts user, device, class type and contact
' telephone conditions out of the filter packet and turns them into an SQL fragment stored as the
' message's Exists value. Each method logs errors through DealErrorSvr and resumes at the next
' statement.
Imports System.Data.SqlServerCe
Imports Microsoft.Win32
Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.Web
Imports System.Collections.Generic
Imports System.Management
Imports System.Security.Cryptography
Imports System.Xml.Serialization
Class defExtraData
    Inherits defBase

    ''' <summary>
    ''' Sort entries are taken out of the packet before the base Get runs and are applied afterwards
    ''' to the returned Entities list, so the base query never sees them.
    ''' </summary>
    Public Overrides Function ProcessGet(ByRef Msg As QueueMessage) As Response
        ' On any error the message is logged and execution resumes at the statement after the
        ' failing one, so the method carries on rather than aborting.
        On Error GoTo ErrHandler

        AddTypeFilter(Msg)
        Dim r As dbPacket = Msg.SubPacket("Sort").Clone("")
        Msg.Packet.Remove("Sort")
        Dim Res As Response = MyBase.ProcessGet(Msg)

        If r.Count > 0 Then
            ' Entries are applied from last to first, so the first Sort entry is applied last and,
            ' with a stable sort, becomes the primary key. A missing Order means ascending; any
            ' Order other than ASC, in any case, sorts descending.
            For I As Integer = r.Count To 1 Step -1
                Dim Sort As dbPacket = r("#" & I)
                Res.Packet("Entities").Sort(Sort.Name, UCase(Sort.Attribute("Order", "ASC")) = "ASC")
            Next
        End If
        Return Res
        Exit Function
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "ProcessGet(ExtraData)")
        Resume Next
    End Function
    Public Overrides Function ProcessCreate(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrHandler

        AddTypeFilter(Msg)
        Dim Res As Response = MyBase.ProcessCreate(Msg)
        ' Filter\EntityType is preferred, falling back to the Values\EntityType that AddTypeFilter
        ' writes for CREATE, so the reload targets the type just created.
        Reload(Msg.Packet.Value("Filter\EntityType", Msg.Packet.Value("Values\EntityType")))
        Return Res
        Exit Function
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "ProcessCreate")
        Resume Next
    End Function
    Public Overrides Function ProcessSet(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrHandler

        ' Read before AddTypeFilter, which can overwrite Filter\EntityType with the type code;
        ' with no filter type, the entity name is used.
        Dim oldEntityType As String = Msg("Filter\EntityType", Msg("Entity"))
        AddTypeFilter(Msg)
        Dim Res As Response = MyBase.ProcessSet(Msg)
        Reload(oldEntityType)
        Return Res
        Exit Function
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "ProcessSet")
        Resume Next
    End Function
    Public Overrides Function ProcessDelete(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrHandler

        AddTypeFilter(Msg)
        Dim Res As Response = MyBase.ProcessDelete(Msg)
        Reload(Msg.Packet.Value("Filter\EntityType", Msg("Entity")))

        Dim m As QueueMessage = New QueueMessage()
        ' The deleted record's id (Filter\Id, else Id) becomes the EnterpriseId filter used to
        ' find its equipment; with no id, no equipment is touched.
        Dim path As String = Msg("Filter\Id", Msg("Id"))   'delete descendent entities
        If Len(path) > 0 Then             'delete equipments
            m.Packet.Value("Filter\EnterpriseId") = path
            Dim res2 As Response = gDefEquipment.ProcessGet(m)
            ' A new message is used for the deletes so the EnterpriseId filter is not carried
            ' over; its Id is overwritten on each pass, giving one delete per equipment found.
            m = New QueueMessage()
            For Each P As dbPacket In res2.Packet.SubPacket("Entities").SubPackets
                m.Packet.Value("Id") = P.Id
                Dim Res_ As Response = gDefEquipment.ProcessDelete(m)
            Next
        End If
        Return Res
        Exit Function
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "ProcessDelete")
        Resume Next
    End Function
    Public Overrides Function ProcessMonitor(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrHandler

        AddTypeFilter(Msg)
        Dim Res As Response = MyBase.ProcessMonitor(Msg)
        Return Res
        Exit Function
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "ProcessMonitor")
        Resume Next
    End Function

    ''' <summary>
    ''' Maps the entity name, singular or plural and case-insensitive, to a two-letter type code;
    ''' other entities leave the message unchanged. CREATE writes the code into Values\EntityType.
    ''' Any other command drops Filter\All and, when neither Id nor Filter\Id is given, filters on
    ''' the code. For example, Entity 'Rules' with Command 'Get' and no Id gets Filter\EntityType =
    ''' 'RU'.
    ''' </summary>
    Private Sub AddTypeFilter(ByVal msg As QueueMessage)
        On Error GoTo ErrHandler
        Dim s As String
        Select Case UCase(msg.Packet.Value("Entity"))
            Case "RULE", "RULES" : s = "RU"
            Case "FEDERATION", "FEDERATIONS" : s = "FD"
            Case "GEOLOCATION", "GEOLOCATIONS" : s = "GL"
            Case "AVAILABILITYEVENT", "AVAILABILITYEVENTS" : s = "AE"
            Case "CHANNEL", "CHANNELS" : s = "CM"
            Case Else : Exit Sub
        End Select
        Select Case UCase(msg.Packet.Value("Command"))
            Case "CREATE" : msg.Packet.Value("Values\EntityType") = s
            Case Else
                msg.Packet("Filter").Remove("All")
                If Not msg.HasValue("Id") Then
                    If msg.HasValue("Filter\Id") Then Exit Sub
                    msg.Packet.Value("Filter\EntityType") = s
                End If
        End Select

        Exit Sub
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "GetEntityType")
        Resume Next
    End Sub
End Class
Class defLive
    Inherits defBase

    Public Overrides Sub Init()
    End Sub

    ''' <summary>
    ''' Doubles single quotes so a value can sit inside an SQL string literal, e.g. O'Neil becomes
    ''' O''Neil.
    ''' </summary>
    Private Shared Function SqlText(ByVal Value As String) As String
        Return Replace(Value, "'", "''")
    End Function

    Public Overrides Sub PreProcessGet(ByVal Msg As QueueMessage)
        On Error GoTo ErrHandler

        MyBase.PreProcessGet(Msg)

        ' Only CONNECTION and CALL requests get the Exists fragment, and a NoPolicy value skips
        ' it.
        If Name <> "CONNECTION" And Name <> "CALL" Then Exit Sub
        If Msg.HasValue("NoPolicy") Then Exit Sub
        Dim Filter As dbPacket = Msg.SubPacket("Filter")
        Dim AsUser As String = Msg.Packet.Value("AsUser", "") 'it is calculated in the user with agent privileges side as if it is done in this side it contains all devices and users
        Dim ExistsClause As String = "", ContactTel As String = "", WhereInUser As String = ""
        Dim ClassType As String = ""
        Dim WhereInDevice As String = "", WhereNotInUser As String = "", WhereNotInDevice As String = ""

        ' Lists are built as 'a', 'b', with a trailing comma and space, which Left(..., Len - 2)
        ' strips before the list is wrapped in IN (...).
        If Len(WhereInUser) > 0 And Len(WhereInDevice) > 0 Then
            WhereInUser = " and ( Connection.UserId in (" & Left(WhereInUser, Len(WhereInUser) - 2) & ")"
            WhereInDevice = " or Connection.DeviceId in (" & Left(WhereInDevice, Len(WhereInDevice) - 2) & ") )"
        ElseIf Len(WhereInUser) > 0 Then
            WhereInUser = " and Connection.UserId in (" & Left(WhereInUser, Len(WhereInUser) - 2) & ")"
        ElseIf Len(WhereInDevice) > 0 Then
            WhereInDevice = " and Connection.DeviceId in (" & Left(WhereInDevice, Len(WhereInDevice) - 2) & ")"
        End If

        If Len(WhereNotInUser) > 0 Then
            WhereNotInUser = " and Connection.UserId not in (" & Left(WhereNotInUser, Len(WhereNotInUser) - 2) & ")"
        End If
        If Len(WhereNotInDevice) > 0 Then
            WhereNotInDevice = " and Connection.DeviceId not in (" & Left(WhereNotInDevice, Len(WhereNotInDevice) - 2) & ")"
        End If

        If Len(WhereInUser & WhereInDevice & WhereNotInUser & WhereNotInDevice) > 0 Then
            ExistsClause = " AND " & IIf(Name = "CALL", " EXISTS (SELECT * FROM CONNECTION WHERE CALL.ID = CONNECTION.CALLID ", "(") & WhereInUser & WhereInDevice & WhereNotInUser & WhereNotInDevice
            ' For non-CALL requests the prefix ' AND (' is followed by a clause starting ' and',
            ' giving ' AND ( and ...'. The ten-character check drops that inner and, leaving ' AND
            ' ( Connection.UserId in (...)'.
            If UCase(Left(ExistsClause, 10)) = " AND ( AND" Then ExistsClause = " AND (" & Mid(ExistsClause, 11)
        End If

        Dim OrCondition As dbPacket, FilterItem As dbPacket, SubItem As dbPacket
        Dim I As Integer, J As Integer
        ' The lists are reset so the filter walk below builds them afresh.
        WhereInUser = "" : WhereInDevice = ""
        I = 1
        While I <= Filter.Count 'first adds all the filtering options, and removes filter options used for other purpose
            FilterItem = Filter(I)
            ' A ContactTel filter becomes an Or condition matching either CallerTel or CalledTel,
            ' appended at the end of the filter. Its name, Condition, matches no branch, so the
            ' walk passes over it when reached.
            If UCase(FilterItem.Name) = "CONTACTTEL" Then
                OrCondition = New dbPacket("Condition")
                OrCondition.Attribute("Operator") = "Or"
                SubItem = FilterItem.Clone("CallerTel")
                OrCondition.Append(SubItem)
                SubItem = FilterItem.Clone("CalledTel")
                OrCondition.Append(SubItem)
                Filter.Append(OrCondition)
                Filter.Remove(FilterItem)
                I = I - 1
            ElseIf UCase(FilterItem.Name) = "CONDITION.OR" Then
                ' Only CONNECTION.USERID and CONNECTION.DEVICEID children are moved into the IN
                ' lists and removed; J advances only past children that stay. The Condition.Or
                ' item itself is kept.
                J = 1
                While J <= FilterItem.Count
                    SubItem = FilterItem(J)
                    If UCase(SubItem.Name) = "CONNECTION.USERID" Then
                        ' InStr on the quoted value skips duplicates: once 'u1', is listed, a
                        ' second u1 is not added.
                        If InStr(WhereInUser, "'" & SqlText(SubItem.InnerText) & "'") = 0 Then WhereInUser = WhereInUser & "'" & SqlText(SubItem.InnerText) & "', "
                        FilterItem.Remove(SubItem)
                    ElseIf UCase(SubItem.Name) = "CONNECTION.DEVICEID" Then
                        If InStr(WhereInDevice, "'" & SqlText(SubItem.InnerText) & "'") = 0 Then WhereInDevice = WhereInDevice & "'" & SqlText(SubItem.InnerText) & "', "
                        FilterItem.Remove(SubItem)
                    Else
                        J = J + 1
                    End If
                End While
            ElseIf UCase(FilterItem.Name) = "CONNECTION" Then
                J = 1
                While J <= FilterItem.Count
                    SubItem = FilterItem(J)
                    Select Case UCase(SubItem.Name)
                        Case "USERID" : If InStr(WhereInUser, "'" & SqlText(SubItem.InnerText) & "'") = 0 Then WhereInUser = WhereInUser & "'" & SqlText(SubItem.InnerText) & "', "
                            FilterItem.Remove(SubItem)
                        Case "DEVICEID" : If InStr(WhereInDevice, "'" & SqlText(SubItem.InnerText) & "'") = 0 Then WhereInDevice = WhereInDevice & "'" & SqlText(SubItem.InnerText) & "', "
                            FilterItem.Remove(SubItem)
                        Case "CLASSTYPE" : ClassType = SqlText(SubItem.InnerText)
                            FilterItem.Remove(SubItem)
                        ' A comma-separated value becomes a quoted list, e.g. 1,2 gives '1','2',
                        ' and a later ContactTel child replaces an earlier one.
                        Case "CONTACTTEL" : ContactTel = "'" & Replace(SqlText(SubItem.InnerText), ",", "','") & "', "
                            FilterItem.Remove(SubItem)
                        Case Else : J = J + 1
                    End Select
                End While
                Filter.Remove(FilterItem)
                I = I - 1
            End If
            I = I + 1
        End While

        If Len(WhereInUser) > 0 Then WhereInUser = " and Connection.UserId in (" & Left(WhereInUser, Len(WhereInUser) - 2) & ") "
        If Len(WhereInDevice) > 0 Then WhereInDevice = " and Connection.DeviceId in (" & Left(WhereInDevice, Len(WhereInDevice) - 2) & ") "
        If Len(ContactTel) > 0 Then ContactTel = " and Connection.ContactTel in (" & Left(ContactTel, Len(ContactTel) - 2) & ") "
        ' For CALL the conditions go inside an EXISTS subquery on CONNECTION joined by CALLID.
        ' ClassType is added only when at least one user, device or telephone condition exists.
        ' Example: user u1 gives ' AND  EXISTS (SELECT * FROM CONNECTION WHERE CALL.ID =
        ' CONNECTION.CALLID  and Connection.UserId in ('u1') ) '.
        If Len(WhereInUser & WhereInDevice & ContactTel) > 0 Then
            If Len(ExistsClause) = 0 Then
                ExistsClause = " AND " & IIf(Name = "CALL", " EXISTS (SELECT * FROM CONNECTION WHERE CALL.ID = CONNECTION.CALLID ", "(") & WhereInUser & WhereInDevice & ContactTel
            Else
                ExistsClause = ExistsClause & WhereInUser & WhereInDevice & ContactTel
            End If
            If Len(ClassType) > 0 Then ExistsClause = ExistsClause & " AND CONNECTION.CLASSTYPE = '" & ClassType & "' "
        End If
        ' Closes the parenthesis opened by the EXISTS subquery or by '('; when no condition was
        ' found, Exists is set to an empty string.
        If Len(ExistsClause) > 0 Then ExistsClause = ExistsClause & ") "
        Msg.Packet.Value("Exists") = ExistsClause

        If Name = "CALL" Then
            ' External and Recorded keep any value the request supplies and otherwise take the
            ' stored setting, defaulting to empty.
            Filter.Value("External") = Filter.Value("External", Common.GetSetting("External", ""))
            Filter.Value("Recorded") = Filter.Value("Recorded", Common.GetSetting("Recorded", ""))
        End If
        Exit Sub
ErrHandler:
        DealErrorSvr(Err.Description & "  @  " & "defLive.PreProcessGet")
        Resume Next
    End Sub
End Class
