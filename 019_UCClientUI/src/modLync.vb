' Keeps the UC client's calls and presence in step with a running Lync client, and reads a
' contact's phone numbers for dialing. GetLyncClient caches the LyncClient and its own contact;
' the WithEvents handlers on these keep bLyncInactive current and drop the cached client when it
' disconnects. SetLyncCall mirrors telephony connection packets as Lync conversations held in
' lyncConns, and a terminated conversation raises a Hangup action for its connection key.
' SetLyncState skips repeated values and queues SetLyncStateAsync on the thread pool, which works
' out availability and activity under mrLync, using remembered static values, and publishes them.
' Every routine reports errors through DealError and then resumes at the next statement, so a
' failing step never stops the routine.
Imports System.Threading
Imports Microsoft.Lync.Model
Imports Microsoft.Lync.Model.Conversation
Imports Microsoft.Lync.Model.Extensibility
Imports Microsoft.Lync.Model.Group

Public Module modLync

    ''' <summary>
    ''' Maps a dbPacket connection Id to its Lync conversation; SetLyncCall creates it on first use
    ''' and adds to it, and Conversation_StateChanged looks keys up by position.
    ''' </summary>
    Public lyncConns As Dictionary(Of String, Conversation)

    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below follow whatever client is assigned here,
    ''' and setting it to Nothing detaches them.
    ''' </summary>
    Private WithEvents m_LyncClient As LyncClient = Nothing
    Private WithEvents m_LyncContact As Microsoft.Lync.Model.Contact = Nothing
    ''' <summary>
    ''' Set from the own contact's availability code in m_LyncContact_ContactInformationChanged;
    ''' SetLyncStateAsync reads it to decide on an extra availability publish and how to remember
    ''' presence when going off hook.
    ''' </summary>
    Private bLyncInactive As Boolean = False

    Private mrLyncSync As New Object
    ''' <summary>
    ''' Serializes SetLyncStateAsync work items, which may run at once on pool threads and share
    ''' that routine's static locals.
    ''' </summary>
    Private mrLync As New Object


    ''' <summary>
    ''' Returns the cached client while it is signed in, otherwise fetches it again. The return type
    ''' is Object, so callers cast it.
    ''' </summary>
    Public Function GetLyncClient()
        On Error GoTo ErrHandler
        'Try to get the Lync.Client
        'if it throws an exception, it is not running
        If Not (m_LyncClient Is Nothing) Then
            If m_LyncClient.State = ClientState.SignedIn Then
                Return m_LyncClient
            End If
        End If

        ' If GetClient throws, the assignment is skipped and the previous value, which may be
        ' Nothing or a client that is not signed in, is returned.
        On Error Resume Next
        m_LyncClient = LyncClient.GetClient
        If m_LyncClient IsNot Nothing Then
            ' Reassigning moves the ContactInformationChanged and SettingChanged handlers to the
            ' new client's own contact.
            m_LyncContact = m_LyncClient.Self.Contact
        End If
        Return m_LyncClient

ErrHandler:
        DealError(Err.Description & "  @  modLync.GetLyncClient")
        Resume Next
    End Function

    Private Sub m_LyncClient_StateChanged(ByVal sender As Object, ByVal e As Microsoft.Lync.Model.ClientStateChangedEventArgs) Handles m_LyncClient.StateChanged
        On Error GoTo ErrHandler

        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.m_LyncClient_StateChanged")
        Resume Next
    End Sub

    Private Sub m_LyncClient_ClientDisconnected(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_LyncClient.ClientDisconnected
        On Error GoTo ErrHandler
        ' Clearing the cache makes the next GetLyncClient call fetch the client again.
        m_LyncClient = Nothing
        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.m_LyncClient_ClientDisconnected")
        Resume Next
    End Sub

    Private Sub m_LyncContact_ContactInformationChanged(ByVal sender As Object, ByVal e As Microsoft.Lync.Model.ContactInformationChangedEventArgs) Handles m_LyncContact.ContactInformationChanged

        On Error GoTo ErrHandler
        If m_LyncClient Is Nothing Then Exit Sub
        If Not m_LyncClient.State = ClientState.SignedIn Then Exit Sub
        ' Availability comes back as a numeric code: 5000 and 7500 set the flag, 15500 leaves it
        ' as it was, and every other code clears it.
        Select Case m_LyncContact.GetContactInformation(ContactInformationType.Availability)
            Case "3500" : bLyncInactive = False
            Case "5000" : bLyncInactive = True
            Case "6500" : If UCase(m_LyncContact.GetContactInformation(ContactInformationType.Activity)) = "ON-THE-PHONE" Then Exit Select
                bLyncInactive = False
            Case "7500" : bLyncInactive = True
            Case "9500" : bLyncInactive = False
            Case "12500" : bLyncInactive = False
            Case "15500"
            Case Else : bLyncInactive = False
        End Select


        Select Case UCase(m_LyncContact.GetContactInformation(ContactInformationType.Activity))
            Case "FREE"
            Case "INACTIVE"
            Case "BUSY"
            Case "ON-THE-PHONE"
            Case "DONOTDISTURB"
            Case "BERIGHTBACK"
            Case "OFF-WORK"
            Case "AWAY"
        End Select
        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.m_LyncContact_SettingChanged")
        Resume Next
    End Sub

    Private Sub m_LyncContact_SettingChanged(ByVal sender As Object, ByVal e As Microsoft.Lync.Model.ContactSettingChangedEventArgs) Handles m_LyncContact.SettingChanged
        On Error GoTo ErrHandler

        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.m_LyncContact_SettingChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Only Terminated matters. The sender's index among Values is found, then Keys is walked to
    ''' the same index, which relies on Dictionary giving Keys and Values in the same order.
    ''' Example: three entries, sender second gives i = 1; the first key brings i to 0 and the
    ''' second key raises Hangup. If the sender is absent, i equals the count and no key matches.
    ''' </summary>
    Private Sub Conversation_StateChanged(ByVal sender As Object, ByVal e As ConversationStateChangedEventArgs)
        On Error GoTo ErrHandler
        If e Is Nothing Then Exit Sub
        If e.NewState <> ConversationState.Terminated Then Exit Sub

        Dim i As Integer = 0
        Dim item As Conversation
        For Each item In lyncConns.Values
            If item Is sender Then Exit For
            i = i + 1
        Next

        Dim key As String
        For Each key In lyncConns.Keys
            If i = 0 Then
                If Not (gTrayMenu Is Nothing) Then
                    gTrayMenu.RaiseAction("Hangup(ConnectionId=" & key, Nothing)
                End If
                Exit For
            End If
            i = i - 1
        Next
        Exit Sub

ErrHandler:
        DealError(Err.Description & "  @  basInterface.Conversation_StateChanged")
        Resume Next
    End Sub

    ''' <summary>
    ''' Works only when UpdateLync2 is true and Lync automation is available; unknown events are
    ''' ignored.
    ''' </summary>
    Public Sub SetLyncCall(ByVal xConn As UCClient.dbPacket)
        On Error GoTo ErrHandler
        If Not UpdateLync2 Then Exit Sub

        On Error Resume Next
        Dim automation As Microsoft.Lync.Model.Extensibility.Automation = LyncClient.GetAutomation
        On Error GoTo ErrHandler
        If automation Is Nothing Then Exit Sub

        Dim sNum As String = xConn("Call\CalledContact\Tel")
        ' The remote number is the called contact, or the caller when the direction is "I".
        If xConn("Call\Direction") = "I" Then sNum = xConn("Call\CallerContact\Tel")

        Dim oConv As Conversation = Nothing
        If lyncConns Is Nothing Then
            lyncConns = New Dictionary(Of String, Conversation)
        End If

        ' Leaves oConv Nothing when this connection has no conversation yet.
        lyncConns.TryGetValue(xConn.Id, oConv)

        Select Case UCase(xConn("Event"))
            Case "CONNECTIONUPDATE"

                If oConv Is Nothing Then

                    Dim nums As New List(Of String)
                    nums.Add(IIf(Len(sNum) = 0, "0", sNum))

                    Dim properties As New Dictionary(Of AutomationModalitySettings, Object)
                    properties.Add(AutomationModalitySettings.Subject, QT("Call"))

                    ' Begin and End are called back to back, so this blocks until the window
                    ' exists; xConn.Id is passed as the async state.
                    Dim win As ConversationWindow = automation.EndStartConversation(automation.BeginStartConversation(AutomationModalities.InstantMessage, nums, properties, Nothing, xConn.Id))
                    oConv = win.Conversation
                    If oConv Is Nothing Then Exit Sub

                    lyncConns.Add(xConn.Id, oConv)
                    AddHandler oConv.StateChanged, AddressOf Conversation_StateChanged

                    If Len(sNum) = 0 AndAlso oConv.Participants.Count >= 2 Then
                        oConv.RemoveParticipant(oConv.Participants(1))
                        Exit Sub
                    End If
                End If

                ' Skips adding when a participant URI already contains "tel:<number>;", ignoring
                ' case; the trailing semicolon stops "tel:123;" from matching "tel:1234;".
                For Each p As Participant In oConv.Participants
                    If InStr(p.Contact.Uri, "tel:" & sNum & ";", CompareMethod.Text) > 0 Then Exit Sub
                Next
                ' If no client is returned, the member access fails, the handler reports it and
                ' execution resumes.
                Dim client As LyncClient = GetLyncClient()
                Dim oContact As Microsoft.Lync.Model.Contact = client.ContactManager.GetContactByUri("tel:" & sNum)
                oConv.AddParticipant(oContact)

            Case "CONNECTIONREMOVE"
                If Not (oConv Is Nothing) Then
                    ' If ending moves the conversation to Terminated, the handler registered above
                    ' also raises Hangup for this key.
                    oConv.End()
                End If
        End Select
        Exit Sub

ErrHandler:
        DealError(Err.Description & "  @  basInterface.SetLyncCall")
        Resume Next
    End Sub

    ''' <summary>
    ''' The four values are joined with "#" and compared to the last call's key in a static, so only
    ''' changed presence is queued.
    ''' </summary>
    Public Sub SetLyncState(ByVal sState As String, ByVal sDnd As String, ByVal sNote As String, ByVal sLocation As String)
        On Error GoTo ErrHandler
        If Not UpdateLync Then Exit Sub

        Static sLastState As String = ""

        If (sLastState = sState & "#" & sDnd & "#" & sNote & "#" & sLocation) Then Exit Sub
        sLastState = sState & "#" & sDnd & "#" & sNote & "#" & sLocation
        ' SetLyncStateAsync reads this array by index 0 to 3 in the same order.
        ThreadPool.QueueUserWorkItem(AddressOf SetLyncStateAsync, New String() {sState, sDnd, sNote, sLocation})
        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.SetLyncState")
        Resume Next
    End Sub

    Public Sub SetLyncStateAsync(state As Object)
        On Error GoTo ErrHandler

        ' These statics persist across all calls and threads and are only read and written inside
        ' the mrLync lock. iPhoneStateTimestamp holds an availability code read from the contact.
        Static iPhoneStateTimestamp As Integer = 0
        Static bUserDND As Boolean = False
        Static sLyncActivity As String = ""

        Dim sState As String = state(0)
        Dim sDnd As String = state(1)
        Dim sNote As String = state(2)
        Dim sLocation As String = state(3)

        Dim oLyncClient As LyncClient = CType(GetLyncClient, LyncClient)
        If oLyncClient Is Nothing Then Exit Sub

        'Set Contact Values
        Dim colContactPublicInformation As New Dictionary(Of Microsoft.Lync.Model.PublishableContactInformationType, Object)

        Dim Avail As Integer = 0
        Dim Activ As String = ""

        SyncLock (mrLync)
            ' On hook: when the current activity is "on-the-phone" or "DoNotDisturb" and a code
            ' was remembered, the remembered availability and activity are restored, with
            ' "on-the-phone" turned into "Available". Otherwise Avail stays 0 and Activ stays
            ' empty.
            Select Case sState
                Case "ONHOOK"
                    ' These comparisons are case-sensitive, unlike the UCase comparisons in the
                    ' contact handler.
                    If oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity) = "on-the-phone" Then
                        If Not iPhoneStateTimestamp = 0 Then
                            Avail = iPhoneStateTimestamp
                            Activ = sLyncActivity
                        End If

                    ElseIf oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity) = "DoNotDisturb" Then
                        If Not iPhoneStateTimestamp = 0 Then
                            Avail = iPhoneStateTimestamp
                            Activ = sLyncActivity
                        End If
                    End If
                    If Activ = "on-the-phone" Then
                        Activ = "Available"
                    End If
                Case "OFFHOOK"
                    ' Off hook: the current presence is remembered only when not already on the
                    ' phone. Example: availability 5000 is remembered as 3500 with "Available", so
                    ' hanging up restores those instead; 15500 gets the same treatment while
                    ' bLyncInactive is set.
                    If oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity) <> "on-the-phone" Then
                        ' The availability value goes into an Integer and is compared with strings
                        ' below through implicit conversion.
                        iPhoneStateTimestamp = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Availability)
                        'in case of the user hangup the phone from the Lync main window, will set them back to Avaiable instead of DND if they have changed in past
                        sLyncActivity = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity)

                        If iPhoneStateTimestamp = "5000" Then
                            iPhoneStateTimestamp = "3500"
                            sLyncActivity = "Available"
                        Else
                            If bLyncInactive Then
                                If iPhoneStateTimestamp = "15500" Then
                                    iPhoneStateTimestamp = "3500"
                                    sLyncActivity = "Available"
                                End If
                            End If
                        End If
                    End If

                    ' Publishes DoNotDisturb when the remembered code is 9500, otherwise Busy,
                    ' with the activity "on-the-phone".
                    Avail = IIf(iPhoneStateTimestamp = 9500, ContactAvailability.DoNotDisturb, ContactAvailability.Busy)
                    Activ = "on-the-phone"

            End Select

            ' With DND on, 9500 is forced only while bUserDND is false, and bUserDND is then set
            ' unless the remembered code is 9500. A second DND call therefore keeps the Avail
            ' chosen above.
            If IsTrue(sDnd) Then
                'Phone is hooked set user to Do Not Disturb - Unless we disable this functionality
                If sState = "ONHOOK" Then
                    iPhoneStateTimestamp = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Availability)
                    sLyncActivity = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity)
                End If
                If Not bUserDND Then Avail = 9500
                If Not iPhoneStateTimestamp = 9500 Then bUserDND = True
            Else
                ' Turning DND off on hook after this code set it publishes 3500 and remembers the
                ' current presence again.
                If sState = "ONHOOK" And bUserDND Then
                    bUserDND = False
                    Avail = 3500
                    iPhoneStateTimestamp = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Availability)
                    sLyncActivity = oLyncClient.Self.Contact.GetContactInformation(ContactInformationType.Activity)
                End If
            End If

            ' While inactive, availability alone is published at once, in addition to the combined
            ' publish below.
            If bLyncInactive Then

                Dim sysArray As New Dictionary(Of PublishableContactInformationType, Object) From {
                        {Microsoft.Lync.Model.PublishableContactInformationType.Availability, Avail}
                    }

                oLyncClient.Self.BeginPublishContactInformation(sysArray, Nothing, Nothing)
                oLyncClient = oLyncClient

            End If

            ' Availability and activity are included only when set, so otherwise they are left as
            ' they are; the note is included whenever it is not Nothing, even when empty.
            If Avail > 0 Then colContactPublicInformation.Add(Microsoft.Lync.Model.PublishableContactInformationType.Availability, Avail)

            If Len(Activ) > 0 Then colContactPublicInformation.Add(Microsoft.Lync.Model.PublishableContactInformationType.Activity, Activ)

            If Not sNote Is Nothing Then colContactPublicInformation.Add(Microsoft.Lync.Model.PublishableContactInformationType.PersonalNote, sNote)
        End SyncLock

        'Publish Our Status 
        If oLyncClient.State = ClientState.SignedIn Then
            On Error Resume Next
            oLyncClient.Self.BeginPublishContactInformation(colContactPublicInformation, Nothing, Nothing)
        End If

        oLyncClient = Nothing

        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.SetLyncStateAsync")
        Resume Next
    End Sub


    ''' <summary>
    ''' Thread-pool entry taking a contact URI. It shows a loading entry at the cursor through
    ''' gfrmDial's BeginInvoke, then reads the contact's phone endpoints.
    ''' </summary>
    Public Sub LyncDial_Async(state As Object)
        On Error GoTo ErrHandler
        Dim sNum As String = CType(state, String)
        If Len(sNum) = 0 Then Exit Sub

        Dim sInfo As String = QT("Loading") & "..."
        gfrmDial.BeginInvoke(New modDialing.Delegate_DialFromArray(AddressOf modDialing.DialFromArray), Cursor.Position.X, Cursor.Position.Y, sInfo.Split(";"))

        Dim oLyncClient As LyncClient = CType(GetLyncClient, LyncClient)
        If oLyncClient Is Nothing Then Exit Sub
        Dim cm As ContactManager = oLyncClient.ContactManager
        Dim lyncContact As Microsoft.Lync.Model.Contact = cm.GetContactByUri(sNum)

        Dim objGroup As Group = Nothing

        ' When the contact has no custom groups, it is added to the first group that is not a
        ' custom group, and the routine waits 2.5 s before reading endpoints; the contact is
        ' removed from that group afterwards.
        If lyncContact.CustomGroups Is Nothing Then
            For Each grp As Group In cm.Groups
                If Not grp.Type = GroupType.CustomGroup Then
                    objGroup = grp
                    Exit For
                End If
            Next
            If Not (objGroup Is Nothing) Then
                objGroup.EndAddContact(objGroup.BeginAddContact(lyncContact, Nothing, Nothing))
            End If
            Thread.Sleep(2500)
        End If

        Dim endpoints As List(Of Object) = CType(lyncContact.GetContactInformation(ContactInformationType.AdditionalEndpoints), List(Of Object))
        If Not (objGroup Is Nothing) Then
            objGroup.BeginRemoveContact(lyncContact, Nothing, Nothing)
        End If

        sInfo = ""
        ' Keeps tel: URIs whose Type is below ContactEndpointType.Lync; Choose labels Type + 1 as
        ' Work, Mobile, Home or Phone in enum order. Example: "tel:+123;ext=1" finds ';' at
        ' position 9, so Mid takes 4 characters from position 5, giving "+123". sInfo starts with
        ' ";", so the split array begins with an empty element.
        For Each ep As ContactEndpoint In endpoints.ToArray
            If UCase(Left(ep.Uri, 4)) = "TEL:" Then
                If ep.Type < ContactEndpointType.Lync Then
                    sInfo = sInfo & ";" & QT(Choose(ep.Type + 1, "Work", "Mobile", "Home", "Phone")) & ": " & Mid(ep.Uri, 5, InStr(ep.Uri & ";", ";") - 5)
                End If
            End If
        Next


        gfrmDial.BeginInvoke(New modDialing.Delegate_DialFromArray(AddressOf modDialing.DialFromArray), Cursor.Position.X, Cursor.Position.Y, sInfo.Split(";"))
        ' The list is left for 10 s, then DialFromArray is called with -1, -1 and Nothing.
        Thread.Sleep(10000)
        gfrmDial.BeginInvoke(New modDialing.Delegate_DialFromArray(AddressOf modDialing.DialFromArray), -1, -1, Nothing)

        Exit Sub
ErrHandler:
        DealError(Err.Description & "  @  basInterface.LyncDial_Async")
        Resume Next
    End Sub

End Module
