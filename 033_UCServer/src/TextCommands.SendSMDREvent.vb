Imports System.Data.SqlClient
Imports System.Threading.Thread
Imports System.ServiceProcess
Imports UCServer.modUCServer
Imports UCServer.dbSQL

Partial Module TextCommands

    Public Sub SendSMDREvent(ByVal Session As TcpSession, ByVal Packet As dbPacket)
        On Error GoTo ErrHand
        Dim smdr As String = ""
        Dim sExtension As String, sOther As String
        ' Replies only to monitor ids with this prefix, one record for each connection that has ended (its history row
        ' is added): start, seconds, extension, direction, other party, trunk and call.
        If Left(Packet.Value("MonitorId", Nothing), 12) = "$#SMDRCONNS-" AndAlso UCase(Packet.Value("Event")) = "ADD" Then
            sExtension = QuickValue("DEVICE", Packet.Value("Values\DeviceId"), "ShortName")
            ' The other party: the connection's ContactTel, else its caller or called number that is not the extension's
            sOther = Packet.Value("Values\ContactTel", "")
            If Len(sOther) = 0 Then sOther = If(Packet.Value("Values\Caller\Tel", "") = sExtension, Packet.Value("Values\Called\Tel", ""), Packet.Value("Values\Caller\Tel", ""))
            If gSmdrDevice = 1 Then sExtension = QuickValue("DEVICE", Packet.Value("Values\DeviceId"), "Department") & "\" & sExtension
            If Len(sExtension) = 0 Then sExtension = "{[-]}"
            smdr = Packet.Value("Values\Start", "{[-]}") & "{[9]}" & Val(Packet.Value("Values\DurationTotal", "0")) & "{[9]}" & sExtension & "{[9]}" &
                Packet.Value("Values\Direction", "{[-]}") & "{[9]}" & IIf(Len(sOther) = 0, "{[-]}", sOther) & "{[9]}" &
                Packet.Value("Values\Trunk", "{[-]}") & "{[9]}" & Packet.Value("Values\CallHistoryId", "{[-]}")
            SendAPI(Session, smdr, "")
        End If
        Return
ErrHand:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendSMDREvent")
        Resume Next
    End Sub

    Public Function NextMonitorId() As String

        On Error GoTo ErrHand
        ' Static keeps Seed between calls; starting at 0, the first id is 8001, and 1000 wraps
        ' back to 8001.
        Static Seed As Integer
        Seed += 1
        If Seed > 999 Then
            Seed = 1
        End If
        ' Pads to three digits, so Seed 7 gives "8007".
        Return "8" & Right("000" & Seed, 3)
ErrHand:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendSMDREvent")
        Resume Next
    End Function
End Module
