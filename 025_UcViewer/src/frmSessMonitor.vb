' Shows the debug traffic of one session in a grid. With no usable SessionId, the form first
' watches the SESSION table, adopts the next added session, then switches to that session's Debug
' request. MonitorEvent moves each incoming event onto the UI thread and either fills the header
' labels or inserts a highlighted row at the top of the grid. ColorTimer counts each row's header
' tag down and restores normal colors at zero, and selecting a row shows its XML in txtDetail.
Imports UCClient

Public Class frmSessMonitor
   ''' <summary>
   ''' Number of ColorTimer ticks a newly inserted row keeps its highlight colors.
   ''' </summary>
   Private Const DelayColor = 10

   Public SessionId As String = ""
   Public MonitorId As String = ""
   ''' <summary>
   ''' True only until the first ADD event arrives; while True, MonitorEvent ignores every other
   ''' event.
   ''' </summary>
   Private WaitNew As Boolean = False

   Public Sub Init()
      On Error GoTo ErrorHandler

      MonitorId = GetGuid(False)
      ' Appending "(" turns an empty SessionId into "(", so an empty id and an id starting with
      ' "(" both wait for a new session.
      If Strings.Left(SessionId & "(", 1) = "(" Then
         WaitNew = True
         scSession.dbMonitor("SESSION", MonitorId, Nothing, New dbEvents("Id,Name,UserId,Application,Start"))
      Else
         scSession.Send("<Packet><Entity>Session</Entity><Command>Debug</Command><Filter><Id>" & SessionId & "</Id></Filter><MonitorId>" & MonitorId & "</MonitorId></Packet>")
      End If

      Me.Show()
      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.Init")
      ' Resume Next skips the failing step, so Me.Show still runs after an error.
      Resume Next
   End Sub


   Private Sub frmSessMonitor_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick
      On Error GoTo ErrorHandler

      ' Clears every logged row; the session labels keep their text.
      Me.Grid.Rows.Clear()

      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.DoubleClick")
      Resume Next
   End Sub


   Private Sub frmSessMonitor_Load(sender As Object, e As EventArgs) Handles MyBase.Load
      On Error GoTo ErrorHandler

      Dim xSessCfg As New SessionConfig
      ' With no SessionId, Init runs only when xSessCfg.Init(Me) returns True.
      If Len(SessionId) = 0 Then
         If xSessCfg.Init(Me) Then
            Me.Init()
         End If
      Else
         Me.Init()
      End If

      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.Load")
      Resume Next
   End Sub


   Private Sub ColorTimer_Tick(sender As Object, e As EventArgs) Handles ColorTimer.Tick
      On Error GoTo ErrorHandler

      Dim x As Int32
      For x = 0 To Grid.Rows.Count - 1
         ' A non-empty Tag marks a row still highlighted, while an empty Tag means it was already
         ' reset.
         If Len(Me.Grid.Rows(x).HeaderCell.Tag) Then
            ' A new row starts at DelayColor, 10, so it reaches 0 and turns white on the tenth
            ' tick.
            Me.Grid.Rows(x).HeaderCell.Tag = Val(Me.Grid.Rows(x).HeaderCell.Tag) - 1
            If Val(Me.Grid.Rows(x).HeaderCell.Tag) <= 0 Then
               Me.Grid.Rows(x).HeaderCell.Tag = ""
               Dim y As Int32
               For y = 0 To Grid.ColumnCount - 1
                  Me.Grid.Rows(x).Cells(y).Style.BackColor = Color.White
                  Me.Grid.Rows(x).Cells(y).Style.ForeColor = Color.Black
               Next
            End If
         End If
      Next

      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.ColorTimer")
      Resume Next
   End Sub

   Public Sub MonitorEvent(sEvent As String, xPacket As dbPacket)
      On Error GoTo ErrorHandler
      Dim sDirection As String = ""
      Dim sEntity As String = ""
      Dim sDetails As String

      ' Called from another thread, the call is queued on the UI thread with the same arguments
      ' and this call returns at once.
      If Me.InvokeRequired Then
         Me.BeginInvoke(New MonitorEvent_Delegate(AddressOf MonitorEvent), sEvent, xPacket)
         Exit Sub
      End If


      If WaitNew Then
         If sEvent <> "ADD" Then Exit Sub
         WaitNew = False
         SessionId = xPacket.Id

         Me.lblApplication.Text = xPacket.Value("Values\Application")
         Me.lblId.Text = xPacket.Value("Values\Id")
         Me.lblStart.Text = xPacket.Value("Values\Start")
         Me.lblUser.Text = xPacket.Value("Values\UserId")
         ' Ends the SESSION monitor and requests Debug packets for the adopted session under the
         ' same MonitorId.
         scSession.dbMonitorEnd(MonitorId)
         scSession.Send("<Packet><Entity>Session</Entity><Command>Debug</Command><Filter><Id>" & SessionId & "</Id></Filter><MonitorId>" & MonitorId & "</MonitorId></Packet>")
         Exit Sub
      End If

      ' UPDATE only refreshes the labels and adds no grid row.
      If sEvent = "UPDATE" Then
         Me.lblApplication.Text = xPacket.Value("Values\Application")
         Me.lblId.Text = xPacket.Value("Values\Id")
         Me.lblStart.Text = xPacket.Value("Values\Start")
         Me.lblUser.Text = xPacket.Value("Values\UserId")
         Exit Sub
      End If

      sDirection = xPacket.Value("Direction")


      Dim xSubPacket As dbPacket
      xSubPacket = xPacket.SubPacket("Values\Debug", True).Clone("Packet")
      ' Takes the name from Entity, else EntityName, else the Type attribute of Entities\Entity; a
      ' new empty dbPacket stands in when that subpacket is missing.
      sEntity = UCase(xSubPacket.Value("Entity", xSubPacket.Value("EntityName", If(xSubPacket.SubPacket("Entities\Entity", False), New dbPacket).Attribute("Type"))))
      sDetails = xSubPacket.OuterXml

      With Me.Grid
         ' Inserting at index 0 keeps the newest packet on top, and the fifth column holds the XML
         ' read back by Grid_SelectionChanged.
         .Rows.Insert(0, Now.ToLongTimeString & " " & sDirection, xSubPacket.Value("RequestId"), xSubPacket.Value("MonitorId"), sEntity, xSubPacket.OuterXml)
         Dim Y As Int32
         For y = 0 To Grid.ColumnCount - 1
            ' Red marks a response, green a request and blue anything else; setting the Tag starts
            ' the ColorTimer countdown.
            Me.Grid.Rows(0).Cells(y).Style.BackColor = IIf(sDirection.ToUpper = "RESPONSE", Color.Red, IIf(sDirection.ToUpper = "REQUEST", Color.Green, Color.Blue))
            Me.Grid.Rows(0).Cells(y).Style.ForeColor = Color.White
            Me.Grid.Rows(0).HeaderCell.Tag = DelayColor
         Next
      End With

      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.MonitorEvent")
      Resume Next
   End Sub


   Private Sub Grid_SelectionChanged(sender As Object, e As EventArgs) Handles Grid.SelectionChanged
      On Error GoTo ErrorHandler

      If Grid.SelectedRows.Count = 0 Then Exit Sub
      ' Cells(4) is the column that MonitorEvent fills with the packet XML.
      Me.txtDetail.Text = Grid.SelectedRows.Item(0).Cells(4).Value

      Exit Sub
ErrorHandler:
      DealError(Err.Description & "  @  frmSessMonitor.Grid_SelectionChanged")
      Resume Next
   End Sub

   Private Sub txtDetail_TextChanged(sender As Object, e As EventArgs) Handles txtDetail.TextChanged

   End Sub
End Class
