' Drives two link-like labels on the call page: one shows a call's location and keeps its
' coordinates in its Tag, the other shows a web address. setCallLocation fills the location label,
' the mouse-enter and mouse-leave handlers switch each label between underlined and regular fonts,
' and clicking the web label opens its address. Each method uses the same error pattern: DealError
' reports the failure and execution resumes at the next statement.
Imports UCClient
Imports System.DirectoryServices

Partial Public Class CallPage
    Inherits System.Windows.Forms.UserControl

    Private Delegate Sub Delegate_PendingEvent(ByVal Result As UCClient.dbResult)
    Public Delegate Sub Delegate_ShowConn(ByVal xConn As UCClient.dbPacket)
    Public Delegate Sub Delegate_ShowNone()
    Public Delegate Sub DoActionEventHandler(ByVal sAction As String, ByVal xValues As UCClient.dbPacket)
    Public Delegate Sub conSearch_Results_Delegate(ByVal xRows As UCClient.dbPacketList)

    ''' <summary>
    ''' These fonts are passed to setLabelFont with each style change of the matching label.
    ''' </summary>
    Private calLocationFont As Font
    Private calWebFont As Font

    Private Sub setCallLocation(ByVal sText As String, ByVal nLatitude As Double, ByVal nLongitude As Double)
        ' GoTo L1 skips the handler, so it runs only on an error; Resume Next then continues after
        ' the failing line.
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calLocation_TextChanged")
        Resume Next
L1:
        calLocation.Text = sText
        ' Both coordinates being zero means no position, so the label looks like plain text and
        ' its Tag is emptied, which the hover check relies on.
        If nLongitude = 0 And nLatitude = 0 Then
            calLocation.ForeColor = Color.Black
            setLabelFont(calLocation, FontStyle.Regular, calLocationFont)
            calLocation.Tag = ""
        Else
            calLocation.ForeColor = Color.FromArgb(0, 0, 50)
            ' Example: 51.5 and -0.12 give "51.5,-0.12". The numbers always use a dot as the
            ' decimal separator.
            calLocation.Tag = nLatitude.ToString(System.Globalization.CultureInfo.InvariantCulture) & "," & nLongitude.ToString(System.Globalization.CultureInfo.InvariantCulture)
        End If
    End Sub

    Private Sub calLocation_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles calLocation.MouseEnter
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calLocation_MouseEnter")
        Resume Next
L1:
        ' An empty Tag fails this test, so calls without coordinates never get underlined on
        ' hover.
        If Len(calLocation.Tag) > 3 Then setLabelFont(calLocation, FontStyle.Underline, calLocationFont)
    End Sub
    Private Sub calWeb_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles calWeb.MouseEnter
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calWeb_MouseEnter")
        Resume Next
L1:
        setLabelFont(calWeb, FontStyle.Underline, calWebFont)
    End Sub
    Private Sub calLocation_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles calLocation.MouseLeave
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calLocation_MouseLeave")
        Resume Next
L1:
        setLabelFont(calLocation, FontStyle.Regular, calLocationFont)
    End Sub
    Private Sub calWeb_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles calWeb.MouseLeave
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calWeb_MouseLeave")
        Resume Next
L1:
        setLabelFont(calWeb, FontStyle.Regular, calWebFont)
    End Sub

    Private Sub calWeb_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles calWeb.Click
        On Error GoTo L0
        GoTo L1
L0:     DealError(Err.Description & "  @  CallPage.calWeb_Click")
        Resume Next
L1:
        Dim sUrl As String
        If Len(calWeb.Text) > 0 Then
            sUrl = "http://" & calWeb.Text
            System.Diagnostics.Process.Start(sUrl)
        End If
    End Sub

End Class
