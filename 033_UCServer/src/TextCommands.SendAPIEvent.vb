' Turns change packets from device and connection monitors into tagged text lines whose fields are
' joined by the token "{[9]}" with "{[-]}" for missing values, and passes each line to SendAPI for
' the given session. Device-monitor packets give DND, FORW, VOIC or AGEN lines and return early,
' while all other packets are handled as connection events that produce CLEA, CCHG or call-state
' lines. The behaviour depends on the globals gSmdrDevice, gApiCustom and the partner branding,
' and on registry templates under the UcServer key. apiParam does the reverse: it picks one field
' out of a line split by gApiSeparator.
Partial Module TextCommands
    
    Public Sub SendAPIEvent(Session As ServerTcpSession, Packet As dbPacket, sChanges As String)
        ' With Resume Next at the handler, a failing statement is logged and execution continues
        ' with the next statement, so later steps may run on unset or stale variables.
        On Error GoTo debug
        
        Dim sConnectionId As String
        Dim entDevice As dbEntity
        Dim sExtension As String
        Dim sPrevCall As String
        Dim sFullCall As String
        Dim oTenant As Object
        
        Dim oEntity As dbEntity
        Dim sState As String = ""
        
        ' This branch is empty, so packets from "$#APICONNS-" monitors fall past the If and reach
        ' the connection handling below.
        If Left(Packet.Value("MonitorId"), 11) = "$#APICONNS-" Then
            
        ElseIf Left(Packet.Value("MonitorId"), 13) = "$#APIDEVS-ALL" Then
        
            ' InStr with text compare matches the name anywhere in the change list, ignoring case.
            If InStr(sChanges, "DndState", CompareMethod.Text) > 0 Then
            
                sExtension = Packet.Value("Values\ShortName")
                ' Under SMDR mode the extension is department-qualified. For example, Department
                ' "Sales" and ShortName "201" give "Sales\201".
                If gSmdrDevice = 1 Then sExtension = Packet.Value("Values\Department") & "\" & sExtension
                
                sFullCall = "DND{[9]}" & sExtension & "{[9]}" & Packet.Value("Values\DndState")
                
                ' Only the TENFOLD partner gets the cached device entity passed along. Every other
                ' partner gets an empty string.
                If GetBrandingText("PartnerId") = "TENFOLD" Then
                    oEntity = gDefDevice.Cache.GetEntity(Packet.Id)
                    SendAPI(Session, sFullCall, oEntity)
                Else
                    SendAPI(Session, sFullCall, "")
                End If
            End If
            
            If InStr(sChanges, "ForwardState", CompareMethod.Text) > 0 Then
            
                sExtension = Packet.Value("Values\ShortName")
                If gSmdrDevice = 1 Then sExtension = Packet.Value("Values\Department") & "\" & sExtension
                
                sFullCall = "FORW{[9]}" & sExtension & "{[9]}" & Packet.Value("Values\ForwardState")
               
                If GetBrandingText("PartnerId") = "TENFOLD" Then
                    oEntity = gDefDevice.Cache.GetEntity(Packet.Id)
                    SendAPI(Session, sFullCall, oEntity)
                Else
                    SendAPI(Session, sFullCall, "")
                End If
            End If
            ' Device-monitor packets stop here and never reach the connection code.
            Exit Sub
            
        ElseIf Left(Packet.Value("MonitorId"), 11) = "$#APIDEV-VM" Then
            
            If InStr(sChanges, "MessageState", CompareMethod.Text) > 0 Then
                
                sExtension = Packet.Value("Values\ShortName")
                If gSmdrDevice = 1 Then sExtension = Packet.Value("Values\Department") & "\" & sExtension
                
                sFullCall = "VOIC{[9]}" & sExtension & "{[9]}" & Packet.Value("Values\MessageState")
                
                If GetBrandingText("PartnerId") = "TENFOLD" Then
                    oEntity = gDefDevice.Cache.GetEntity(Packet.Id)
                    SendAPI(Session, sFullCall, oEntity)
                Else
                    SendAPI(Session, sFullCall, "")
                End If
            End If
            Exit Sub
            
        ElseIf Left(Packet.Value("MonitorId"), 12) = "$#APIDEV-ACD" Then
            
            ' An INITIAL event sends the agent line even when none of the watched fields changed.
            If UCase(Packet.Value("Event")) = "INITIAL" OrElse InStr(sChanges, "AgentState", CompareMethod.Text) > 0 OrElse InStr(sChanges, "AcdGroups", CompareMethod.Text) > 0 OrElse InStr(sChanges, "Reason", CompareMethod.Text) > 0 Then
                
                sExtension = Packet.Value("Values\ShortName")
                If gSmdrDevice = 1 Then sExtension = Packet.Value("Values\Department") & "\" & sExtension
            
                sFullCall = "AGEN{[9]}" & sExtension & "{[9]}" & Packet.Value("Values\AgentState") & "{[9]}" & Packet.Value("Values\AcdGroups") & "{[9]}" & Packet.Value("Values\Reason")
                
                If GetBrandingText("PartnerId") = "TENFOLD" Then
                    oEntity = gDefDevice.Cache.GetEntity(Packet.Id)
                    SendAPI(Session, sFullCall, oEntity)
                Else
                    SendAPI(Session, sFullCall, "")
                End If
            End If
            Exit Sub
            
        End If
        
        sExtension = Packet.Value("Values\Contact\Tel")
        sConnectionId = Packet.Value("Id")
        sFullCall = ""
        
        Select Case UCase(Packet.Value("Event"))
        Case "REMOVE"
            
            ' On REMOVE the fields come from the stored connection and its device rather than from
            ' the packet values.
            oEntity = gDefConnection.GetEntity(sConnectionId)
            
            Dim oDevice As dbEntity
            oDevice = gDefDevice.GetEntity(oEntity("DeviceId"))
            
            sExtension = oEntity("Contact\Tel")
            If gSmdrDevice = 1 Then sExtension = oEntity("Contact\Department") & "\" & sExtension
            
            ' In custom mode a non-empty registry value ApiCLEA replaces the built-in line. An
            ' empty or missing value falls back to the default.
            If gApiCustom Then
                sFullCall = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\UcServer", "ApiCLEA", "")
            End If
            If Len(sFullCall) = 0 Then
                ' The second argument is a fallback, so CallId is used when CallHistoryId is
                ' absent.
                sFullCall = "CLEA{[9]}" & sExtension & "{[9]}" & sConnectionId & "{[9]}" & oEntity("CallHistoryId", oEntity("CallId"))
                If Not (oDevice Is Nothing) Then
                    oTenant = QuickValue("TENANT", oDevice("TenantId"), "ShortName")
                    ' A tenant with no short name is written as the placeholder.
                    If Len(oTenant) = 0 Then oTenant = "{[-]}"
                    sFullCall = sFullCall & _
                    "{[9]}{[9]}{[9]}{[9]}{[9]}" & _
                    oDevice("EquipmentId", "{[-]}") & "{[9]}" & oEntity("HostCallId", "{[-]}") & "{[9]}" & oDevice("UserId", "{[-]}") & "{[9]}" & _
                    oTenant
                Else
                    sFullCall = sFullCall & "{[-]}{[9]}" & oEntity("HostCallId", "{[-]}") & "{[9]}{[9]}{[9]}{[9]}"
                End If
                sFullCall = sFullCall & _
                oEntity("Custom", "{[-]}") & "{[9]}" & oEntity("Call\Reason", "{[-]}")
            End If
        Case Else
            
            ' Connection packets without a contact number send nothing.
            If Len(sExtension) = 0 Then Exit Sub
            If gSmdrDevice = 1 Then sExtension = Packet.Value("Values\Contact\Department") & "\" & sExtension
            
            ' Prefixing a comma means only a list entry that starts with CallId matches.
            ' "State,CallId" matches, but "HostCallId" does not. The CCHG line is sent at once and
            ' skips the duplicate check below.
            If InStr("," & sChanges, ",CallId", CompareMethod.Text) > 0 AndAlso Len(Packet.Value("Values\_OriginalCallId")) > 0 Then
                sFullCall = "CCHG{[9]}" & sExtension & "{[9]}" & sConnectionId & "{[9]}" & Packet.Value("Values\_OriginalCallId") & "{[9]}" & Packet.Value("Values\CallId")
                SendAPI(Session, sFullCall, "")
                Exit Sub
            End If
            
            ' The default code is the first four letters in upper case, so "Ringing" becomes
            ' "RING". The cases below give DIALBACK, DIALING and RINGBACK their own codes because
            ' those states would otherwise collapse into "DIAL" or "RING".
            sState = Left(UCase(Packet.Value("Values\State")), 4)
            Select Case UCase(Packet.Value("Values\State"))
            Case "DIALBACK"
                sState = "DLBK"
            Case "DIALING"
                sState = "DLNG"
            Case "RINGBACK"
                sState = "RNGB"
            Case "UNKNOWN", ""
                Exit Sub
            Case "CONNECTED"
            
                ' The flag is kept per session. The first CONNECTED packet sends "CONN" and sets
                ' the flag on the cached connection. Later packets that carry the flag report
                ' "RECO" instead.
                If IsTrue(Packet.Value("Values\_Connected-" & Session.m_Session.Id)) Then
                    sState = "RECO"
                Else
                    oEntity = gDefConnection.Cache.GetEntity(sConnectionId)
                    oEntity("_Connected-" & Session.m_Session.Id) = "1"
                End If
            End Select
            
            sPrevCall = Packet.Value("Values\Call\CallerContact\Tel")
            If Len(sPrevCall) = 0 Then sPrevCall = "{[-]}"
            
            If gApiCustom Then
                ' The registry value name is "Api" plus the state code, for example "ApiRING".
                sFullCall = My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\UcServer", "Api" & sState, "")
            End If
            If Len(sFullCall) = 0 Then
                entDevice = gDefDevice.GetEntity(Packet.Value("Values\DeviceId"))
                ' If the device is not found, oTenant stays Nothing, Len gives 0, and the next
                ' line turns it into the placeholder.
                If Not (entDevice Is Nothing) Then oTenant = QuickValue("TENANT", entDevice("TenantId"), "ShortName")
                If Len(oTenant) = 0 Then oTenant = "{[-]}"
                
                sFullCall = sState & "{[9]}" & sExtension & "{[9]}" & sConnectionId & "{[9]}" & Packet.Value("Values\CallId") & "{[9]}" & Packet.Value("Values\Direction", "{[-]}") & "{[9]}" & sPrevCall & "{[9]}" & _
                    Packet.Value("Values\Call\CalledContact\Tel", "{[-]}") & "{[9]}" & Packet.Value("Values\Call\Trunk", "{[-]}") & "{[9]}" & Packet.Value("Values\Call\Channel", "{[-]}")
                
                If Not (entDevice Is Nothing) Then
                    sFullCall = sFullCall & _
                    entDevice("EquipmentId", "{[-]}") & "{[9]}" & Packet.Value("Values\HostCallId", "{[-]}") & "{[9]}" & entDevice("UserId", "{[-]}") & "{[9]}" & oTenant
                Else
                    sFullCall = sFullCall & "{[-]}{[9]}" & Packet.Value("Values\HostCallId", "{[-]}") & "{[9]}{[9]}{[9]}{[9]}"
                End If
                sFullCall = sFullCall & Packet.Value("Values\Custom", "{[-]}") & _
                    "{[9]}" & Packet.Value("Values\Call\Reason", "{[-]}")
            End If
        End Select
        
        ' In custom mode a non-zero ApiExternal value drops non-REMOVE events whenever IsFalse
        ' holds for the call's External value.
        Select Case UCase(Packet.Value("Event"))
        Case "REMOVE"
            
        Case Else
            If gApiCustom Then
                If Val(My.Computer.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\UcServer", "ApiExternal", "")) Then
                    If IsFalse(Packet.Value("Values\Call\External")) Then
                        Exit Sub
                    End If
                End If
            End If
        End Select
        
        ' These tokens let registry templates pull in the extension and call details. Each missing
        ' call value becomes "{[-]}".
        sFullCall = Replace(sFullCall, "{[Extension]}", sExtension)
        sFullCall = Replace(sFullCall, "{[Call]}", Packet.Value("Values\CallId", "{[-]}"))
        sFullCall = Replace(sFullCall, "{[Direction]}", Packet.Value("Values\Direction", "{[-]}"))
        sFullCall = Replace(sFullCall, "{[Trunk]}", Packet.Value("Values\Call\Trunk", "{[-]}"))
        sFullCall = Replace(sFullCall, "{[Caller]}", Packet.Value("Values\Call\CallerContact\Tel", "{[-]}"))
        sFullCall = Replace(sFullCall, "{[Called]}", Packet.Value("Values\Call\CalledContact\Tel", "{[-]}"))
        
        ' The line is compared with the text stored under _LastApiSend-<session id>, so an
        ' identical line for the same session is not sent again.
        Dim sLast As String = Packet.Value("Values\_LastApiSend-" & Session.m_Session.Id)
        If sLast = sFullCall Then
            Exit Sub
        Else
            If GetBrandingText("PartnerId") = "TENFOLD" Then
                oEntity = gDefConnection.Cache.GetEntity(sConnectionId)
                SendAPI(Session, sFullCall, oEntity)
            Else
                SendAPI(Session, sFullCall, "")
            End If
        End If
        Exit Sub
' The handler logs the error with the method name and resumes after the failing statement.
debug:
        DealErrorSvr(Err.Description & "  @  TextCommands.SendAPIEvent")
        Resume Next
    End Sub
    
    ''' <summary>
    ''' Returns field number iParam (counted from 1) of sText, optionally in upper case. The return
    ''' type is undeclared, so it is Object.
    ''' </summary>
    Public Function apiParam(sText As String, iParam As Integer, Optional bUpper As Boolean = False)
        On Error GoTo debug
        
        Dim iChar As Integer
        
        ' The loop walks characters and counts down once per separator until the start of the
        ' wanted field. With iParam 2 and text "A", separator, "B", the loop stops at character 3.
        ' An iParam of 1 or less exits at once and yields the first field.
        iParam = iParam - 1
        For iChar = 1 To Len(sText)
            If iParam <= 0 Then Exit For
            If Mid(sText, iChar, 1) = gApiSeparator Then iParam = iParam - 1
        Next iChar
        
        ' If there are fewer fields than asked for, iChar ends past the text and the result is
        ' empty.
        sText = Mid(sText, iChar)
        ' Appending a separator lets InStr find an end for the last field too.
        sText = Left(sText, InStr(sText & gApiSeparator, gApiSeparator) - 1)
        If bUpper Then
            apiParam = UCase(sText)
        Else
            apiParam = sText
        End If
        Exit Function
        
debug:
        DealErrorSvr(Err.Description & "  @  TextCommands.apiParam")
        Resume Next
    End Function
End Module
