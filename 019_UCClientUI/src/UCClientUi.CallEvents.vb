Imports UCClient

Partial Public Module UCClientUi
    ''' <summary>
    ''' The calls seen so far, by connection Id, with whether each rang here or was connected:
    ''' a removed call that was connected is Completed, one that only rang is Missed.
    ''' </summary>
    Private m_EventCalls As New Dictionary(Of String, dbPacket)(StringComparer.OrdinalIgnoreCase)

    ''' <summary>
    ''' The device's call events run the applications of the User\Events rules (Ringing,
    ''' Connected, Completed, Missed; Direction I or O and External 0 or 1 when set) and mirror
    ''' the call into Lync.
    ''' </summary>
    Private Sub gDevice_DeviceEvent(ByVal Packet As dbPacket) Handles gDevice.DeviceEvent
        On Error GoTo HandleError

        Dim sEvent As String = ""
        Dim xConn As dbPacket = Nothing
        Select Case UCase(Packet.Value("Event"))
            Case "CONNECTIONUPDATE"
                SetLyncCall(Packet)
                If m_EventCalls.ContainsKey(Packet.Id) Then xConn = m_EventCalls(Packet.Id)
                Select Case UCase(Packet.Value("State"))
                    Case "RINGING"
                        If xConn Is Nothing OrElse Not IsTrue(xConn.Value("Rang")) Then sEvent = "Ringing"
                    Case "CONNECTED"
                        If xConn Is Nothing OrElse Not IsTrue(xConn.Value("WasConnected")) Then sEvent = "Connected"
                End Select
                Dim bRang As Boolean = sEvent = "Ringing" OrElse (xConn IsNot Nothing AndAlso IsTrue(xConn.Value("Rang")))
                Dim bConnected As Boolean = sEvent = "Connected" OrElse (xConn IsNot Nothing AndAlso IsTrue(xConn.Value("WasConnected")))
                xConn = Packet.Clone()
                xConn.Value("Rang") = IIf(bRang, "1", "0")
                xConn.Value("WasConnected") = IIf(bConnected, "1", "0")
                m_EventCalls(Packet.Id) = xConn

            Case "CONNECTIONREMOVE"
                SetLyncCall(Packet)
                If Not m_EventCalls.ContainsKey(Packet.Id) Then Exit Sub
                xConn = m_EventCalls(Packet.Id)
                m_EventCalls.Remove(Packet.Id)
                If IsTrue(xConn.Value("WasConnected")) Then
                    sEvent = "Completed"
                ElseIf IsTrue(xConn.Value("Rang")) Then
                    sEvent = "Missed"
                End If
        End Select
        If Len(sEvent) = 0 Or xCombinedSettings Is Nothing Then Exit Sub

        Dim xRules As dbPacket = xCombinedSettings.SubPacket("User\Events\Applications", False)
        If xRules Is Nothing Then Exit Sub
        Dim sDirection As String = Left(xConn.Value("Call\Direction", xConn.Value("Direction", "")) & "", 1)
        Dim bExternal As Boolean = IsTrue(xConn.Value("Call\External", "0"))
        For Each xRule As dbPacket In xRules.SubPackets
            If Not String.Equals(xRule.Value("Id", ""), sEvent, StringComparison.OrdinalIgnoreCase) Then Continue For
            If Len(xRule.Value("Direction", "")) > 0 AndAlso UCase(xRule.Value("Direction", "")) <> UCase(sDirection) Then Continue For
            If Len(xRule.Value("External", "")) > 0 AndAlso IsTrue(xRule.Value("External", "")) <> bExternal Then Continue For
            DoAppAction(xRule.Value("Text", sEvent), xRule, xConn)
        Next
        Exit Sub

HandleError:
        DealError(Err.Description & "  @  UCClientUI.gDevice_DeviceEvent")
        Resume Next
    End Sub
End Module 'UCClientUi
