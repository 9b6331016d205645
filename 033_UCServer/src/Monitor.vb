' Tracks subscriptions that sessions hold on entity types and fans entity changes out to them.
' CheckMatch walks the shared Monitors list under its lock. For each monitor it decides which
' changed fields matter and whether the entity passes the monitor's filter. Matching updates are
' collected and sent only after the lock is released, and the same matching then runs against
' statistic monitors. RemoveInvalidSessions prunes monitors whose host session is missing or no
' longer valid, so they stop receiving updates.
Partial Friend Class Monitor
    Public Id As String
    Public EntityType As String
    Public HostSession As ServerTcpSession
    ''' <summary>
    ''' Tested against the entity, and against its prior state, to decide whether an update applies
    ''' to this monitor.
    ''' </summary>
    Public Filter As dbPacket
    ''' <summary>
    ''' Comma-separated field names whose changes interest the monitor, or "*" for every change.
    ''' </summary>
    Public Events As String
    Public Fields As String
    Public ChangesOnly As Boolean

    ''' <summary>
    ''' sChanges is a comma-separated list of changed field names, or "*". When oldEntity is given
    ''' it is the entity before the change, so an entity that has left a monitor's filter can still
    ''' be reported as removed.
    ''' </summary>
    Public Shared Sub CheckMatch(sCommand As String, sEntity As String, Entity As dbEntity, sChanges As String, Optional oldEntity As dbEntity = Nothing)
        ' Any runtime error is logged, and execution resumes at the statement after the one that
        ' failed.
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  CheckMatch")
        Resume Next
Body:
        If Entity Is Nothing Then Exit Sub

        ' Monitor.EntityType is compared case-sensitively, so it must be held in upper case to
        ' match.
        sEntity = UCase(sEntity)

        Dim aChanges() As String = sChanges.Split(",")
        Dim sDefaultFields As String = ""
        Dim lSendUpdate As New List(Of tSendUpdate)

        SyncLock Monitors
            For Each Monitor As Monitor In Monitors
                If Monitor.EntityType = sEntity Then
                    ' A wildcard on either side, or a removal, matches with every field.
                    If Monitor.Events = "*" Or sChanges = "*" Or sCommand = "REMOVE" Then
                        sDefaultFields = "*"
                    Else
                        sDefaultFields = ""
                        For Each sMatch In aChanges
                            ' Both lists are wrapped in commas so only whole names match, ignoring
                            ' case; a monitor whose Events include Settings accepts every change.
                            ' Example: Events "Name,State" and changes "State,Tel" give "State,".
                            If Len(sMatch) > 0 AndAlso (InStr("," & Monitor.Events & ",", "," & sMatch & ",", CompareMethod.Text) Or InStr("," & Monitor.Events & ",", ",Settings,", CompareMethod.Text)) Then
                                sDefaultFields = sDefaultFields & sMatch & ","
                            End If
                        Next
                    End If
                    If Len(sDefaultFields) > 0 Then
                        ' An entity that fails the filter now but passed it before has left the
                        ' monitor's result set, so a REMOVE with all fields is queued instead.
                        If Entity.TestFilter(Monitor.Filter) Then
                            Dim sFields As String = IIf(Len(Monitor.Fields) = 0, sDefaultFields, Monitor.Fields)
                            Dim tUpdate As New tSendUpdate
                            tUpdate._Monitor = Monitor
                            tUpdate._Event = sCommand
                            tUpdate._Entity = Entity
                            tUpdate._Fields = sFields
                            tUpdate._Changes = sChanges
                            lSendUpdate.Add(tUpdate)
                        ElseIf oldEntity IsNot Nothing AndAlso oldEntity.TestFilter(Monitor.Filter) Then
                            'Removal event from search
                            Dim tUpdate As New tSendUpdate
                            tUpdate._Monitor = Monitor
                            tUpdate._Event = "REMOVE"
                            tUpdate._Entity = Entity
                            tUpdate._Fields = "*"
                            lSendUpdate.Add(tUpdate)
                        End If
                    End If
                End If
            Next
        End SyncLock
        ' Sends run outside the lock, so slow sends do not hold up other users of Monitors.
        For Each tUpdate As tSendUpdate In lSendUpdate
            tUpdate._Monitor.SendUpdate(tUpdate._Event, tUpdate._Entity, tUpdate._Changes, tUpdate._Changes)
        Next

        ' Statistic monitors of the same entity type get the event directly, with the same filter
        ' and removal logic.
        SyncLock Statistics.StatisticMonitors
            For Each tStatisticMonitor As Statistics.StatisticMonitor In Statistics.StatisticMonitors.Values
                If tStatisticMonitor.EntityType = sEntity Then
                    If Entity.TestFilter(tStatisticMonitor.Filter) Then
                        Dim sFields As String = IIf(Len(tStatisticMonitor.Fields) = 0, sDefaultFields, tStatisticMonitor.Fields)
                        tStatisticMonitor.ProcessEvent(sCommand, Entity, sFields)
                    ElseIf oldEntity IsNot Nothing AndAlso oldEntity.TestFilter(tStatisticMonitor.Filter) Then
                        tStatisticMonitor.ProcessEvent("REMOVE", Entity, "*")
                    End If
                End If
            Next
        End SyncLock
    End Sub

    Public Shared Sub RemoveInvalidSessions()
        On Error GoTo ErrorHandler
        GoTo Body
ErrorHandler:
        DealErrorSvr(Err.Description & "  @  RemoveInvalidSessions")
        Resume Next
Body:

        Dim i As Integer = 0
        SyncLock Monitors
            ' The index advances only when nothing is removed, because a removal shifts the next
            ' monitor into the current slot.
            Do While i <= Monitors.Count - 1
                Dim tMonitor As Monitor = Monitors(i)
                If tMonitor.HostSession Is Nothing Then
                    Monitors.Remove(tMonitor)
                ElseIf tMonitor.HostSession.Valid = False Then
                    Monitors.Remove(tMonitor)
                Else
                    i += 1
                End If
            Loop
        End SyncLock
    End Sub
End Class
