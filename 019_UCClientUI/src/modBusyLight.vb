' Drives an external busy light so that its colour mirrors the line state, availability,
' do-not-disturb, forwarding and message flags. SetBusyLight loads and connects the driver on its
' first use; any failure turns bBusyLight off, and later calls then do nothing for the rest of the
' run.
Imports UCClient.Interfaces
Imports tools.common


Module modBusyLight

    ''' <summary>
    ''' True unless the command line contains -nobusylight, in any letter case.
    ''' </summary>
    Friend bBusyLight As Boolean = (InStr(Command(), "-nobusylight", CompareMethod.Text) = 0)

    ''' <summary>
    ''' Late-bound driver object, created on the first SetBusyLight call while bBusyLight is true.
    ''' </summary>
    Private oBusyLight As Object = Nothing

    Public Sub SetBusyLight(ByVal sState As String, ByVal sAvail As String, ByVal sForward As String, ByVal sDnd As String, ByVal sMsgState As String)
        On Error GoTo EH

        ' Webinar availability shows as busy whatever the line state.
        If sAvail = "WEBINAR" Then sState = "OFFHOOK"

        If bBusyLight = True Then
            If oBusyLight Is Nothing Then
                oBusyLight = CreateNetObjectFrom(My.Application.Info.DirectoryPath & "\BusyLightDriver.dll", "BusyLightDriver.BusyLight")
                If oBusyLight Is Nothing Then
                    bBusyLight = False
                    Exit Sub
                Else
                    ' Cleared first so that if Connect raises, Resume Next reaches the check below
                    ' with False and the sub exits.
                    bBusyLight = False
                    bBusyLight = oBusyLight.Connect()
                    If bBusyLight = False Then
                        Exit Sub
                    End If
                End If
            End If
            Select Case UCase(sState)
                Case "HELD"
                    oBusyLight.Pulse2(Color.Yellow, Color.Black)
                Case "MISSING"
                    oBusyLight.LampOff()
                Case "OFFHOOK"
                    If IsTrue(sMsgState) = True Then
                        oBusyLight.Pulse2(Color.Red, Color.Red, Color.Red, Color.Magenta)
                    Else
                        oBusyLight.SetColor(Color.Red)
                    End If
                Case "ONHOOK"
                    ' For ONHOOK, a waiting message with DND or forward pulses blue and magenta, a
                    ' message alone pulses green and magenta, DND or forward alone gives solid
                    ' blue, and otherwise the lamp is solid green.
                    If IsTrue(sMsgState) = True And (IsTrue(sDnd) = True Or IsTrue(sForward) = True) Then
                        oBusyLight.Pulse2(Color.Blue, Color.Blue, Color.Blue, Color.Magenta)
                    ElseIf IsTrue(sMsgState) = True Then
                        oBusyLight.Pulse2(Color.Green, Color.Black, Color.Magenta, Color.Black)
                    ElseIf IsTrue(sDnd) = True Or IsTrue(sForward) = True Then
                        oBusyLight.SetColor(Color.Blue)
                    Else
                        oBusyLight.SetColor(Color.Green)
                    End If
                Case "RINGING"
                    oBusyLight.Pulse2(Color.Red, Color.Red, Color.Black, Color.Black)
                Case Else
                    oBusyLight.LampOff()
            End Select
        End If


restart:    Return
EH:     DealError(Err.Description & "  @  basInterface.SetBusyLight") : Resume Next
    End Sub


End Module
