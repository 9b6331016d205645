Imports System.Web


''' <summary>
''' Keeps live statistic values that client sessions can read or subscribe to. defStatistic handles
''' GETVALUE, MONITORVALUE and UNMONITORVALUE for a statistic entity found in gDefStatistic's cache.
''' A MONITORVALUE with no existing monitor creates a StatisticMonitor and stores it in the shared
''' StatisticMonitors dictionary under the statistic id. For COUNT, a StatisticMonitor takes its
''' starting value from a scan of the cached entities of its type through its filter. ProcessCount
''' then keeps a comma-terminated id list current, and SendNewValue pushes an UPDATEVALUE event to
''' every subscribed session whenever the count changes.
''' </summary>
Module Statistics
    ''' <summary>
    ''' Keyed by statistic entity id; CreateMonitor and RemoveMonitor change it only inside a
    ''' SyncLock on the dictionary itself.
    ''' </summary>
    Public StatisticMonitors As New Dictionary(Of String, StatisticMonitor)

    Public Class defStatistic
        Inherits defBase

        Public Overrides Function ProcessOther(ByRef Msg As QueueMessage) As Response
            On Error GoTo Err_
            ' Local variable(s).
            Dim sResponse As Response

            Dim entThis As dbEntity
            Dim xResult As dbPacket
            Dim sId As String
            Dim sFields As String

            Dim mon As StatisticMonitor = Nothing

            xResult = New dbPacket

            ' Every command needs Id; an empty one returns MISSINGPARAMETER before the cache is
            ' consulted.
            sId = Msg.Packet.Value("Id")
            If Len(sId) = 0 Then Return New Response("FAILURE", "MISSINGPARAMETER")

            entThis = gDefStatistic.Cache.GetItem(sId)
            If entThis Is Nothing Then
                Return New Response("FAILURE", "NOENTITY")
            End If

            Select Case UCase(Msg("Command"))

                Case "GETVALUE"
                    ' GETVALUE never creates a monitor, so it answers NOTREADY until some session
                    ' has sent MONITORVALUE.
                    If Not Statistics.StatisticMonitors.TryGetValue(sId, mon) Then Return New Response("FAILURE", "NOTREADY")
                    xResult.Value("Value") = mon.Value

                Case "MONITORVALUE"
                    ' The caller's MonitorId is echoed back in each later update; if absent, the
                    ' statistic id is used.
                    sFields = Msg.Packet.Value("MonitorId", sId)
                    ' The first subscriber builds and initializes the monitor, so the value
                    ' returned below is already computed.
                    If Not Statistics.StatisticMonitors.TryGetValue(sId, mon) Then mon = Me.CreateMonitor(entThis)
                    xResult.Value("Value") = mon.Value
                    ' The key is "Mon" plus the session id; SendNewValue recovers the id with Mid
                    ' from position 4. A repeat from the same session overwrites its entry.
                    mon.SessionMonitors.Value("Mon" & Msg.SessionId) = sFields

                Case "UNMONITORVALUE"
                    If Not Statistics.StatisticMonitors.TryGetValue(sId, mon) Then Return New Response("FAILURE", "NOTREADY")
                    ' The session's entry is set to an empty string; the monitor is dropped only
                    ' if SessionMonitors.Count then reads zero.
                    mon.SessionMonitors.Value("Mon" & Msg.SessionId) = ""
                    If mon.SessionMonitors.Count = 0 Then Me.RemoveMonitor(entThis)
                    ' Returns directly, so no value packet comes back, unlike GETVALUE and
                    ' MONITORVALUE, which fall through to wrap xResult.
                    Return New Response("SUCCESS")

                Case "GETHISTORY"

                Case Else
                    Return New Response("FAILURE", "COMMANDNOTSUPPORTED")
            End Select

            sResponse = New Response("SUCCESS", xResult)

            Return sResponse

Err_:
            ' Errors are logged with the method name, and Resume Next continues at the statement
            ' after the failing one.
            DealErrorSvr(Err.Description & "  @  defStatistic.ProcessOther")
            Resume Next
        End Function

        ''' <summary>
        ''' Copies Name, Entity, Calculation, Filter and Fields from the statistic entity and
        ''' computes the starting value before registering the monitor.
        ''' </summary>
        Private Function CreateMonitor(entStat As dbEntity)
            On Error GoTo Err_
            Dim mon As New StatisticMonitor
            Dim QMsg As New QueueMessage

            mon.Name = entStat("Name")
            mon.EntityType = UCase(entStat("Entity"))
            mon.Calculation = UCase(entStat("Calculation"))
            mon.StatisticId = entStat.Id
            mon.Filter = CType(entStat, dbPacket)("Filter", False)
            ' With no Filter subpacket, a Filter packet holding All=1 is used, so TestFilter
            ' always has a packet.
            If mon.Filter Is Nothing Then mon.Filter = New dbPacket("Filter", "All=1")
            mon.Fields = UCase(Database.BuildSqlFields(CType(entStat, dbPacket)("Fields", False), "", "", False))

            ' The value is computed before the monitor is added, so lookups never see an
            ' uninitialized monitor.
            mon.Initialize(entStat)

            SyncLock Statistics.StatisticMonitors
                Statistics.StatisticMonitors.Add(mon.StatisticId, mon)
            End SyncLock

            Return mon

Err_:
            DealErrorSvr(Err.Description & "  @  defStatistic.CreateMonitor")
            Resume Next
        End Function

        ''' <summary>
        ''' Removes by entity id; a missing key leaves the dictionary unchanged.
        ''' </summary>
        Private Sub RemoveMonitor(entStat As dbEntity)
            On Error GoTo Err_

            SyncLock Statistics.StatisticMonitors
                Statistics.StatisticMonitors.Remove(entStat.Id)
            End SyncLock

            Exit Sub

Err_:
            DealErrorSvr(Err.Description & "  @  defStatistic.RemoveMonitor")
            Resume Next
        End Sub

    End Class

    Friend Class StatisticMonitor
        Public StatisticId As String = ""
        Public Name As String = ""
        Public Value As Object = Nothing
        Public Filter As dbPacket = Nothing
        Public Fields As String = ""
        Public History As New dbPacket("History")
        Public EntityType As String = ""
        Public Calculation As String = ""
        Public SessionMonitors As New dbPacket("Monitors")
        ''' <summary>
        ''' Ids of counted entities, each followed by a comma (e.g. "12,57,"), so the count equals
        ''' the number of commas.
        ''' </summary>
        Private m_Ids As String = ""
        Private m_CountIds As String = ""

        ''' <summary>The starting value: for COUNT, the live entities of the type that match the filter.</summary>
        Public Sub Initialize(entStat As dbEntity)
            On Error GoTo Err_

            ' For any calculation other than COUNT no ids are collected and Value stays 0.
            m_Ids = ""
            Me.Value = 0
            Dim oDef As defBase = GetEntityDef(Me.EntityType)
            ' Entity types without a cache keep Value at 0.
            If oDef.Cache Is Nothing Then Exit Sub
            SyncLock oDef.Cache.m_Dictionary
                For Each oEnt As dbEntity In oDef.Cache.m_Dictionary.Values
                    If Me.Calculation = "COUNT" AndAlso oEnt.TestFilter(Me.Filter) Then m_Ids = m_Ids & oEnt.Id & ","
                Next
            End SyncLock
            Me.Value = Occur(m_Ids, ",")

            Exit Sub

Err_:
            DealErrorSvr(Err.Description & "  @  StatisticMonitor.Initialize")
            Resume Next
        End Sub

        Public Sub ProcessEvent(sCommand As String, Entity As dbEntity, sFields As String)
            On Error GoTo Err_

            ' Only COUNT reacts to events; other calculations ignore them.
            Select Case Me.Calculation
                Case "COUNT"
                    Me.ProcessCount(sCommand, Entity, sFields)
            End Select

            Exit Sub

Err_:
            DealErrorSvr(Err.Description & "  @  StatisticMonitor.ProcessEvent")
            Resume Next
        End Sub

        ''' <summary>
        ''' REMOVE deletes the entity's id; every other command adds it if absent.
        ''' </summary>
        Public Sub ProcessCount(sCommand As String, Entity As dbEntity, sFields As String)
            On Error GoTo Err_

            Dim sId As String = Entity.Id
            Dim lCount As Integer

            If sCommand = "REMOVE" Then
                ' The leading comma lets the first id match ",id,", and Mid(...,2) strips it:
                ' "5,7," removing 5 gives ",5,7," → ",7," → "7,".
                m_Ids = Mid(Replace("," & m_Ids, "," & sId & ",", ","), 2)
            Else
                ' The same leading comma forces a whole-id match, so 5 is not found inside "15,";
                ' the comparison ignores case.
                If InStr("," & m_Ids, "," & sId & ",", CompareMethod.Text) = 0 Then
                    m_Ids = m_Ids & sId & ","
                End If
            End If

            lCount = Occur(m_Ids, ",")
            ' Unchanged counts send nothing, so a repeated add of the same id is silent.
            If lCount <> Me.Value Then SendNewValue(lCount)

            Exit Sub

Err_:
            DealErrorSvr(Err.Description & "  @  StatisticMonitor.ProcessCount")
            Resume Next
        End Sub

        Sub SendNewValue(v As Object)
            On Error GoTo Err_
            ' Local variable(s).
            Dim xResult As dbPacket
            Dim sSessionId As String = ""
            Dim Sess As ServerTcpSession
            Dim xMonitor As dbPacket

            Me.Value = v

            xResult = New dbPacket("Packet")
            xResult.Attribute("type") = "Event"
            xResult.Value("Value") = Me.Value
            xResult.Value("ValueName") = Me.Name
            xResult.Value("Event") = "UPDATEVALUE"
            xResult.Value("Entity") = "STATISTIC"
            xResult.Value("Id") = Me.StatisticId

            ' One subpacket per subscribed session, named "Mon" plus its session id.
            For Each xMonitor In Me.SessionMonitors.SubPackets
                sSessionId = Mid(xMonitor.Name, 4)
                Sess = Nothing
                Sess = gDefSession.GetEntity(sSessionId).HostSession
                If Not Sess Is Nothing Then
                    ' Each session gets the MonitorId it stored at subscription, written into the
                    ' shared packet before its send.
                    xResult.Value("MonitorId") = xMonitor.ToString
                    Sess.Send(xResult.OuterXml)
                End If
            Next

            Exit Sub

Err_:
            DealErrorSvr(Err.Description & "  @  StatisticMonitor.SendNewValue")
            Resume Next
        End Sub
    End Class
End Module
