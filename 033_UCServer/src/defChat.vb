' Processes chat queue commands. The PRECREATE step fills in defaults for a new chat record. After
' CREATE, SET or DELETE, the code enqueues follow-up CHAT packets: an MF body record, MC per-user
' records and MN notification records. It then enqueues a final SET that refreshes the SyncTime of
' the thread chat. ProcessOther refuses every generic command routed to it. For MM records, when
' gLegacyMessaging is on, SendV3toV2Message passes the body to each other MC or MD member of the
' thread through gDefMessage.
Imports Microsoft.VisualBasic.Strings

Class defChat
    Inherits defBase

    ''' <summary>
    ''' Returns FAILURE with COMMANDNOTSUPPORTED for every get, set, delete, create or other command
    ''' that reaches it, so chat entities have no queue-specific generic handling.
    ''' </summary>
    Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
        On Error GoTo ErrorHandler
        'you need to process things that are queue specific, for example get, set, create, delete local entities...
        'this will get called for get,set,delete,create, and any other event that doesn't have a specific handler here

        Return New Response("FAILURE", "COMMANDNOTSUPPORTED")

' Logs the error text with the method name, then Resume Next continues with the statement after
' the one that failed.
ErrorHandler:
        modUCServer.DealErrorSvr(Err.Description & "  @  defChat.ProcessOther")
        Resume Next
    End Function

    Public Overrides Sub ProcessCustom(ByVal sCommand As String, ByRef Msg As QueueMessage)
        ' Any failing statement jumps to the handler, which logs and resumes at the next
        ' statement, so one failed lookup or enqueue does not stop the later steps.
        On Error GoTo ErrorHandler
        'you need to process your own custom commands here

        Dim oUser As UCServer.dbEntity = Nothing
        Dim sChat As String = Nothing
        Dim oPacket As dbPacket
        Dim oQuickChat As dbEntity
        Dim sBase As String

        ' Only PRECREATE, CREATE, SET and DELETE are handled; any other command leaves sChat
        ' empty, so nothing is enqueued.
        Select Case sCommand
            Case "PRECREATE"
                ' Each default is written only when the incoming values lack it, so a
                ' caller-supplied SyncTime, Id or ThreadChatId is kept.
                If Not Msg.HasValue("Values\SyncTime") Then Msg.Packet.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()
                If Not Msg.HasValue("Values\Id") Then Msg.Packet.Value("Values\Id") = Common.GetGuid
                ' A chat with no ThreadChatId becomes its own thread root: a new Id X also gets
                ' ThreadChatId X.
                If Not Msg.HasValue("Values\ThreadChatId") Then Msg.Packet.Value("Values\ThreadChatId") = Msg.Packet.Value("Values\Id")
                ' Caps the body at 200 characters; shorter bodies pass through unchanged.
                Msg.Packet.Value("Values\Body") = Left(Msg("Values\Body"), 200)

            Case "CREATE"
                ' The user is looked up only when UserId is non-empty; otherwise oUser stays
                ' Nothing and the User subpacket is set to Nothing.
                If Len(Msg("UserId")) > 0 Then oUser = modUCServer.QuickEntity("USER", Msg("UserId"))
                Msg.SubPacket("User") = oUser

                ' In the MA and MB paths sChat is never set, so no final SyncTime SET is enqueued
                ' for these records.
                If Msg("ClassType") = "MA" Or Msg("ClassType") = "MB" Then
                    ' An MA record is a group, so it also gets an MF record whose body is a
                    ' thumbnail of the Proper-cased group body.
                    If Msg("ClassType") = "MA" Then
                        'we need to create the MF Body Chat
                        oPacket = New dbPacket
                        oPacket.Value("Command") = "CREATE"
                        oPacket.Value("Entity") = "CHAT"
                        oPacket.Value("Values\ThreadChatId") = Msg("ThreadChatId")
                        oPacket.Value("Values\ClassType") = "MF"
                        oPacket.Value("Values\Body") = modUCServer.GetThumbnail(Proper(Msg("Body")))
                        oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()

                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    End If

                    'we need to create the MC Chat for this user
                    oPacket = New dbPacket
                    oPacket.Value("Command") = "CREATE"
                    oPacket.Value("Entity") = "CHAT"
                    oPacket.Value("Values\UserId") = Msg("UserId")
                    oPacket.Value("Values\ThreadChatId") = Msg("ThreadChatId")
                    oPacket.Value("Values\ClassType") = "MC"
                    oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()
                    Queue.EnqueuePacket(oPacket, Nothing, Nothing)

                    If Msg("ClassType") = "MB" Then
                        'we need to create the MC Chat for the other user
                        oPacket = New dbPacket
                        oPacket.Value("Command") = "CREATE"
                        oPacket.Value("Entity") = "CHAT"
                        oPacket.Value("Values\UserId") = Msg("OtherUserId")
                        oPacket.Value("Values\ThreadChatId") = Msg("ThreadChatId")
                        oPacket.Value("Values\ClassType") = "MC"
                        oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()
                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    End If
                ElseIf Msg("ClassType") = "MC" Or Msg("ClassType") = "MD" Then
                    ''''''''''''''''''''''''''''''''''''''''''''''''
                    'determine if need to create a membership chat
                    ''''''''''''''''''''''''''''''''''''''''''''''''
                    oQuickChat = modUCServer.QuickEntity("CHAT", Msg("ThreadChatId"))
                    If Not oQuickChat Is Nothing Then
                        If oQuickChat("ClassType") = "MA" Then
                            'this is a group, add a membership chat

                            If Not oUser Is Nothing Then
                                'we need to create the MN Chat for this user
                                oPacket = New dbPacket
                                oPacket.Value("Command") = "CREATE"
                                oPacket.Value("Entity") = "CHAT"
                                oPacket.Value("Values\UserId") = Msg("UserId")
                                oPacket.Value("Values\ThreadChatId") = Msg("ThreadChatId")
                                oPacket.Value("Values\ClassType") = "MN"
                                oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()

                                ' An MC record produces the administrator notice and an MD record
                                ' produces the standard-member notice.
                                If Msg("ClassType") = "MC" Then
                                    oPacket.Value("Values\Body") = "User <" & oUser("Name") & "> is now an administrator of the group."
                                Else
                                    oPacket.Value("Values\Body") = "User <" & oUser("Name") & "> is now a standard member of the group."
                                End If

                                Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                            End If
                        End If
                    End If

                    ' Set whether or not a notice was enqueued, so the thread's SyncTime is
                    ' refreshed either way.
                    sChat = Msg("ThreadChatId")

                ElseIf Msg("ClassType") = "MM" Then
                    'these classtypes require special processing 

                    If gLegacyMessaging Then
                        ' MM bodies are forwarded to legacy recipients only while gLegacyMessaging
                        ' is on.
                        SendV3toV2Message(Msg)
                    End If

                    sChat = Msg("ThreadChatId")
                Else
                    sChat = Msg("ThreadChatId")
                End If

            Case "SET"
                If Len(Msg("UserId")) > 0 Then oUser = modUCServer.QuickEntity("USER", Msg("UserId"))
                Msg.SubPacket("User") = oUser

                ' The text compare makes the match case-insensitive, and any change list
                ' containing "Body" anywhere counts.
                If Msg("ClassType") = "MA" AndAlso InStr(Msg("Changes"), "Body", vbTextCompare) > 0 Then
                    'user changed the group name, change the body of the MF record to match
                    sBase = modUCServer.QuickValue("CHAT", New dbFilter("ClassType=MF,ThreadChatId=" & Msg("ThreadChatId")), "Body")
                    ' Appending "-" makes an empty body pass the test: "" gives "-" (true), "Team"
                    ' gives "T" (false). So the MF body is rewritten only when it is empty or
                    ' starts with "-".
                    If Left(sBase & "-", 1) = "-" Then
                        oPacket = New dbPacket
                        oPacket.Value("Command") = "SET"
                        oPacket.Value("Entity") = "CHAT"
                        oPacket.Value("Filter\ThreadChatId") = Msg("ThreadChatId")
                        oPacket.Value("Filter\ClassType") = "MF"
                        oPacket.Value("Values\Body") = modUCServer.GetThumbnail(Proper(Msg("Body")))
                        oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()
                        oPacket.Value("CanCreate") = "1"
                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    End If

                ElseIf Msg("ClassType") = "ME" Then
                    'user pressed the leave link, create a notification message to group members
                    If Not oUser Is Nothing Then
                        'we need to create the MN Chat for this user
                        oPacket = New dbPacket
                        oPacket.Value("Command") = "CREATE"
                        oPacket.Value("Entity") = "CHAT"
                        oPacket.Value("Values\UserId") = Msg("UserId")
                        oPacket.Value("Values\ThreadChatId") = Msg("ThreadChatId")
                        oPacket.Value("Values\ClassType") = "MN"
                        oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()

                        oPacket.Value("Values\Body") = "User <" & oUser("Name") & "> has left the group."

                        Queue.EnqueuePacket(oPacket, Nothing, Nothing)
                    End If
                End If

                'we only want to go to the chat if the changes update more than just the SyncTime
                If Len(Replace(Msg("Changes"), "SyncTime", "", , , vbTextCompare)) > 2 Then
                    sChat = Msg("ThreadChatId")
                End If
            Case "DELETE"
                ' A DELETE carries the thread id in its filter, not in its values.
                sChat = Msg("Filter\ThreadChatId")
        End Select

        ' Bumps SyncTime on the chat whose Id equals the thread id, through the queue rather than
        ' directly.
        If Len(sChat) > 0 Then
            'update the sync time on the ThreadChat
            oPacket = New dbPacket
            oPacket.Value("Command") = "SET"
            oPacket.Value("Entity") = "CHAT"
            oPacket.Value("Id") = sChat
            oPacket.Value("Values\SyncTime") = System.DateTime.Now.ToUniversalTime()
            Queue.EnqueuePacket(oPacket, Nothing, Nothing)
        End If
        ' Keeps normal completion from falling into the error handler.
        Exit Sub
ErrorHandler:
        modUCServer.DealErrorSvr(Err.Description & "  @  defChat.ProcessCustom")
        Resume Next
    End Sub

    ''' <summary>
    ''' Fetches the thread's MC and MD members and sends the body to each one except the sender as a
    ''' CreateAndSend message.
    ''' </summary>
    Sub SendV3toV2Message(ByVal Msg As QueueMessage)
        On Error GoTo ErrorHandler
        Dim oMsgResp As Response
        Dim oV2Msg As QueueMessage
        Dim oUser As dbEntity
        Dim oV3User As dbEntity

        Dim sChatId As String = Msg("ThreadChatId")
        Dim sUserId As String = Msg("UserId")

        ' The sender is looked up before validation; a missing sender is caught by the exit check
        ' below.
        oV3User = modUCServer.gDefUser.GetEntity("Id", sUserId, "", "")

        Dim sBody As String = Msg("Body")

        ' Stops when the chat id or user id is empty or the sender does not resolve.
        If Len(sChatId) = 0 Or Len(sUserId) = 0 Or oV3User Is Nothing Then Exit Sub

        ' The chat id is XML-escaped before going into the filter, and the two ClassType elements
        ' request both MC and MD member records.
        oV2Msg = New QueueMessage("<Packet><Filter><ThreadChatId>" & System.Security.SecurityElement.Escape(sChatId) & "</ThreadChatId><ClassType>MC</ClassType><ClassType>MD</ClassType></Filter></Packet>")
        oMsgResp = modUCServer.gDefChat.ProcessGet(oV2Msg)
        For Each oUserChat As dbPacket In oMsgResp.Packet.SubPacket("Entities").SubPackets
            Select Case oUserChat.Value("ClassType")
                ' Re-checks the class type so any other record in the result is skipped.
                Case "MC", "MD"
                    'don't send to the person sending the message
                    If sUserId = oUserChat.Value("UserId") Then Continue For

                    oUser = modUCServer.gDefUser.GetEntity("Id", oUserChat.Value("UserId"), "", "")
                    ' Skips members whose user record can't be found.
                    If oUser Is Nothing Then Continue For
                    oV2Msg = New QueueMessage
                    ' Reuses the incoming message's TCP session for each outgoing message.
                    oV2Msg.m_TcpSession = Msg.m_TcpSession
                    oV2Msg.Packet.Value("Command") = "CreateAndSend"
                    oV2Msg.Packet.Value("Legacy") = "1"

                    ' Each message goes to the member's ShortName, uses the sender's ShortName as
                    ' the reply address, and carries the chat id as ThreadMessageId.
                    oV2Msg.Packet.Value("Values\ThreadMessageId") = sChatId
                    oV2Msg.Packet.Value("Values\Destination") = oUser("ShortName")
                    oV2Msg.Packet.Value("Values\CreateUserId") = oV3User.Id
                    oV2Msg.Packet.Value("Values\CreateTenantId") = oV3User("TenantId")
                    oV2Msg.Packet.Value("Values\ReplyAddress") = oV3User("ShortName")
                    oV2Msg.Packet.Value("Values\Body") = sBody

                    ' Handled at once by gDefMessage rather than enqueued, so each recipient's
                    ' message is processed in this loop.
                    modUCServer.gDefMessage.ProcessOther(oV2Msg)
            End Select
        Next
        Exit Sub
ErrorHandler:
        modUCServer.DealErrorSvr(Err.Description & "  @  defChat.SendV3toV2Message")
        Resume Next
    End Sub

End Class
