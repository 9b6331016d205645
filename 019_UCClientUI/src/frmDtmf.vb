Imports UCClient.Interfaces

''' <summary>
''' The keypad that sends DTMF digits on a call (ShowDtmf): each key sends its digit on the
''' connection through the device.
''' </summary>
Public Class frmDtmf
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Names the connection that digits are sent on. It is "" until ShowDtmf is first called.
    ''' </summary>
    Private m_ConnId As String = ""
    Private txtDigits As New TextBox

    Public Sub New()
        txtDigits.ReadOnly = True
        txtDigits.SetBounds(8, 8, 156, 23)
        Controls.Add(txtDigits)
        Dim i As Integer = 0
        ' Keys are laid out three per row. For "0" (i = 10) that is column 1, row 3, at x = 8 + 53
        ' = 61 and y = 38 + 102 = 140.
        For Each sKey As String In "1,2,3,4,5,6,7,8,9,*,0,#".Split(","c)
            Dim btn As New Button
            btn.Text = sKey
            btn.SetBounds(8 + (i Mod 3) * 53, 38 + (i \ 3) * 34, 50, 30)
            AddHandler btn.Click, AddressOf Key_Click
            Controls.Add(btn)
            i += 1
        Next
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(172, 180)
        ' Lets the form's KeyPress see typed digits even while a button has focus.
        KeyPreview = True
    End Sub

    Public Sub ShowDtmf(ByVal sConnId As String, ByVal frmOwner As Form)
        ' A call on an already visible keypad switches it to the new connection and clears the
        ' digits shown.
        m_ConnId = sConnId
        txtDigits.Text = ""
        Text = QT("Keypad")
        If Not Visible Then Show(frmOwner)
        Activate()
    End Sub

    Private Sub Key_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' The button's caption is its digit.
        SendDigit(sender.Text)
    End Sub

    Private Sub frmDtmf_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Me.KeyPress
        ' Only the twelve keypad characters are sent. Any other key is ignored.
        If InStr("0123456789*#", e.KeyChar) > 0 Then SendDigit(e.KeyChar)
    End Sub

    Private Sub SendDigit(ByVal sDigit As String)
        On Error GoTo ErrorHandler
        ' The digit is shown before sending, so it stays visible even if SendDTMF fails and the
        ' error is reported.
        txtDigits.Text &= sDigit
        CType(gDevice, IDeviceTelephony).SendDTMF(m_ConnId, sDigit)
        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  frmDtmf.SendDigit")
    End Sub
End Class
