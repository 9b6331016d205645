' Converts one PBX call-state packet into a single comma-separated event line, or "" when there is
' nothing to report. The packet supplies the contact phone, the caller and called parties, the
' direction and the call id. Each party is marked internal "I" or external "E" from its ClassType.
' The line format is then chosen by the packet's Event and, when the Event is not REMOVE, by its
' State. A static copy of the last line returned means that an identical line produced twice in a
' row comes back as "" the second time.
#If MSSQL Then
Imports System.Data.SqlClient
#End If
Imports UCBLL.SEGURIDAD.INFORMATION
Imports UCBLL.CDR
Imports UCBLL.CDR.Reportes.Biblioteca
Imports UCBLL.CDR.Reportes
Imports System.Globalization.CultureInfo
Imports UCOL
Imports UCBase.WebServicesBaseModule
Imports UCBLL
Imports UCBase.DBUCBModule
Imports UCBase.ReportBaseModule
Imports UCBase.ContactManagementBaseModule
Imports UCBase.AgendaBaseModule
Imports UCBase.PbxConnector_BaseModule
Imports UCBase.ApplicationAndSystemBaseModule
Imports UCBLL.PORTABILIDAD.Information
Imports UCBLL.REPORTES.Information

Partial Module TextCommands


    Public Function _GetOAIConnEvent_safe(ByVal Packet As dbPacket) As Object
        ' Any runtime error is passed to DealErrorSvr and execution resumes at the next statement,
        ' so a failed step leaves a field empty or leaves the result at "" instead of raising an
        ' error to the caller.
        On Error GoTo GetOAIConnEventErr
        GoTo GetOAIConnEventIni

GetOAIConnEventErr:
        UCServer.modUCServer.DealErrorSvr(Err.Description & "  @  TextCommands.GetOAIConnEvent")
        Resume Next

GetOAIConnEventIni:
        ' Static, so one value is kept across every call in the process; it holds the last line
        ' actually returned and starts as "".
        Static EventosPrevios As String = ""

        Dim Direccion As String
        Dim Trunking As String
        Dim TelefonoLlamante As String
        Dim NombreLlamante As String
        Dim TipoLlamante As String
        Dim TelefonoDestino As String
        Dim NombreDestino As String
        Dim TipoDestino As String
        Dim IdLlamada As String

        Dim Entity As dbEntity

        Trunking = CStr(Packet.Value("Values\Contact\Tel"))
        TelefonoLlamante = CStr(Packet.Value("Values\Call\CallerContact\Tel"))
        ' Pipes inside the display name become "!" and the name is wrapped in pipes, so
        ' "Ana|Sales" becomes "|Ana!Sales|" and its own pipes cannot clash with the wrapping ones.
        NombreLlamante = "|" + Replace(CStr(Packet.Value("Values\Call\CallerContact\DisplayName")), "|", "!") + "|"
        TipoLlamante = "I"
        ' SE BASA EN QUE EL EXTERIOR NO SE PUEDE LLAMAR A SI MISMO
        TelefonoDestino = CStr(Packet.Value("Values\Call\CalledContact\Tel"))
        NombreDestino = "|" + Replace(CStr(Packet.Value("Values\Call\CalledContact\DisplayName")), "|", "!") + "|"
        TipoDestino = "I"
        Direccion = CStr(Packet.Value("Values\Direction"))
        IdLlamada = CStr(Packet.Value("Id"))

        ' Default result; CONFERENCED, NETWORK and any unlisted state leave it at "".
        _GetOAIConnEvent_safe = ""

        ' Only ClassType "CK" or "CE" makes the caller external; any other value, including an
        ' empty one, keeps "I".
        Select Case Packet.Value("Values\Call\CallerContact\ClassType")
            Case "CK", "CE"
                TipoLlamante = "E"
        End Select

        Select Case Packet.Value("Values\Call\CalledContact\ClassType")
            Case "CK", "CE"
                TipoDestino = "E"
        End Select

        'Conversion de mensajes del tipo de LlamadaState a Eventos ReadEvents
        Select Case UCase(Packet.Value("Event"))
            Case "REMOVE"
                ' For REMOVE the contact phone comes from the entity stored under this call id,
                ' not from the packet, and is repeated in three fields of the XC line.
                Entity = gDefConnection.GetEntity(IdLlamada)
                Trunking = CStr(Entity("Contact\Tel"))

                _GetOAIConnEvent_safe = "XC,," & Trunking & "," & IdLlamada & "," & Trunking & "," & Trunking & ",N,36"

            Case Else
                Select Case UCase(Packet.Value("Values\State"))
                    Case "CONFERENCED"

                    Case "CONNECTED"

                        ' Direction "I" selects the incoming layout. There, an external caller
                        ' adds the call trunk, caller and called numbers, while an internal caller
                        ' adds its number followed by two empty fields.
                        If Direccion = "I" Then
                            'Llamada entrante
                            _GetOAIConnEvent_safe = "ES,," & Trunking & "," & IdLlamada & "," & Trunking & ",," & TipoDestino & "," & IIf(TipoLlamante = "E", Packet.Value("Values\Call\Trunk") & "," & TelefonoLlamante & "," & TelefonoDestino, TelefonoLlamante & ",,") & IIf(TipoDestino = "E", TelefonoDestino, "") & "," & TipoLlamante & "," & Trunking & ",,C,35"
                        Else
                            'Llamada saliente
                            _GetOAIConnEvent_safe = "ES,," & Trunking & "," & IdLlamada & "," & Packet.Value("Values\Call\Trunk", TelefonoDestino) & "," & IIf(TipoDestino = "E", TelefonoDestino, "") & "," & TipoDestino & "," & Trunking & "," & IIf(TipoLlamante = "E", TelefonoLlamante, "") & "," & Packet.Value("Values\Trunk") & "," & TipoLlamante & "," & TelefonoDestino & ",,C,35"
                        End If

                    Case "DIALTONE"

                        _GetOAIConnEvent_safe = "SI,," & Trunking & "," & IdLlamada & "," & Trunking & ",I,22,"

                    Case "DIALING"

                        _GetOAIConnEvent_safe = "OR,," & Trunking & "," & IdLlamada & "," & TelefonoLlamante & ",,I," & TelefonoDestino & ",,C,22"

                    Case "HELD"

                        _GetOAIConnEvent_safe = "HE,," & Trunking & "," & IdLlamada & "," & Trunking & ",H,22"

                    Case "NETWORK"

                    Case "RINGBACK"

                        _GetOAIConnEvent_safe = "DE,," & Trunking & "," & IdLlamada & "," & Packet.Value("Values\Call\Trunk", TelefonoDestino) & "," & IIf(TipoDestino = "E", TelefonoDestino, "") & "," & TipoDestino & "," & IIf(TipoLlamante = "E", "," & NombreLlamante & "," & TelefonoLlamante, TelefonoLlamante & ",,") & ",," & Packet.Value("Values\Trunk") & "," & TipoLlamante & "," & TelefonoDestino & ",,,C,22,"

                    Case "RINGING"

                        If Direccion = "I" Then
                            ' An incoming ringing line ends in "C" when the device type is "DT"
                            ' and in "A" otherwise; the outgoing branch always ends in "A".
                            _GetOAIConnEvent_safe = "DE,," & Trunking & "," & IdLlamada & "," & Trunking & ",,I," & Packet.Value("Values\Call\Trunk", TelefonoLlamante) & "," & NombreLlamante & "," & IIf(TipoLlamante = "E", TelefonoLlamante, "") & ",," & IIf(TipoLlamante = "E", TelefonoDestino, "") & "," & TipoLlamante & "," & Trunking & ",,," & IIf(Packet.Value("Values\_DeviceType") = "DT", "C", "A") & ",22,"
                        Else
                            _GetOAIConnEvent_safe = "DE,," & Trunking & "," & IdLlamada & "," & Packet.Value("Values\Call\Trunk") & "," & TelefonoDestino & "," & TipoDestino & "," & TelefonoLlamante & "," & NombreLlamante & "," & IIf(TipoLlamante = "E", TelefonoLlamante, "") & ",," & Packet.Value("Values\Trunk") & "," & TipoLlamante & "," & TelefonoDestino & ",,,A,22,"
                        End If

                End Select

        End Select

        ' Two identical CONNECTED packets in a row give the same ES line, so the second call
        ' returns "". EventosPrevios is left unchanged in that case, so any further repeats are
        ' suppressed as well.
        If _GetOAIConnEvent_safe = EventosPrevios Then Return ""
        EventosPrevios = CStr(_GetOAIConnEvent_safe)
        Return _GetOAIConnEvent_safe
    End Function

End Module
