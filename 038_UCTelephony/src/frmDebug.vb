' Rebuilds two diagnostic grids on each timer tick: every equipment host followed by its devices,
' then every connection. Closing the form calls Quit.
Imports UCClient

Public Class frmDebug

    Private Sub Timer_Tick(sender As Object, e As EventArgs) Handles Timer.Tick
        ' An error jumps to L0, which reports through DealError, then Resume Next continues after
        ' the failing statement, so one bad row doesn't stop the refresh.
        On Error GoTo L0

        GoTo L1
L0:     DealError(Err.Description & "  @  Timer_Tick")
        Resume Next
L1:

        ' Both grids are cleared and fully rebuilt on every tick.
        grdDevices.Rows.Clear()
        SyncLock Equipments
            For Each Equipment As EquipmentHost In Equipments.Values
                grdDevices.Rows.Add(New String() {"Equipment", Equipment.Config.Id, Equipment.Config.Value("ClassType"), Equipment.Config.Value("PbxType"), Equipment.Config.Value("Name"), Equipment.Config.Value("State"), "", "", "", Equipment.Config.DebugOutput})
                ' The clone's SubPackets supply the device rows; if the clone is Nothing, no
                ' device rows are added for that equipment.
                Dim plist As dbPacket = Equipment.Devices.Packet.Clone
                If plist IsNot Nothing Then
                    For Each p As dbPacket In plist.SubPackets
                        ' A blank first cell places each device under its equipment row; DND and
                        ' message states share one cell as "dnd/message".
                        grdDevices.Rows.Add(New String() {"", p.Id, p.Value("ClassType"), p.Value("ShortName"), p.Value("UserId"), p.Value("Name"), p.Value("State"), p.Value("ForwardState"), p.Value("DndState") & "/" & p.Value("MessageState"), p.Value("AgentState"), p.DebugOutput})
                    Next
                End If
            Next
        End SyncLock

        grdConns.Rows.Clear()
        ' Connections are enumerated under Connections_Lock, not under the dictionary itself.
        SyncLock Connections_Lock
            For Each Connection As Connection In Connections.Values
                ' Nothing entries are skipped.
                If Connection IsNot Nothing Then
                    grdConns.Rows.Add(New String() {Connection.Id, Connection.Value("Connection") & " " & Connection.Value("DynamicId"), Connection.Value("Call"), Connection.Value("Device") & ": " & Connection.Value("DeviceId"), Connection.Value("CallerTel") & "/" & Connection.Value("CallerName"), Connection.Value("CalledTel") & "/" & Connection.Value("CalledName"), Connection.Value("State"), Connection.Value("Trunk"), Connection.DebugOutput})
                End If
            Next
        End SyncLock

    End Sub

    Private Sub frmDebug_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo L0

        GoTo L1
L0:     DealError(Err.Description & "  @  quit")
        Resume Next
L1:

        Quit()

    End Sub


End Class
