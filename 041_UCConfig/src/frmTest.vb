' Provides a small test window that checks how a typed telephone number would be dialed for one
' site. TestDialog stores the site id, registers the form in gFormTest and shows it, and closing
' the form clears gFormTest again. siteTestCheck_Click sends the number to the server and shows
' any immediate failure. UpdateSiteTestDesc shows the dialed number from a result and can be
' called from any thread.
Imports UCClient

Partial Public Class frmTest

    ''' <summary>
    ''' The site id passed to TestDialog, which siteTestCheck_Click sends as the packet's Id.
    ''' </summary>
    Private m_SiteId As String = ""

    Sub TestDialog(ByVal sSiteId As String, ParentForm As Form)
        On Error GoTo PROC_ERR

        gFormTest = Me
        m_SiteId = sSiteId
        Me.Show()

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.TestDialog")
        Resume Next
    End Sub

    Private Sub siteTestTel_TextChanged(sender As Object, e As EventArgs) Handles siteTestTel.TextChanged

        On Error GoTo PROC_ERR

        ' Checking is only possible once a number has been entered.
        siteTestCheck.Enabled = Len(siteTestTel.Text) > 0

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.siteTestTel_TextChanged")
        Resume Next

    End Sub

    Private Sub siteTestCheck_Click(sender As Object, e As EventArgs) Handles siteTestCheck.Click

        On Error GoTo PROC_ERR

        Dim xRes As dbResult
        Dim xPacket As New dbPacket

        xPacket.Value("Destination") = siteTestTel.Text
        xPacket.Value("Id") = m_SiteId

        xRes = gSession.dbCommand("EQUIPMENT", "ValidateDestination", xPacket, "VALIDATEDESTINATION")
        ' Success and pending both clear the description, because the dialed number is shown by
        ' UpdateSiteTestDesc.
        If xRes.Success Or xRes.Pending Then
            siteTestDesc.Text = ""
        Else
            ' NOTHOSTED gets its own message telling the user to connect to the telephone system
            ' first. Other errors show the server's error text.
            If xRes.ErrorCode = "NOTHOSTED" Then
                siteTestDesc.Text = QT("Failure", False, "", "") & ": " & QT("Connect to the Telephone System first.", False, "", "")
            Else
                siteTestDesc.Text = QT("Failure", False, "", "") & ": " & xRes.ErrorText
            End If
        End If

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.siteTestCheck_Click")
        ' Unlike the other handlers, this one jumps to the exit instead of continuing, so a failed
        ' command does not run the remaining result handling.
        Resume PROC_EXIT

    End Sub

    Public Delegate Sub delegate_UpdateSiteTestDesc(res As dbResult)

    Public Sub UpdateSiteTestDesc(ByVal res As dbResult)

        On Error GoTo PROC_ERR

        ' When called off the UI thread, the call is re-queued onto the form's thread with
        ' BeginInvoke and this call returns at once.
        If InvokeRequired Then
            BeginInvoke(New delegate_UpdateSiteTestDesc(AddressOf Me.UpdateSiteTestDesc), New Object() {(res)})
            Exit Sub
        End If

        ' Shows the NewDestination value from the result.
        siteTestDesc.Text = QT("Number that will be dialed", False, "", "") & ": " & res.Value("NewDestination")

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.UpdateSiteTestDesc")
        Resume Next
    End Sub

    Private Sub frmTest_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo PROC_ERR

        ' Clearing the global reference means gFormTest refers to this form only while it is open.
        gFormTest = Nothing

PROC_EXIT:
        Exit Sub

PROC_ERR:
        DealError(Err.Description + "  @  " + "frmMain.frmTest_FormClosed")
        Resume Next
    End Sub

End Class
