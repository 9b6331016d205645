' Receives every event the library delivers and routes it by the high byte of its event type.
' Call-processing messages of class EVENTCLASSCP, and supervisory messages, go to
' AgentEventHandler; other call-processing messages go to CpEventHandler. Network messages go to
' CpEventHandler for QUERYCALLRESP and to ResponseHandler otherwise. Event-manager messages go to
' SessionEventHandler, and supervisory device messages go to DeviceEventHandler. A service stop
' disconnects; other families are ignored.
Imports UCClient
Imports Microsoft.VisualBasic

Partial Public Class Equipment

    Private Sub EventMsgHandler(ByRef EventMsg As CteApi.tVbEventMessage, ByVal appId As UInteger, ByVal data As UInteger)
        On Error GoTo L0 : GoTo L1
L0:     DealError(Err.Description & " @ EventMsgHandler") : Resume Next
L1:
        Dim i As Short, EventText As String

        ' From debug level 3 upward, the library's own text for each event is logged.
        If m_Debug > 2 Then
            EventText = Space(1002)
            i = CteApi.mlGetEventText(EventMsg, EventText, 1000)
            DiagnosticsOutput(EventText)
        End If


        ' Masking with &HFF00 keeps only the family, so a type &H0312 is routed as &H0300.
        Select Case (EventMsg.eventType And &HFF00S)
            Case CteApi.tEventTypes.CPSPHEVENTS
                If EventMsg.eventClass = CteApi.tEventClasses.EVENTCLASSCP Then
                    AgentEventHandler(EventMsg)
                Else
                    CpEventHandler(EventMsg)
                End If
            Case CteApi.tEventTypes.SUPERVPHEVENTS : AgentEventHandler(EventMsg)
            Case CteApi.tEventTypes.NETWORKEVENTS
                If EventMsg.eventType = CteApi.tEventTypes.QUERYCALLRESP Then
                    CpEventHandler(EventMsg)
                Else
                    ResponseHandler(EventMsg)
                End If
            Case CteApi.tEventTypes.EVENTMGREVENTS : SessionEventHandler(EventMsg)

            ' Service Management Events
            Case CteApi.tEventTypes.SVCMGREVENTS
                Select Case EventMsg.eventType
                    Case CteApi.tEventTypes.SERVICERESET
                        PostEquipmentInformation("Device attached")
                    Case CteApi.tEventTypes.SERVICEOFFLINE
                    Case CteApi.tEventTypes.SERVICEONLINE
                    Case CteApi.tEventTypes.SERVICESTOP
                        PostEquipmentInformation("Shutting down")
                        PostEquipmentState("DISCONNECTED")
                        ' Commands return NOSESSION until Connect runs again.
                        gAppId = 0

                    Case CteApi.tEventTypes.MEDIARECEIVERPORTIDENT
                    Case CteApi.tEventTypes.MEDIARECEIVERPORTSTARTED
                    Case CteApi.tEventTypes.MEDIARECEIVERPORTSTOPPED
                End Select

            Case CteApi.tEventTypes.VVEVENTS
            Case CteApi.tEventTypes.PBEVENTS
            Case CteApi.tEventTypes.ACUEVENTS
            Case CteApi.tEventTypes.CRMEVENTS

            ' Supervisory Device Events
            Case CteApi.tEventTypes.SUPERVDEVICEEVENTS
                DeviceEventHandler(EventMsg)

            ' Application Events
            Case CteApi.tEventTypes.APPLICATIONEVENTS
            Case Else
        End Select
    End Sub

End Class
