''' <summary>
''' Bridges the host equipment framework to a telephony service provider. TapiInit prepares the
''' provider's temp file and registry settings for one device address, and CustomCommand turns
''' feature requests into provider calls on a device's line. TapiGetDirectory1 fetches the extension
''' list over SNMP on a pool thread. The results of that background work reach the host only through
''' gEquipment post calls, not through return values. Routines with handlers log errors through
''' DealError and then return the function's default value.
''' </summary>
Public Module IPOffice1

    Private WithEvents m_Session As UCClient.ClientTcpSession

    Public Const TapiShortName As String = "i1"
    Public Const TapiExtVersion As Integer = 0

    Private sLog As String = ""

    Public Function TapiGetDirectory1(Optional ByVal xConfig As UCClient.dbPacket = Nothing) As UCClient.dbResult
        On Error GoTo HandleError

        Dim xError As New UCClient.dbPacket
        Dim oThread As System.Threading.Thread

        ' The worker runs on a thread-pool thread, so the caller gets PENDING at once and the
        ' directory arrives later as the "Directory" equipment event posted by
        ' GetDirectory_Worker.
        System.Threading.ThreadPool.QueueUserWorkItem(AddressOf GetDirectory_Worker, xConfig)

        Return New UCClient.dbResult("PENDING")

TidyUpAndExit:
        Exit Function

HandleError:
        DealError(Err.Description & " @ GetDirectory")
        GoTo TidyUpAndExit
        Resume Next
    End Function

    Public Function TapiConnect() As UCClient.dbResult
        ' Connecting is not supported by this driver, so callers always receive FAILURE with
        ' COMMANDNOTSUPPORTED.
        Return (New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED"))
    End Function

    Public Sub TapiDisconnect()
    End Sub

    Public Sub GetDirectory_Worker(ByVal state As Object)
        On Error GoTo HandleError

        Dim xConfig As UCClient.dbPacket = CType(state, UCClient.dbPacket)
        Dim xDir As UCClient.dbPacket
        Dim sIp As String
        Dim sName As String

        ' The SNMP target comes from the equipment config key "Ip", not from the xConfig passed as
        ' state, and an empty address is still handed to GetSnmpDirectory.
        sIp = gEquipment.m_Config.Value("Ip", "")
        xDir = GetSnmpDirectory(sIp)

        ' An empty Extensions list is reported as a failed download, which also covers a device
        ' that answered nothing, but the Directory event below is posted in both cases.
        If xDir.SubPacket("Extensions", False).Count = 0 Then
            gEquipment.PostEquipmentInformation("Directory download failed")
        Else
            gEquipment.PostEquipmentInformation("Directory download complete")
        End If

        ' Post Event
        gEquipment.PostEquipmentEvent("Directory", xDir)

TidyUpAndExit:
        Exit Sub

HandleError:
        ' An error here only logs, and no Directory event is posted, so a listener waiting on the
        ' PENDING request gets nothing.
        DealError(Err.Description & " @ GetDirectoryWorker")
        GoTo TidyUpAndExit
        Resume Next
    End Sub

    Public Function TapiInit(ByVal sAddress As String) As String
        On Error GoTo HandleError

        Dim sFileName As String = ""

        ' The temp file name is keyed by the device short name; for example, address "x1" gives
        ' "avx1.tmp" in the temp folder. FileUpdate writes the embedded resource there, and this
        ' path is what the caller gets back.
        sFileName = IO.Path.GetTempPath & "av" & sAddress & ".tmp"
        FileUpdate(sFileName, My.Resources.tspi2w)

        Dim xDevices As UCClient.Entities = m_EntDevices
        Dim xDevice As UCClient.dbPacket
        Dim sPassword As String = ""
        ' Takes the Password of the first device whose ShortName equals sAddress. With no match,
        ' the registry gets EncryptPassword of an empty string, which is empty.
        For Each xDevice In xDevices.Packet.SubPackets
            If xDevice.Value("ShortName", Nothing) = sAddress Then
                sPassword = xDevice.Value("Password", Nothing)
                Exit For
            End If
        Next

        ' Writing under HKEY_LOCAL_MACHINE needs machine-level write rights. Any failure jumps to
        ' HandleError, and the function then returns Nothing instead of the file name.
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "IpAddress", gEquipment.m_Config.Value("IP", ""))
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Lines", "1")
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Options", sAddress)
        ' Encrypt password for registry
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "Password", EncryptPassword(sPassword))
        My.Computer.Registry.SetValue("HKEY_LOCAL_MACHINE\SOFTWARE\AVAYA\IP400\TSPI", "OptionFlags", "80")

        Return sFileName

TidyUpAndExit:
        Exit Function

HandleError:

        DealError(Err.Description & " @ TapiInit")
        GoTo TidyUpAndExit
        Resume Next
    End Function

    'Outgoing TAPI event -------------------------------------------------------------------
    Public Function CustomCommand(ByVal Dev As TapiDevice, ByVal Packet As UCClient.dbPacket) As UCClient.dbResult
        On Error GoTo HandleError

        Dim bValueChanged As Boolean
        Dim snd As Integer
        Dim alen As Integer
        Dim GI As TapiCommon.LINEDEVSTATUS
        Dim xValues As New UCClient.dbValues
        Dim sCommand As String = ""
        Dim j As Integer
        Dim sValue As String = ""

        sValue = Packet.Value("State", Nothing)

        ' Feature takes priority, Command is used only when Feature is absent, and matching
        ' ignores case.
        Select Case UCase(Packet.Value("Feature", Packet.Value("Command", Nothing)))
            Case "CHECKMESSAGE"

                GI.mem = New Char(1000) {}
                GI.dwTotalSize = 1088
                xValues = New UCClient.dbValues

                ' Resume Next keeps a throwing provider call from reaching HandleError. In that
                ' case snd stays -1 and the method reports FAILURE UNDERLYING.
                On Error Resume Next

                snd = -1
                snd = TapiCommon.TSPI_lineGetLineDevStatus(Dev.m_Line, GI)
                On Error GoTo HandleError

                ' Only a zero return posts the Update event; a positive return falls through to
                ' SUCCESS without posting.
                If snd = 0 Then

                    ' The device data is read by position. j is the first null char, and the chars
                    ' 5 and 11 places after it flag DND and message waiting. The forward target is
                    ' the 8 chars after the second null found from j+28 on.
                    j = InStr(1, New String(GI.mem), vbNullChar)
                    xValues.Value("DndState", Nothing) = IIf(AscW((Mid(New String(GI.mem), j + 5, 1))) <> 0, "ON", "OFF")
                    xValues.Value("MessageState", Nothing) = IIf(AscW((Mid(New String(GI.mem), j + 11, 1))) > 0, "ON", "OFF")
                    j = InStr(j + 28, New String(GI.mem), vbNullChar)
                    j = InStr(j + 1, New String(GI.mem), vbNullChar)
                    sValue = ZTrim(Mid(New String(GI.mem), j + 1, 8))
                    ' An empty trimmed target means forwarding is off.
                    xValues.Value("ForwardState", Nothing) = IIf(Len(sValue) > 0, sValue, "OFF")

                    ' Post Event
                    gEquipment.PostDeviceEvent("Update", Dev.Address, xValues)
                End If

            Case "DND"

                ' Empty or OFF (any case) selects the clearing code, and every other value, such
                ' as "ON", selects the setting code. The leading tab and trailing null frame the
                ' command, and Len counts all three chars.
                If Len(sValue) = 0 Or UCase(sValue) = "OFF" Then
                    sCommand = vbTab & Chr(8) & vbNullChar
                Else
                    sCommand = vbTab & Chr(7) & vbNullChar
                End If

                snd = -1
                snd = TapiCommon.TSPI_lineDevSpecific(0, Dev.m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sCommand), Len(sCommand))
            Case "FORWARD"

                If Len(sValue) = 0 Or UCase(sValue) = "OFF" Then
                    sCommand = vbTab & Chr(6) & vbNullChar
                Else
                    ' The forward target is sent as ASCII between the code byte and the null, so
                    ' "201" gives a 6-byte command. Non-ASCII chars become '?' bytes.
                    sCommand = vbTab & Chr(6) & sValue & vbNullChar
                End If

                snd = -1
                snd = TapiCommon.TSPI_lineDevSpecific(0, Dev.m_Line, 0, 0, System.Text.Encoding.ASCII.GetBytes(sCommand), Len(sCommand))
            Case Else

                Return ((New UCClient.dbResult("FAILURE", "COMMANDNOTSUPPORTED")))

        End Select

        ' Any negative provider result becomes FAILURE UNDERLYING with its hex form; for example,
        ' -1 gives "FFFFFFFF". Zero and positive results count as success.
        If snd < 0 Then
            Return (New UCClient.dbResult("FAILURE", "UNDERLYING", "Error: " & Hex(snd)))
        End If
        Return (New UCClient.dbResult("SUCCESS"))

TidyUpAndExit:
        Exit Function

HandleError:

        DealError(Err.Description & " @ CustomCommand")
        GoTo TidyUpAndExit
        Resume Next
    End Function

    ''' <summary>
    ''' Shifts each char up by 13 plus its distance from the end of the string, then wraps by 96 if
    ''' the result falls below 32 or rises above 127. For example, "ab" gives 'a' (97) + 13 + 1 =
    ''' 111 'o' and 'b' (98) + 13 + 0 = 111 'o', so the result is "oo". A lone "#" yields an empty
    ''' string.
    ''' </summary>
    Public Function EncryptPassword(ByVal sText As String) As String

        On Error GoTo HandleError

        Dim i As Integer
        Dim iChr As Integer
        Dim sRet As String = ""

        If sText = "#" Then Return ("")

        For i = 1 To Len(sText)
            iChr = AscW(Mid(sText, i, 1))
            iChr += 13 + (Len(sText) - i)
            If iChr < 32 Then iChr += 96
            If iChr > 127 Then iChr = iChr - 96
            sRet += ChrW(iChr)
        Next i

        Return (sRet)

TidyUpAndExit:
        Exit Function

HandleError:
        DealError(Err.Description & "  @  IPOffice3.EncryptPassword")
        GoTo TidyUpAndExit
        Resume Next

    End Function

End Module
