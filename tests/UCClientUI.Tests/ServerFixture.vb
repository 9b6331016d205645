Imports Xunit

' The dialogs are modal and the library's state is shared: the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The server as its users start it (UCServer.exe -exe) on port 22350 with a database of its own, with devices 201
''' and 202; Admin is a session logged in as system that plays the other side (creates and changes entities).
''' </summary>
Public Class ServerFixture
  Implements IDisposable

  Public Const Server As String = "127.0.0.1:22350"
  Public ReadOnly Admin As New Session
  Private ReadOnly m_Server As Process

  Public Sub New()
    Dim oStart As New ProcessStartInfo("mono", """" & IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "UCServer.exe") & """ -exe -port=22350 -dbname=uc_ui2_test") With {.UseShellExecute = False}
    oStart.EnvironmentVariables("MONO_IOMAP") = "all"
    m_Server = Process.Start(oStart)
    For i As Integer = 1 To 60
      Threading.Thread.Sleep(1000)
      If Admin.AutoConnect(Server, "Tests", "system", "SYSTEM_PASSWORD_PLACEHOLDER", "").Success Then Exit For
    Next
    For Each sEntity As String In {"DEVICE", "EXTRADATA"}
      Admin.dbDelete(sEntity, New dbFilter("All"))
    Next
    For Each s As String In {"201,Name=Anna Berg", "202,Name=Ben Carter"}
      Admin.dbCreate("DEVICE", New dbValues("ClassType=DE,ShortName=" & s))
    Next
  End Sub

  ''' <summary>Lets the forms run until the condition holds (at most 10 s).</summary>
  Public Shared Function WaitUntil(f As Func(Of Boolean)) As Boolean
    For i As Integer = 1 To 200
      Application.DoEvents()
      If f() Then Return True
      Threading.Thread.Sleep(50)
    Next
    Return False
  End Function

  ''' <summary>Runs an action on the first open form of that type once it shows (for modal dialogs).</summary>
  Public Shared Sub OnForm(sType As String, a As Action(Of Form))
    Dim tmr As New Timer With {.Interval = 200}
    AddHandler tmr.Tick, Sub()
                           For Each f As Form In Application.OpenForms
                             If f.GetType().Name <> sType OrElse Not f.Visible Then Continue For
                             tmr.Stop()
                             a(f)
                             Exit For
                           Next
                         End Sub
    tmr.Start()
  End Sub

  ''' <summary>A control or field of a form, by name.</summary>
  Public Shared Function Member(o As Object, sName As String) As Object
    Dim f As Reflection.BindingFlags = Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
    Dim p As Reflection.PropertyInfo = o.GetType().GetProperty(sName, f)
    If p IsNot Nothing Then Return p.GetValue(o)
    Return o.GetType().GetField(sName, f).GetValue(o)
  End Function

  ''' <summary>Clicks a button of a form, whether or not its page is in view.</summary>
  Public Shared Sub Click(o As Object, sButton As String)
    GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(Member(o, sButton), New Object() {EventArgs.Empty})
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    Admin.Close()
    If Not m_Server.HasExited Then m_Server.Kill()
  End Sub
End Class

<CollectionDefinition("Server")>
Public Class ServerCollection
  Implements ICollectionFixture(Of ServerFixture)
End Class
