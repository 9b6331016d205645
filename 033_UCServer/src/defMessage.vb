''' <summary>
''' Creates, sends and files message entities, and copies delivered text into chat entities.
''' CREATEANDSEND and SETANDSEND first run the base create or set, then call ProcessOther again with
''' a new SEND message carrying the id, user and tenant. SEND files the sender's copy in their Sent
''' folder and delivers one Inbox copy per destination through SendMessage. GetFolderId finds or
''' creates a user's folder of a given class type, and every filing path uses it. Every routine
''' except the constructor logs a failing statement through DealErrorSvr and resumes at the next
''' one.
''' </summary>
Class defMessage
    Inherits defBase

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Process an Entity Command not processed by the Base class"
    Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo ProcError

        Dim GoodSends As Integer, BadSends As Integer
        Dim FolderId As String
        Dim sDestination() As String, sOneDestination As String


        Dim UserId As String
        ' The acting user comes from the TCP session when there is one. Queued messages without a
        ' session carry it in Values\CreateUserId, which is how the SEND messages built below pass
        ' it on.
        If Msg.m_TcpSession IsNot Nothing Then
            UserId = Msg.m_TcpSession.m_Session("UserId")
        Else
            UserId = Msg("Values\CreateUserId")
        End If


        Select Case Msg("Command", "", True)
            Case "CREATEANDSEND"
                Msg.Packet.Value("Values\CreateUserId") = UserId
                ' Each created message gets a fresh GUID hash before the base create runs.
                Msg.Packet.Value("Values\Hash") = GetGuid()
                Dim objRsp As Response = ProcessCreate(Msg)
                If objRsp.Result = "SUCCESS" Then
                    Dim Msg2 As New QueueMessage
                    Msg2.Packet.Value("Command") = "Send"
                    ' Concatenating with "" turns a missing value into an empty string instead of
                    ' Nothing.
                    Msg2.Packet.Value("Id") = "" & objRsp.Packet.Value("Id")
                    Msg2.Packet.Value("Legacy") = "" & Msg("Legacy")
                    Msg2.m_TcpSession = Msg.m_TcpSession
                    Msg2.Packet.Value("Values\CreateUserId") = UserId
                    Msg2.Packet.Value("Values\CreateTenantId") = Msg("Values\CreateTenantId")
                    ' The SEND branch's response becomes the caller's response, so a successful
                    ' create can still report FAILURE if delivery fails.
                    Return ProcessOther(Msg2)
                Else
                    Return objRsp
                End If
            Case "SETANDSEND"
                Dim objRsp As Response = ProcessSet(Msg)
                ' The id is read before the result check and prefers the top-level Id, with
                ' Filter\Id as the fallback argument.
                Dim Id As String = Msg("Id", Msg("Filter\Id"))
                If objRsp.Result = "SUCCESS" Then
                    Dim Msg2 As New QueueMessage
                    Msg2.Packet.Value("Command") = "Send"
                    Msg2.Packet.Value("Id") = "" & Id
                    Msg2.m_TcpSession = Msg.m_TcpSession
                    Msg2.Packet.Value("Values\CreateUserId") = UserId
                    Msg2.Packet.Value("Values\CreateTenantId") = Msg("Values\CreateTenantId")
                    Return ProcessOther(Msg2)
                Else
                    Return objRsp
                End If
            Case "SEND"

                Dim Id As String = Msg("Id")

                ' The tenant follows the same rule as the user: from the session if present,
                ' otherwise from the message values.
                Dim tenantId As String = If(Msg.m_TcpSession IsNot Nothing, Msg.m_TcpSession.TenantId, Msg("Values\CreateTenantId"))
                ' With no user, FolderId stays empty and the set below writes an empty folder id.
                If Len(UserId) > 0 Then FolderId = GetFolderId(UserId, "FS")

                Dim Msg2 As New QueueMessage
                Msg2.Packet.Value("Id") = "" & Id
                Msg2.Packet.Value("Values\FolderId") = "" & FolderId
                Msg2.Packet.Value("Values\Sent") = Now.ToUniversalTime
                ' The sender's item is moved to Sent and stamped before delivery, whether or not
                ' any destination succeeds.
                ProcessSet(Msg2)

                Dim existingItem As dbEntity = gDefMessage.GetEntity(Id)
                If existingItem Is Nothing Then
                    Return New Response("FAILURE", "NOENTITY")
                End If
                ' Work on a clone so writing Legacy into it leaves the entity returned by
                ' GetEntity untouched.
                Dim item As dbEntity = existingItem.Clone()
                ' For example, "ann; bob;;" splits into four parts. Only "ann" and "bob" survive
                ' the trim and length check, so SendMessage runs twice.
                sDestination = CStr(item.Value("Destination", "")).Split(";"c)
                For Each sOneDestination In sDestination
                    sOneDestination = Trim(sOneDestination)
                    If Len(sOneDestination) > 0 Then

                        item.Value("Legacy") = Msg("Legacy")

                        If SendMessage(sOneDestination, item, tenantId) Then
                            GoodSends += 1
                        Else
                            BadSends += 1
                        End If
                    End If
                Next
                ' Any failed destination outweighs successes: two good and one bad gives
                ' NODESTINATION. A list with no non-empty names gives MISSINGPARAMETER.
                If BadSends > 0 Then
                    Return New Response("FAILURE", "NODESTINATION")
                ElseIf GoodSends > 0 Then
                    Return New Response("SUCCESS")
                Else
                    Return New Response("FAILURE", "MISSINGPARAMETER")
                End If
            Case Else
                Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
        End Select
        Return New Response("SUCCESS")
ProcError:
        DealErrorSvr(Err.Description & "  @  defMessage.ProcessOther")
        ' Resume Next continues after the failing statement, so later steps run with whatever
        ' values were set before the error.
        Resume Next
    End Function
#End Region

#Region "Process a Custom Entity Command not processed by the Base class"
    ''' <summary>
    ''' Fills defaults before a create. Created is always overwritten, while ThreadMessageId, Unread
    ''' and ClassType are set only when absent.
    ''' </summary>
    Public Overrides Sub ProcessCustom(ByVal sCommand As String, ByRef Msg As QueueMessage)
        On Error GoTo ProcError

        If sCommand = "PRECREATE" Then
            Msg.Packet.Value("Values\Created") = Now.ToUniversalTime
            Dim sFolderId As String, sCreateUserId As String
            If Not Msg.HasValue("Values\ThreadMessageId") Then
                Msg.Packet.Value("Values\ThreadMessageId") = GetGuid()
            End If
            If Not Msg.HasValue("Values\Unread") Then
                Msg.Packet.Value("Values\Unread") = 0
            End If
            If Not Msg.HasValue("Values\ClassType") Then
                Msg.Packet.Value("Values\ClassType") = "MT"
            End If
            ' Only a message with no folder and a session user is filed into that user's Draft
            ' folder. Otherwise FolderId and CreateUserId are left as the caller sent them.
            If Not Msg.HasValue("Values\FolderId") Then
                If Msg.m_TcpSession IsNot Nothing Then
                    sCreateUserId = Msg.m_TcpSession.m_Session("UserId")
                Else
                    sCreateUserId = ""
                End If
                If Len(sCreateUserId) > 0 Then
                    sFolderId = GetFolderId(sCreateUserId, "FD")
                    Msg.Packet.Value("Values\CreateUserId") = sCreateUserId
                    ' An explicit Values\UserId from the caller is kept; only a missing one
                    ' defaults to the creator.
                    If Not Msg.HasValue("Values\UserId") Then
                        Msg.Packet.Value("Values\UserId") = sCreateUserId
                    End If
                    Msg.Packet.Value("Values\FolderId") = sFolderId
                End If
            End If

        End If

        Exit Sub
ProcError:
        DealErrorSvr(Err.Description & "  @  defMessage.ProcessCustom")
        Resume Next
    End Sub

    ''' <summary>
    ''' Returns the id of the user's folder with this class type, creating it on first use. For
    ''' example, ("u1", "FS") finds or creates a folder named "Sent" for u1.
    ''' </summary>
    Private Function GetFolderId(ByVal sUserId As String, ByVal sClassType As String)
        On Error GoTo ProcError

        Dim Fol As dbEntity = gDefFolder.GetEntity("UserId", sUserId, "ClassType", sClassType)
        If Fol IsNot Nothing Then
            Return Fol.Id
        End If
        Dim sName As String
        ' Only the display name uses the upper-cased code; the stored ClassType keeps the caller's
        ' casing.
        Select Case UCase(sClassType)
            Case "FI"
                sName = "Inbox"
            Case "FS"
                sName = "Sent"
            Case "FD"
                sName = "Draft"
            Case "FX"
                sName = "Deleted"
            Case Else
                sName = QT("Unknown")
        End Select

        Dim Msg As New QueueMessage
        Msg.Packet.Value("Values\UserId") = "" & sUserId
        Msg.Packet.Value("Values\ClassType") = "" & sClassType
        Msg.Packet.Value("Values\Name") = "" & sName
        Dim Rsp As Response = gDefFolder.ProcessCreate(Msg)

        ' The new folder's id, or an empty string if the create produced none.
        Return Rsp.Packet.Value("Id", "")
ProcError:
        DealErrorSvr(Err.Description & "  @  defMessage.GetFolderId")
        Resume Next
    End Function

    ''' <summary>
    ''' Delivers a message to one destination: the user of that short name (within the tenant), or the user
    ''' logged in at the device of that short name. The copy goes into the user's Inbox, unread, and reaches the
    ''' user's sessions through their monitors.
    ''' </summary>
    Public Function SendMessage(ByVal sDestination As String, ByVal Item As dbPacket, ByVal sTenantId As String) As Boolean
        On Error GoTo ProcError
        Dim oUser As dbEntity
        ' The short name is upper-cased for the user lookup, and the tenant filter is added only
        ' when a tenant is known.
        Dim oFilter As New dbFilter("ShortName", UCase(sDestination))
        If Len(sTenantId) > 0 Then oFilter.Add("TenantId", sTenantId)
        oUser = gDefUser.GetEntity(oFilter)
        If oUser Is Nothing Then
            ' The device fallback uses the destination as given, has no tenant filter, and picks
            ' the user whose CurrentDeviceId is that device.
            Dim oDevice As dbEntity = gDefDevice.GetEntity("ShortName", sDestination, "", "")
            If oDevice IsNot Nothing Then oUser = gDefUser.GetEntity("CurrentDeviceId", oDevice.Id, "", "")
        End If
        If oUser Is Nothing Then Return False

        Dim Msg As New QueueMessage
        ' Each recipient copy starts from a clone of the sent item's values but gets its own new
        ' Id. Separate calls therefore create separate entities.
        Msg.SubPacket("Values") = Item.Clone("Values")
        Msg.Packet.Value("Values\Id") = GetGuid()
        Msg.Packet.Value("Values\UserId") = oUser.Id
        Msg.Packet.Value("Values\FolderId") = GetFolderId(oUser.Id, "FI")
        Msg.Packet.Value("Values\Unread") = 1
        Msg.Packet.Value("Values\Received") = Now.ToUniversalTime
        Dim Rsp As Response = ProcessCreate(Msg)
        ' Legacy came from the incoming SEND message via the loop in ProcessOther. Items flagged
        ' Legacy are not mirrored into chat.
        If gLegacyMessaging AndAlso Not IsTrue(Item.Value("Legacy", "")) Then SendV2toV3Message(oUser, Msg)
        ' Only the message create decides the result; the chat mirroring above cannot change it.
        Return Rsp IsNot Nothing AndAlso Rsp.Result = "SUCCESS"
ProcError:
        DealErrorSvr(Err.Description & "  @  defMessage.SendMessage")
        Resume Next
    End Function

    Public Sub SendV2toV3Message(ByVal Usr As dbEntity, ByVal Msg As QueueMessage)
        On Error GoTo ProcError
        ' The two ids are ordered so the smaller string comes first, so a pair of users maps to
        ' one chat whoever sends. Recipient "B" and creator "A" give Usr1 "A" and Usr2 "B".
        Dim Usr1 As String = Usr.Id
        Dim Usr2 As String = Msg("Values\CreateUserId")
        If Usr2 < Usr1 Then
            Usr1 = Msg("Values\CreateUserId")
            Usr2 = Usr.Id
        End If
        ' Nothing is mirrored if either user id is empty or the body trims to nothing.
        If Len(Usr1) = 0 Or Len(Usr2) = 0 Then Exit Sub
        Dim Body As String = Trim(Msg("Values\Body"))
        If Len(Body) = 0 Then Exit Sub

        Dim Chat As dbEntity, ChatId As String
        Dim I As dbFilter = New dbFilter, Rsp As Response
        I("UserId") = Usr1
        I("OtherUserId") = Usr2
        I("ClassType") = "MB"
        ' An existing MB chat for the ordered pair is reused. Otherwise one is created, and the
        ' method stops if no id comes back.
        Chat = QuickEntity("CHAT", I)
        If Chat IsNot Nothing Then
            ChatId = Chat.Id
        Else
            Dim Msg2 As New QueueMessage
            Msg2.Packet.Value("Values\ClassType") = "MB"
            Msg2.Packet.Value("Values\UserId") = Usr1
            Msg2.Packet.Value("Values\OtherUserId") = Usr2
            Rsp = gDefChat.ProcessCreate(Msg2)
            ChatId = Rsp.Packet.Id
            If Len(ChatId) = 0 Then Exit Sub
        End If

        ' The chat entry and the chat's SyncTime update are enqueued rather than processed here,
        ' so they take effect later, in enqueue order.
        Dim Item As New dbPacket
        Item.Value("Command") = "CREATE"
        Item.Value("Entity") = "CHAT"
        ' The entry's author is the original sender (CreateUserId), not the recipient whose copy
        ' triggered the call.
        Item.Value("Values\UserId") = Msg("Values\CreateUserId")
        Item.Value("Values\ThreadChatId") = ChatId
        Item.Value("Values\ClassType") = "MM"
        Item.Value("Values\Body") = Body
        Item.Value("Values\BodyRtf") = ""
        Item.Value("NoCustom") = "1"
        EnqueuePacket(Item)
        Item = New dbPacket
        Item.Value("Command") = "SET"
        Item.Value("Entity") = "CHAT"
        Item.Value("Id") = ChatId
        Item.Value("Values\SyncTime") = Now.ToUniversalTime
        EnqueuePacket(Item)

        Exit Sub
ProcError:
        DealErrorSvr(Err.Description & "  @  defMessage.SendV2toV3Message")
        Resume Next
    End Sub
#End Region

End Class
