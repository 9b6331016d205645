''' <summary>
''' Keypad dialog that turns each digit button click into a DTMF send on Device. It closes itself
''' when the close button is pressed or when it is no longer the foreground window. Device must be
''' set before any digit is clicked.
''' </summary>
Friend Class frmDigits


    ' ConnectionId of dialog connection
    Public Device As UCClient.Interfaces.IDeviceTelephony = Nothing
    Public ConnectionId As String = ""

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer250.Tick
        On Error GoTo ErrHandler
        GoTo NextLine
ErrHandler:
        DealError(Err.Description & "  @  frmDigits.Timer1_Tick")
        Resume Next
NextLine:
        ' Checked on every timer tick, so moving focus to any other window dismisses the keypad.
        If GetForegroundWindow() <> Me.Handle Then
            Me.Close()
        End If
    End Sub

    Private Sub Digit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Digit11.Click, Digit10.Click, Digit9.Click, Digit8.Click, Digit7.Click, Digit6.Click, Digit5.Click, Digit4.Click, Digit3.Click, Digit2.Click, Digit1.Click, Digit0.Click
        On Error GoTo ErrHandler
        GoTo NextLine
ErrHandler:
        DealError(Err.Description & "  @  frmDigits.Digit_Click")
        Resume Next
NextLine:
        ' The number after "Digit" indexes the keypad string: Digit11 gives 11, so character 12,
        ' "#", and Digit10 gives "*".
        Dim i As Integer = Val(Mid(sender.name, 6))
        Dim txt As String = Mid("0123456789*#", i + 1, 1)
        Device.SendDTMF("*", txt)
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        On Error GoTo ErrHandler
        GoTo NextLine
ErrHandler:
        DealError(Err.Description & "  @  frmDigits.btnClose_Click")
        Resume Next
NextLine:
        Me.Close()
    End Sub
End Class
