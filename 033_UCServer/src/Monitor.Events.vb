''' <summary>
''' The other half of Monitor: the Fields packet it was asked with, and the event it sends. Monitor ids that begin
''' with $# belong to the text protocols, which send the event in their own form.
''' </summary>
Partial Friend Class Monitor
    Public FieldPacket As dbPacket = Nothing
    ''' <summary>Made by Session Debug: it also gets the requests and responses of the sessions it takes.</summary>
    Public Debug As Boolean = False

    ''' <summary>
    ''' A request or response of a session marked Debug goes to each Debug monitor that takes the session: Event DEBUG,
    ''' Direction Request or Response, and the packet's own elements under Values\Debug.
    ''' </summary>
    Public Shared Sub SendDebug(ByVal Session As dbEntity, ByVal sDirection As String, ByVal Packet As dbPacket)
        Dim oPacket As New dbPacket("Packet")
        oPacket.Value("Event") = "DEBUG"
        oPacket.Value("Direction") = sDirection
        oPacket.SubPacket("Values\Debug") = Packet
        Dim lTo As New List(Of Monitor)
        SyncLock Monitors
            lTo.AddRange(Monitors.Where(Function(m) m.Debug AndAlso Session.TestFilter(m.Filter)))
        End SyncLock
        For Each oMon As Monitor In lTo
            If oMon.HostSession Is Nothing OrElse Not oMon.HostSession.Valid Then Continue For
            oPacket.Value("MonitorId") = oMon.Id
            oMon.HostSession.Send(oPacket.OuterXml)
        Next
    End Sub

    ''' <summary>The values an event carries: the changed fields with ChangesOnly, else the monitor's Fields (all when none), and the related entities the Fields name.</summary>
    Friend Function EventValues(ByVal Entity As dbEntity, ByVal sChanges As String) As dbPacket
        Dim oValues As dbPacket
        Dim sList As String = IIf(ChangesOnly AndAlso sChanges <> "*", sChanges, Fields)
        If Len(sList) = 0 Then
            oValues = Entity.Clone()
        Else
            oValues = New dbPacket(Entity.Name)
            oValues.Value("Id") = Entity.Id
            For Each sField As String In Split(sList, ",")
                If Len(sField) > 0 AndAlso UCase(sField) <> "ID" Then oValues.Value(sField) = Entity(sField, "")
            Next
        End If
        oValues.Value("State") = Entity.State
        defBase.AddRelated(oValues, FieldPacket)
        oValues.Rename("Values")
        Return oValues
    End Function

    Public Sub SendUpdate(ByVal sEvent As String, ByVal Entity As dbEntity, ByVal sFields As String, ByVal sChanges As String)
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  Monitor.SendUpdate")
        Resume Next
Body:
        If HostSession Is Nothing OrElse Not HostSession.Valid Then Exit Sub

        Dim oPacket As New dbPacket("Packet")
        oPacket.Attribute("Type") = "Event"
        oPacket.Value("Event") = sEvent
        oPacket.Value("Entity") = EntityType
        oPacket.Value("MonitorId") = Id
        oPacket.Value("Id") = Entity.Id
        oPacket.Value("Changes") = sChanges
        oPacket.Append(EventValues(Entity, IIf(sEvent = "UPDATE", sFields, "*")))

        If Left(Id, 5) = "$#OAI" Then
            SendOAIEvent(HostSession, oPacket)
        ElseIf Left(Id, 5) = "$#API" Then
            SendAPIEvent(HostSession, oPacket, sChanges)
        ElseIf Left(Id, 6) = "$#SMDR" Then
            SendSMDREvent(HostSession, oPacket)
        Else
            HostSession.Send(oPacket.OuterXml)
        End If
    End Sub
End Class
