' Shows a modal login dialog and turns the user's choice into a UCClient.dbResult. AttemptLogin
' opens the form. OK and Cancel only set DialogResult and close it. After ShowDialog returns, the
' trimmed user name and password go to gSession.Login for the given application.
Imports UCClient

Friend Class frmLogin

	Private Sub OK_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles OK.Click

		' GoTo errorexit skips the handler block. After a runtime error, Resume Next continues at
		' the statement after the one that failed, and the error is first logged through
		' Common.DealError.
		On Error GoTo oops
		
		GoTo errorexit
oops: 
		Common.DealError(Err.Description & "  @  frmLogin.OK_Click")
		Resume Next
		
errorexit: 
		Me.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Close()
		
	End Sub
	
	Private Sub Cancel_Click(ByVal Sender As System.Object, ByVal e As System.EventArgs) Handles Cancel.Click
		
		On Error GoTo oops
		
		GoTo errorexit
oops: 
		Common.DealError(Err.Description & "  @  frmLogin.Cancel_Click")
		Resume Next
		
errorexit: 
		Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Close()
		
	End Sub
	
	Public Function AttemptLogin(ByVal sApplication As String) As UCClient.dbResult
		
		On Error GoTo oops
		
		GoTo errorexit
oops: 
		' Unlike the other handlers, an error here ends the call and returns a FAILURE result
		' carrying the error text.
		AttemptLogin = New UCClient.dbResult("FAILURE", Err.Description)
		Common.DealError(Err.Description & "  @  frmLogin.AttemptLogin")
		Exit Function
		
errorexit: 
		Dim dr As UCClient.dbResult
		Dim my_answer As System.Windows.Forms.DialogResult
		
		my_answer = Me.ShowDialog()
		Me.txtUser.Text = Trim(Me.txtUser.Text)
		Me.txtPassword.Text = Trim(Me.txtPassword.Text)
		' Cancel, or closing the window any other way, gives FAILURE with ABORTED, and Login is
		' not called.
		If my_answer = System.Windows.Forms.DialogResult.OK Then
			dr = gSession.Login(sApplication, Me.txtUser.Text, Me.txtPassword.Text)
			AttemptLogin = dr
			dr = Nothing
		Else
			dr = New UCClient.dbResult("FAILURE", "ABORTED")
			AttemptLogin = dr
			dr = Nothing
		End If
		
	End Function
	
	Private Sub frmLogin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

		On Error GoTo oops
		
		GoTo errorexit
oops: 
		Common.DealError(Err.Description & "  @  frmLogin.frmLogin_Load")
		Resume Next
		
errorexit: 
		
		Translate(Me)
		
		Me.txtUser.Focus()
		
		ShowHelp(Me, 0)
	End Sub

End Class
