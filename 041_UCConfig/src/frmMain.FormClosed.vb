' Part of the main form: declares WithEvents control fields for labels, text boxes, check boxes, a
' group box and buttons, and closes the shared gSession when the form closes. Errors during that
' close are reported through Common.DealError rather than left unhandled.
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label214 As System.Windows.Forms.Label
    Friend WithEvents parCdcSwitchWebServiceUrl As System.Windows.Forms.TextBox
    Friend WithEvents Label215 As System.Windows.Forms.Label
    Friend WithEvents Label151 As System.Windows.Forms.Label
    Friend WithEvents parUserIdReplace As System.Windows.Forms.TextBox
    Friend WithEvents Label213 As System.Windows.Forms.Label
    Friend WithEvents btnNotices As System.Windows.Forms.Button
    Friend WithEvents Label216 As System.Windows.Forms.Label
    Friend WithEvents advRegisterTimer As System.Windows.Forms.TextBox
    Friend WithEvents Label222 As System.Windows.Forms.Label
    Friend WithEvents Label225 As System.Windows.Forms.Label
    Friend WithEvents onlineKey As System.Windows.Forms.TextBox
    Friend WithEvents Label227 As System.Windows.Forms.Label
    Friend WithEvents remoteKey As System.Windows.Forms.TextBox
    Friend WithEvents remoteActivate As System.Windows.Forms.CheckBox
    Friend WithEvents Label226 As System.Windows.Forms.Label
    Public WithEvents Label229 As System.Windows.Forms.Label
    Public WithEvents Label116 As System.Windows.Forms.Label
    Friend WithEvents pnlTapiOptions1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label231 As System.Windows.Forms.Label
    Friend WithEvents tapiSerialValid As System.Windows.Forms.Label
    Friend WithEvents Label230 As System.Windows.Forms.Label
    Friend WithEvents tapiSerial As System.Windows.Forms.TextBox
    Friend WithEvents tapiRelease As System.Windows.Forms.Button

    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Any error raised below jumps to DealError instead of leaving the event handler.
        On Error GoTo DealError
        gSession.Close()
        ' Stops a successful close from falling through into the error handler.
        Exit Sub
DealError:
        ' The error text gets a location suffix so the report shows which handler failed.
        Common.DealError(Err.Description & "  @  frmMain.FormClosed")
        ' Execution resumes at Exit Sub, so after reporting, the handler returns normally.
        Resume Next
    End Sub

End Class
