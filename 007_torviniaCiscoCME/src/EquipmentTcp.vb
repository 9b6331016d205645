' Runs the telnet session that downloads the phone directory. On connect it logs in and sends the
' listing commands followed by an end marker; it then collects text until the marker appears,
' parses it into m_Exts, sets DirSynch and closes the session. On the first download it lists the
' devices found and sends per-phone reset commands. Later downloads go through ProcessChange,
' which restarts changed or removed phones and, with AutoCreate, publishes new ones as a Directory
' event.
Imports UCClient.TcpSession
Imports System.IO
Imports System.Threading

Partial Public Class Equipment

    Private Sub m_Session_AsyncEvent(ByVal sEventCategory As String, ByVal sEvent As String, ByVal xPacket As UCClient.dbPacket) Handles m_Session.AsyncEvent
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + " @ m_MasterSession_AsyncEvent")
        Resume Next
Block1:

        Select Case UCase(sEvent)
            Case "CONNECTED"
                If FirstConnect Then PostEquipmentInformation("Connected to " & m_Ip)

                Dim sUser As String = m_Config.Value("User")
                Dim sPass As String = m_Config.Value("Password")

                ' Default credentials are used when the settings are empty.
                sUser = IIf(Len(sUser) = 0, "cisco", sUser)
                sPass = IIf(Len(sPass) = 0, "cisco", sPass)

                m_Session.Send(sUser & vbCrLf)
                ' "~~" stands for CRLF. After the password it disables output paging, lists the
                ' phones, and sends the marker line whose appearance in the returned text ends
                ' collection.
                m_Session.Send(Replace(sPass & "~~terminal length 0~~show ephone~~###directoryend~~", "~~", vbCrLf))

            Case "DISCONNECTED"
                m_Session.Close()
                ' Clearing m_Session lets the next FetchDirectory open a new session.
                m_Session = Nothing
            Case "CONNECTIONFAILED"
                PostEquipmentInformation("Could not connect to " & m_Ip)
                PostEquipmentState("DISCONNECTED")
                m_Session.Close()
                m_Session = Nothing

            Case Else
        End Select
    End Sub

    Public Sub m_Session_AsyncText(ByVal sText As String) Handles m_Session.AsyncText
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  m_Session_AsyncText")
        Resume Next
Block1:

        SyncLock EventSynch
            ' Text arrives in arbitrary chunks, so it builds up until the marker shows up anywhere
            ' in the buffer.
            m_Buffer = m_Buffer & sText

            If m_Debug > 4 Then
                DiagnosticsOutput("Text: " & sText)
            End If

            If InStr(m_Buffer, "###directoryend") > 0 Then

                ProcessDirectory(m_Buffer)

                m_Buffer = ""

                ' Cleared only after ProcessDirectory, so the first parse still sees it as true.
                FirstConnect = False

                PostEquipmentState("CONNECTED")

                LastDir = Now()
                ' Releases GetDirectory and Monitor_Worker waiters.
                DirSynch.Set()

                m_Session.Close()
                m_Session = Nothing
            End If
        End SyncLock
    End Sub
    Public Sub ProcessDirectory(ByVal sText As String)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  ProcessDirectory")
        Resume Next
Block1:
        Dim xExts As New UCClient.dbPacket("Extensions")
        ' Splitting on LF leaves a trailing CR on each line, so a blank line has length 0 or 1.
        Dim Lines() As String = sText.Split(vbLf)
        Dim i As Integer
        Dim sValue As String
        Dim sTemp As String = ""

        If FirstConnect Then PostEquipmentInformation("Directory downloaded")
        ' On the first download, configuration mode is entered before the per-phone reset commands
        ' below.
        If FirstConnect Then m_Session.Send("config term" + vbCrLf)

        Dim xExt As UCClient.dbPacket = Nothing

        For i = 0 To Lines.Length - 1
            If m_Debug > 4 Then
                DiagnosticsOutput("DirLine: " & Lines(i))
            End If
            ' A line starting with "ephone-" opens a new phone block; " deceased" or "
            ' unregistered" anywhere on it marks the phone Deceased.
            If Left(Lines(i), 7) = "ephone-" Then
                xExt = New UCClient.dbPacket("Extension")

                If InStr(Lines(i), " deceased", CompareMethod.Text) > 0 Or InStr(Lines(i), " unregistered", CompareMethod.Text) > 0 Then
                    xExt.Value("Deceased") = "1"
                End If

                sValue = Mid(Lines(i), 8)
                ' The index is the leading number after "ephone-", so "ephone-3 …" gives Index
                ' "3".
                sValue = Left(sValue, InStr(sValue & " ", " "))

                xExt.Value("Index") = Val(sValue) & ""

                If FirstConnect Then
                    m_Session.Send("ephone " & Val(sValue) & vbCrLf & _
                                     "reset tapi" & vbCrLf & _
                                     "exit" & vbCrLf)
                End If

                ' The MAC is the token after " MAC:"; when that label is missing, the position
                ' runs past the end and the value is empty.
                sValue = Mid(Lines(i), InStr(Lines(i) & " MAC:", " MAC:", CompareMethod.Text) + 5)

                sValue = Left(sValue, InStr(sValue & " ", " ") - 1)

                xExt.Value("MAC") = sValue
            Else
                If xExt Is Nothing Then Continue For

                ' On an "IP:" line, the first token is the IP, and Model is the text after the
                ' second token up to a double space: "IP:a b Model X  tail" gives IP "a" and Model
                ' "Model X".
                If Left(Lines(i), 3) = "IP:" Then
                    sValue = Mid(Lines(i), 4)
                    sValue = Left(sValue, InStr(sValue & " ", " ") - 1)

                    xExt.Value("IP") = sValue

                    sValue = Mid(Lines(i), InStr(Lines(i) & " ", " ") + 1)
                    sValue = Mid(sValue, InStr(sValue & " ", " ") + 1)
                    sValue = Left(sValue, InStr(sValue & "  ", "  ") - 1)

                    xExt.Value("Model") = sValue

                ElseIf Left(Lines(i), 9) = "button 1:" Then
                    sValue = Mid(Lines(i), InStr(Lines(i) & " number ", " number ", CompareMethod.Text) + 8)
                    sValue = Left(sValue, InStr(sValue & " ", " ") - 1)

                    ' If the "button 1:" line has no number, the next line is searched for one
                    ' instead.
                    If Len(sValue) = 0 Then
                        sValue = Mid(Lines(i + 1), InStr(Lines(i + 1) & " number ", " number ", CompareMethod.Text) + 8)
                        sValue = Left(sValue, InStr(sValue & " ", " ") - 1)
                    End If

                    xExt.Value("ShortName") = sValue
                ElseIf InStr(Lines(i), "Username:", CompareMethod.Text) > 0 Then
                    ' The +10 skips "Username:" and one following space; Password is the token
                    ' after " Password: " on the same line.
                    sValue = Mid(Lines(i), InStr(Lines(i), "Username:", CompareMethod.Text) + 10)
                    sValue = Left(sValue, InStr(sValue & " ", " ") - 1)

                    xExt.Value("User") = sValue

                    sValue = Mid(Lines(i), InStr(Lines(i) & " Password: ", " Password: ", CompareMethod.Text) + 11)
                    sValue = Left(sValue, InStr(sValue & " ", " ") - 1)

                    xExt.Value("Password") = sValue
                ElseIf Len(Lines(i)) <= 1 Then
                    If m_Debug > 3 Then
                        DiagnosticsOutput("Dir: " & xExt.OuterXml)
                    End If

                    If xExt Is Nothing Then
                    ElseIf Len(xExt.Value("ShortName")) > 0 Then
                        xExts.SubPacket("Ext" & xExt.Value("ShortName")) = xExt
                        sTemp = sTemp & ", " & xExt.Value("ShortName")
                    End If

                    xExt = Nothing
                End If
            End If
        Next

        ' The previous directory is kept for comparison before m_Exts is replaced.
        Dim xOldExts As UCClient.dbPacket = m_Exts.Clone

        m_Exts = xExts

        If FirstConnect Then
            PostEquipmentInformation("Devices found: " & IIf(Len(sTemp) = 0, "(none)", Mid(sTemp, 3)))
        Else
            ProcessChange(xOldExts.Clone(), m_Exts.Clone())
        End If

    End Sub
    ''' <summary>
    ''' Both arguments are changed. Unchanged entries are removed from the old set; a name missing
    ''' from the old set is a new phone; a differing one is changed (Name update plus restart).
    ''' Whatever remains in the old set afterwards has been removed and is restarted too.
    ''' </summary>
    Public Sub ProcessChange(ByVal xOldExts As UCClient.dbPacket, ByVal xNewExts As UCClient.dbPacket)
        On Error GoTo Block0
        GoTo Block1
Block0:
        Common.DealError(Err.Description + "  @  ProcessChange")
        Resume Next
Block1:

        Dim xDir As New UCClient.dbPacket("Directory")
        Dim xNewExt, xOldExt As UCClient.dbPacket
        Dim xExts As UCClient.dbPacket = xDir.SubPacket("Extensions", True)
        Dim xValues As UCClient.dbValues

        For Each xNewExt In xNewExts.SubPackets
            xOldExt = xOldExts.SubPacket(xNewExt.Name)

            If xNewExt.OuterXml = xOldExt.OuterXml Then
                xOldExts.Remove(xNewExt.Name)
                Continue For
            ElseIf Not xOldExt.Valid Then
                PostEquipmentInformation("New device: " & xNewExt.Value("ShortName"))
                ' With AutoCreate, new phones are collected for a Directory event, with Name set
                ' from the proper-cased user.
                If IsTrue(m_Config.Value("AutoCreate")) Then
                    xNewExt.Value("Name") = Proper(xNewExt.Value("User"))
                    xExts.Append(xNewExt)
                End If
                Continue For
            End If

            PostEquipmentInformation("Device changed: " & xNewExt.Value("ShortName"))

            xValues = New UCClient.dbValues

            xValues.Value("Name") = Proper(xNewExt.Value("User"))

            PostDeviceEvent("Update", xNewExt.Value("ShortName"), xValues)

            DiagnosticsOutput("RestartB", xNewExt.Value("ShortName"))
            ThreadPool.QueueUserWorkItem(AddressOf RestartDevice_Worker, xNewExt.Value("ShortName"))

            xOldExts.Remove(xNewExt.Name)
        Next
        For Each xOldExt In xOldExts.SubPackets
            PostEquipmentInformation("Device removed: " & xOldExt.Value("ShortName"))
            DiagnosticsOutput("RestartC", xOldExt.Value("ShortName"))
            ThreadPool.QueueUserWorkItem(AddressOf RestartDevice_Worker, xOldExt.Value("ShortName"))
        Next

        ' A Directory event is sent only when AutoCreate collected at least one new phone.
        If xExts.Count > 0 Then
            PostEquipmentEvent("Directory", xDir)
        End If

    End Sub
End Class
