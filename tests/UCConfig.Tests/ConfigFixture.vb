Imports System.Threading
Imports Xunit

''' <summary>
''' The server (UCServer.exe -exe on port 21990, database uc_cfg_test made anew) and the admin program started as
''' its users start it: frmLoad with the server's address, the log-in dialog answered with the SYSTEM account.
''' The program runs on a thread of its own with a message loop; Run hands a test's steps to that thread. Message
''' boxes are answered with Answer and their texts kept in Messages.
''' </summary>
Public Class ConfigFixture
  Implements IDisposable

  Public Const Server As String = "127.0.0.1:21990"
  Public Const Password As String = "SYSTEM_PASSWORD_PLACEHOLDER"
  Public ReadOnly Messages As New List(Of String)
  Public Answer As DialogResult = DialogResult.OK
  ''' <summary>Fills in and closes any other modal dialog (frmLicense...).</summary>
  Public Dialog As Action(Of Form)
  Private ReadOnly m_Server As Process
  Private ReadOnly m_Registration As Process
  Private m_Ui As Form

  Public Sub New()
    Try
      Using oCommand As New SqlServerOnMariaDb.SqlCommand("Drop Database uc_cfg_test", New SqlServerOnMariaDb.SqlConnection("Server=(local)\UCSERVER;Database=Master"))
        oCommand.ExecuteNonQuery()
      End Using
    Catch ex As Exception
    End Try
    Dim sExe As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe")
    Dim oStart As New ProcessStartInfo("mono", """" & sExe & """ -exe -port=21990 -dbname=uc_cfg_test") With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    m_Server = Process.Start(oStart)
    ' The registration service's address (a setting of 033's proxy) points at its stand-in.
    Dim oSettings As Configuration.SettingsBase = Type.GetType("UCServer.My.MySettings, UCServer").GetProperty("Default").GetValue(Nothing)
    oSettings("UCServer_GalnotecReg_GalnotecReg") = "http://127.0.0.1:21991/"
    m_Registration = Process.Start(New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "GalnotecRegStandIn.exe") & """ -port=21991") With {.UseShellExecute = False})
    Dim bUp As Boolean = False
    For i As Integer = 1 To 60
      Thread.Sleep(1000)
      bUp = New Session().AutoConnect(Server, "Tests", "SYSTEM", Password, "").Success
      If bUp Then Exit For
    Next
    If Not bUp Then Throw New Exception("The server did not start")

    Dim oReady As New ManualResetEvent(False)
    Dim t As New Thread(Sub()
                          m_Ui = New Form
                          m_Ui.CreateControl()
                          Dim h As IntPtr = m_Ui.Handle
                          Dim tmr As New Windows.Forms.Timer With {.Interval = 200}
                          AddHandler tmr.Tick, AddressOf AnswerDialogs
                          tmr.Start()
                          oReady.Set()
                          Application.Run()
                        End Sub)
    t.SetApartmentState(ApartmentState.STA)
    t.IsBackground = True
    t.Start()
    oReady.WaitOne()
    Run(Sub()
          gMdiCommand = Server & " -"
          Dim f As New frmLoad
          f.Show()
        End Sub)
    Assert.True(WaitFor(Function() gfrmMain IsNot Nothing AndAlso gfrmMain.Visible), "frmMain is not shown")
    ' The first page offers the installation wizard or the classic menu: the classic menu.
    Run(Sub() gfrmMain.btnClassic.PerformClick())
  End Sub

  ''' <summary>Runs the steps on the program's thread.</summary>
  Public Sub Run(a As Action)
    Dim ex As Exception = Nothing
    m_Ui.Invoke(Sub()
                  Try
                    a()
                  Catch e As Exception
                    ex = e
                  End Try
                End Sub)
    If ex IsNot Nothing Then Throw New Exception(ex.Message, ex)
  End Sub

  ''' <summary>Waits, with the program's messages going on, until the condition holds on its thread.</summary>
  Public Function WaitFor(f As Func(Of Boolean), Optional iSeconds As Integer = 20) As Boolean
    Dim dEnd As Date = Now.AddSeconds(iSeconds)
    Do
      Dim b As Boolean
      Run(Sub() b = f())
      If b Then Return True
      Thread.Sleep(100)
    Loop While Now < dEnd
    Return False
  End Function

  ''' <summary>The program's open form of the type, once it is there.</summary>
  Public Function OpenForm(Of T As Form)() As T
    Dim f As T = Nothing
    WaitFor(Function()
              f = Application.OpenForms.OfType(Of T).FirstOrDefault
              Return f IsNot Nothing
            End Function)
    Return f
  End Function

  ''' <summary>The messages shown while the steps ran.</summary>
  Public Function Shown(a As Action) As String
    SyncLock Messages
      Messages.Clear()
    End SyncLock
    Run(a)
    SyncLock Messages
      Return String.Join(vbLf, Messages)
    End SyncLock
  End Function

  Private Sub AnswerDialogs(sender As Object, e As EventArgs)
    For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
      Select Case f.GetType.Name
        Case "frmLogin"
          f.Controls.Find("txtUser", True)(0).Text = "SYSTEM"
          f.Controls.Find("txtPassword", True)(0).Text = Password
          CType(f.Controls.Find("OK", True)(0), Button).PerformClick()
        Case "MessageBoxForm"
          SyncLock Messages
            Messages.Add(CStr(f.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
          End SyncLock
          f.DialogResult = Answer
        Case Else
          If f.Modal AndAlso Dialog IsNot Nothing Then Dialog(f)
      End Select
    Next
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    If Not m_Server.HasExited Then m_Server.Kill()
    If Not m_Registration.HasExited Then m_Registration.Kill()
  End Sub
End Class

<CollectionDefinition("Config")>
Public Class ConfigCollection
  Implements ICollectionFixture(Of ConfigFixture)
End Class
