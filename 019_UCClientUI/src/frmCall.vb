' Shows the details of one call. On load it requests the call whose key is in Id from the session
' and fills the number and name boxes, the durations, the start time, the trunk and the icons. It
' then adds one grid row for each connection of the call. Duration and Direction turn raw packet
' values into display text for both the header fields and the grid rows. Id must be set before the
' form loads, and any error is passed to DealError before running continues at the next statement.
Imports UCClient

Public Class frmCall
    ''' <summary>
    ''' Sent as CallId in the GetCall request when the form loads.
    ''' </summary>
    Public Id As String = ""

    Private Sub frmCall_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        On Error GoTo ErrorHandler

        Dim sDirection As String
        Dim oResult As dbResult
        Dim bMissed As Boolean
        Dim oCall As dbPacket = Nothing
        Dim oRow As dbPacket

        Translate(Me)

        oResult = gSession.dbCommand("SESSION", "GetCall", New dbPacket("Packet", "CallId=" & Id))
        If oResult.Success Then
            oCall = oResult.Packet.SubPacket("Call", False)

            ' The number box is sized to its measured text so that the name box can be placed 2
            ' pixels to its right.
            txtCalled.Width = TextRenderer.MeasureText(oCall.Value("CalledTel", Nothing), txtCalled.Font).Width
            txtCalled.Text = oCall.Value("CalledTel", Nothing)
            txtCalledName.Left = txtCalled.Right + 2
            txtCalledName.Text = oCall.Value("CalledContact\Name", Nothing)


            txtCaller.Width = TextRenderer.MeasureText(oCall.Value("CallerTel", Nothing), txtCalled.Font).Width
            txtCaller.Text = oCall.Value("CallerTel", Nothing)
            txtCallerName.Left = txtCaller.Right + 2
            txtCallerName.Text = oCall.Value("CallerContact\Name", Nothing)

            ' A class type of CI or CU keeps the name from the call. Any other type, including a
            ' missing one (which defaults to CE), looks the number up in the contact cache and
            ' uses its DisplayName, keeping the current text when that value is absent.
            Select Case oCall.Value("CallerContact\ClassType", "CE")
                Case "CI", "CU"
                Case Else
                    oRow = ContactCacheGet(oCall.Value("CallerTel", Nothing))
                    If oRow IsNot Nothing Then
                        txtCallerName.Text = oRow.Value("DisplayName", txtCallerName.Text)
                    End If
            End Select
            Select Case oCall.Value("CalledContact\ClassType", "CE")
                Case "CI", "CU"
                Case Else
                    oRow = ContactCacheGet(oCall.Value("CalledTel", Nothing))
                    If oRow IsNot Nothing Then
                        txtCalledName.Text = oRow.Value("DisplayName", txtCalledName.Text)
                    End If
            End Select

            txtConnected.Text = Duration(oCall.Value("DurationConnected", Nothing))
            txtDir.Text = Direction(oCall.Value("Direction", Nothing), IsTrue(oCall.Value("Missed", Nothing)))
            txtDuration.Text = Duration(oCall.Value("DurationTotal", Nothing))
            txtHeld.Text = Duration(oCall.Value("DurationHeld", Nothing))
            txtOther.Text = Duration(oCall.Value("DurationOther", Nothing))
            txtRinging.Text = Duration(oCall.Value("DurationRinging", Nothing))
            ' Start is parsed with CDate, converted to local time and shown in general date-time
            ' format.
            txtStart.Text = Format(CDate(oCall.Value("Start", Nothing)).ToLocalTime, "G")
            txtTrunk.Text = oCall.Value("Trunk", Nothing)

            picCalled.Image = EntityPicture("Contact", oCall.Value("CalledContact\ClassType", Nothing), 0)
            picCaller.Image = EntityPicture("Contact", oCall.Value("CallerContact\ClassType", Nothing), 0)

            bMissed = IsTrue(oCall.Value("Missed", Nothing))
            ' Only the first letter of Direction is used, ignoring case: a missed inbound call
            ' gives DirectionMissed, an answered outbound call gives DirectionOut, and anything
            ' else gives DirectionInt or DirectionNo ans.
            Select Case UCase(Mid(oCall.Value("Direction", Nothing), 1, 1))
                Case "I"
                    sDirection = IIf(bMissed, "Missed", "In")
                Case "O"
                    sDirection = IIf(bMissed, "No ans", "Out")
                Case Else
                    sDirection = IIf(bMissed, "No ans", "Int")
            End Select
            picDir.Image = GetPicture("Direction" & sDirection)

            For Each oRow In oCall.SubPacket("Connections", False).SubPackets
                ' A connection counts as unanswered for its icon unless its ClassType is XC.
                bMissed = (oRow.Value("ClassType", Nothing) <> "XC")

                Select Case UCase(Mid(oRow.Value("Direction", Nothing), 1, 1))
                    Case "I"
                        sDirection = IIf(bMissed, "Missed", "In")
                    Case "O"
                        sDirection = IIf(bMissed, "No ans", "Out")
                    Case Else
                        sDirection = IIf(bMissed, "No ans", "Int")
                End Select
                ' Each row holds the icon, the local start time, the contact number, the name, the
                ' direction text (never shown as missed) and the total duration.
                Grid.Rows.Add(GetPicture("Direction" & sDirection), _
                Format(CDate(oRow.Value("Start", Nothing)).ToLocalTime, "T"), _
                    oRow.Value("ContactTel", Nothing), oRow.Value("Contact\Name", Nothing), _
                    Direction(oRow.Value("Direction", Nothing), False), Duration(oRow.Value("DurationTotal", Nothing)))
            Next
        End If

        ShowHelp(Me, 0)

        Exit Sub
        '--------
ErrorHandler:
        ' Resume Next carries on after the failing statement, so one bad field does not leave the
        ' rest of the form empty.
        DealError(Err.Description & "  @  frmCall.Load")
        Resume Next
    End Sub

    Public Function Duration(sDuration As String) As String
        On Error GoTo ErrorHandler

        Dim nDuration As Integer

        ' Val reads leading digits only, so an empty, zero or non-numeric value shows "-". For
        ' example, "90" is passed to TranslateDuration as 90.
        nDuration = Val(sDuration)
        If nDuration = 0 Then
            Return "-"
        Else
            Return gTranslate.TranslateDuration(nDuration, 2, False)
        End If
        Exit Function
        '--------
ErrorHandler:
        DealError(Err.Description & "  @  frmCall.Duration")
        Resume Next
    End Function

    Public Function Direction(sDir As String, bMissed As Boolean) As String
        On Error GoTo ErrorHandler

        Select Case UCase(Mid(sDir, 1, 1))
            Case "I"
                sDir = IIf(bMissed, "Missed", "Inbound")
            Case "N"
                sDir = IIf(bMissed, "Missed", "Internal")
            Case "O"
                sDir = IIf(bMissed, "No answer", "Outbound")
            Case Else
                sDir = IIf(bMissed, "Missed", "Unknown")
        End Select
        Return Translate(sDir, False, "", "")

        Exit Function
        '--------
ErrorHandler:
        DealError(Err.Description & "  @  frmCall.Direction")
        Resume Next
    End Function

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        On Error GoTo ErrorHandler


        Close()

        Exit Sub
        '--------
ErrorHandler:
        DealError(Err.Description & "  @  frmCall.btnClose_Click")
        Resume Next
    End Sub

End Class
