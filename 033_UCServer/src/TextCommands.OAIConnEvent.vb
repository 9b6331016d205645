' Turns a monitored-connection event packet into one comma-separated text record whose leading
' code follows the event and call state: XC on removal, ES when connected, OR while dialling, HE
' when held and DE while ringing. It also stores a copy of the record in sLastCallOAI, with
' ##MONITOR## and ##EXT## placeholders in place of the monitor and extension values, and stores
' the call id in sLastCallId. The module-level sLastOAI holds the last record built, so a packet
' that produces the same record again yields an empty string.
Partial Module TextCommands

    ''' <summary>
    ''' Returns the record text or an empty string. The result is empty for CONFERENCED, NETWORK and
    ''' unlisted states, and when the record matches the previous one.
    ''' </summary>
    Function GetOAIConnEvent(ByVal Packet As dbPacket) As Object
        On Error GoTo goterrorGetOAIConnEvent

        Dim sDirectPhn, sCallerPhn, sCallerName, sDirectPhnType, sCalledPhn, sCalledName, sCalledPhnType, sDirection, sCallId As String
        Dim sLine As Object
        Dim oConn As dbEntity
        Dim sMonEntity As String

        sDirectPhn = Packet.Value("Values\Contact\Tel")
        ' Drops the first 11 characters of MonitorId; for example, a 15-character id leaves its
        ' last 4 characters as the monitor field.
        sMonEntity = Mid(Packet.Value("MonitorId"), 12)
        sCallerPhn = Packet.Value("Values\Call\CallerContact\Tel")
        ' Names are wrapped in pipes and any inner pipe becomes "!", so A|B becomes |A!B| and only
        ' the outer pipes remain.
        sCallerName = "|" & Replace(Packet.Value("Values\Call\CallerContact\DisplayName"), "|", "!") & "|"
        ' Both phone types start as "I" and switch to "E" only for ClassType CK, CE or CF; the
        ' direct phone's type follows the caller contact's class.
        sDirectPhnType = "I"
        sCalledPhn = Packet.Value("Values\Call\CalledContact\Tel")
        sCalledName = "|" & Replace(Packet.Value("Values\Call\CalledContact\DisplayName"), "|", "!") & "|"
        sCalledPhnType = "I"
        sDirection = Packet.Value("Values\Call\Direction")
        sCallId = Packet.Value("Values\CallId")
        ' sLastCallOAI is reset for every packet, so states that build no record leave it and
        ' sLine empty instead of carrying the previous call's text.
        sLine = ""
        ' sLastCallId takes the Call\Id field, while the records below use the separate
        ' Values\CallId field.
        sLastCallId = Packet.Value("Values\Call\Id")
        sLastCallOAI = ""

        Select Case Packet.Value("Values\Call\CallerContact\ClassType")
            Case "CK", "CE", "CF"
                sDirectPhnType = "E"
        End Select

        Select Case Packet.Value("Values\Call\CalledContact\ClassType")
            Case "CK", "CE", "CF"
                sCalledPhnType = "E"
        End Select

        Select Case UCase(Packet.Value("Event"))
            Case "REMOVE"
                ' On removal, the phone and call id come from the entity stored under this
                ' packet's Id rather than from the packet. The CallHistoryId value is passed as
                ' the second argument of the CallId lookup.
                oConn = gDefConnection.GetEntity(Packet.Id)
                sDirectPhn = oConn("Contact\Tel")
                sLine = "XC,," & sMonEntity & "," & oConn("CallId", oConn("CallHistoryId")) & "," & sDirectPhn & "," & sDirectPhn & ",N,36"
                sLastCallOAI = "XC,,##MONITOR##," & oConn("CallId", oConn("CallHistoryId")) & ",##EXT##,##EXT##,N,36"
            Case Else
                ' Every event other than REMOVE is sorted by its state, upper-cased so letter case
                ' in the packet does not matter.
                Select Case UCase(Packet.Value("Values\State"))
                    Case "CONFERENCED"
                        'Do nothing this is handled in calltransfer
                    Case "CONNECTED"
                        ' Direction "I" puts the monitored phone first; otherwise the called
                        ' number leads the record.
                        If sDirection = "I" Then
                            ' A type-E caller side fills three fields with trunk, caller and
                            ' called numbers; otherwise the caller number plus two empty fields
                            ' keep the same field count.
                            sLine = "ES,," & sMonEntity & "," & sCallId & "," & sDirectPhn & ",,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk") & "," & sCallerPhn & "," & sCalledPhn, sCallerPhn & ",,") & "," & sDirectPhnType & "," & sDirectPhn & ",,C,35"
                            sLastCallOAI = "ES,,##MONITOR##," & sCallId & ",##EXT##,,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk") & "," & sCallerPhn & "," & sCalledPhn, sCallerPhn & ",,") & "," & sDirectPhnType & ",##EXT##,,C,35"
                        Else
                            ' A type-E called party gives trunk then called number; otherwise the
                            ' called number then an empty field, so both layouts have two fields.
                            sLine = "ES,," & sMonEntity & "," & sCallId & "," & IIf(sCalledPhnType = "E", Packet.Value("Values\Call\Trunk") & "," & sCalledPhn, sCalledPhn & ",") & "," & sCalledPhnType & "," & sDirectPhn & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & "," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,C,35"
                            sLastCallOAI = "ES,,##MONITOR##," & sCallId & "," & IIf(sCalledPhnType = "E", Packet.Value("Values\Call\Trunk") & "," & sCalledPhn, sCalledPhn & ",") & "," & sCalledPhnType & ",##EXT##," & IIf(sDirectPhnType = "E", sCallerPhn, "") & "," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,C,35"
                        End If

                    ' DIALTONE and DIALING build the same OR record from the caller and called
                    ' numbers.
                    Case "DIALTONE"
                        sLine = "OR,," & sMonEntity & "," & sCallId & "," & sCallerPhn & ",,I," & sCalledPhn & ",,C,22"
                        sLastCallOAI = "OR,,##MONITOR##," & sCallId & "," & sCallerPhn & ",,I," & sCalledPhn & ",,C,22"
                    Case "DIALING"
                        sLine = "OR,," & sMonEntity & "," & sCallId & "," & sCallerPhn & ",,I," & sCalledPhn & ",,C,22"
                        sLastCallOAI = "OR,,##MONITOR##," & sCallId & "," & sCallerPhn & ",,I," & sCalledPhn & ",,C,22"

                    ' HELD and HELDXFER share one HE record that carries only the monitored phone.
                    Case "HELD", "HELDXFER"
                        sLine = "HE,," & sMonEntity & "," & sCallId & "," & sDirectPhn & ",H,22"
                        sLastCallOAI = "HE,,##MONITOR##," & sCallId & ",##EXT##,H,22"
                    ' NETWORK builds no record, so like CONFERENCED it returns an empty string
                    ' through the check below.
                    Case "NETWORK"
                    Case "RINGBACK"
                        If sDirection = "I" Then
                            ' The closing flag is C when _DeviceType is DT and A otherwise; the
                            ' pipe-wrapped caller name sits inside the comma list.
                            sLine = "DE,," & sMonEntity & "," & sCallId & "," & sDirectPhn & ",,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk"), sCallerPhn) & "," & sCallerName & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & IIf(sDirectPhnType = "E", sCalledPhn, "") & "," & sDirectPhnType & "," & sDirectPhn & ",,," & IIf(Packet.Value("Values\_DeviceType") = "DT", "C", "A") & ",22,"
                            sLastCallOAI = "DE,,##MONITOR##," & sCallId & ",##EXT##,,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk"), sCallerPhn) & "," & sCallerName & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & IIf(sDirectPhnType = "E", sCalledPhn, "") & "," & sDirectPhnType & ",##EXT##,,," & IIf(Packet.Value("Values\_DeviceType") = "DT", "C", "A") & ",22,"
                        Else
                            sLine = "DE,," & sMonEntity & "," & sCallId & "," & IIf(sCalledPhnType = "E", Packet.Value("Values\Call\Trunk") & "," & sCalledPhn, sCalledPhn & ",") & "," & sCalledPhnType & "," & IIf(sDirectPhnType = "E", "," & sCallerName & "," & sCallerPhn, Packet.Value("Values\Contact\Tel") & ",,") & ",," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,,C,22,"
                            sLastCallOAI = "DE,,##MONITOR##," & sCallId & "," & IIf(sCalledPhnType = "E", "##EXT##," & sCalledPhn, sCalledPhn & ",") & "," & sCalledPhnType & "," & IIf(sDirectPhnType = "E", "," & sCallerName & "," & sCallerPhn, sCallerPhn & ",,") & ",," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,,C,22,"
                        End If
                    Case "RINGING"
                        If sDirection = "I" Then
                            sLine = "DE,," & sMonEntity & "," & sCallId & "," & sDirectPhn & ",,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk"), sCallerPhn) & "," & sCallerName & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & IIf(sDirectPhnType = "E", sCalledPhn, "") & "," & sDirectPhnType & "," & sDirectPhn & ",,," & IIf(Packet.Value("Values\_DeviceType") = "DT", "C", "A") & ",22,"
                            sLastCallOAI = "DE,,##MONITOR##," & sCallId & ",##EXT##,,I," & IIf(sDirectPhnType = "E", Packet.Value("Values\Call\Trunk"), sCallerPhn) & "," & sCallerName & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & IIf(sDirectPhnType = "E", sCalledPhn, "") & "," & sDirectPhnType & ",##EXT##,,," & IIf(Packet.Value("Values\_DeviceType") = "DT", "C", "A") & ",22,"
                        Else
                            ' Outgoing ringing always ends with flag A and reads the contact's Tel
                            ' and Name straight from the packet.
                            sLine = "DE,," & sMonEntity & "," & sCallId & "," & Packet.Value("Values\Call\Trunk") & "," & sCalledPhn & "," & sCalledPhnType & "," & Packet.Value("Values\Contact\Tel") & "," & Packet.Value("Values\Contact\Name") & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,,A,22,"
                            sLastCallOAI = "DE,,##MONITOR##," & sCallId & "," & Packet.Value("Values\Call\Trunk") & "," & sCalledPhn & "," & sCalledPhnType & "," & Packet.Value("Values\Contact\Tel") & "," & sCallerName & "," & IIf(sDirectPhnType = "E", sCallerPhn, "") & ",," & Packet.Value("Values\Trunk") & "," & sDirectPhnType & "," & sCalledPhn & ",,,A,22,"
                        End If
                End Select
        End Select

        ' Suppresses repeats: if the next packet builds text identical to the last record, the
        ' caller gets an empty string. An empty sLine also replaces sLastOAI, so after a state
        ' that builds nothing, the earlier record is no longer treated as a repeat.
        If sLine = sLastOAI Then
            Return ""
        Else
            sLastOAI = sLine
        End If
        sLastOAI = sLastOAI
        Return sLine

        Exit Function
goterrorGetOAIConnEvent:
        ' Reports the error with the function name appended, then Resume Next continues after the
        ' failing statement, so the function still returns whatever was built.
        DealErrorSvr(Err.Description & "  @  TextCommands.GetOAIConnEvent")
        Resume Next

    End Function

End Module
