''' <summary>
''' A user control that shows one telephony feature state (forward, message or do-not-disturb) as an
''' icon and a translated label, and acts on that feature when clicked. Initialize must run first:
''' it binds the device whose DeviceEvent drives refreshes and whose properties Redraw reads. An
''' ACCOUNTUPDATE event triggers Redraw, which re-reads the state into m_State, and the click
''' handler decides what to send from that cached value. Mouse enter and leave switch the background
''' image and the border colour drawn in Paint.
''' </summary>
Public Class StateButton
    
    Private m_Type As String = ""
    Private m_State As String = ""
    Private m_MouseOver As Boolean = False


    Public Delegate Sub Delegate_Redraw()


    ''' <summary>
    ''' The device is stored before the type is checked, so an unsupported type still leaves it
    ''' bound but returns False without drawing; the type is upper-cased, so "dnd" is accepted as
    ''' "DND".
    ''' </summary>
    Public Function Initialize(ByVal _Device As UCClient.Interfaces.IDeviceTelephony, ByVal sStateType As String) As Boolean

        On Error GoTo ErrorHandler

        Me.m_Device = _Device

        m_Type = UCase(sStateType)
        Select Case m_Type
            Case "FORWARD", "MESSAGE", "DND"
                'OK
            Case Else
                Return False
        End Select

        Redraw()

        Return True

ErrorHandler:
        DealError(Err.Description & "  @  StateButton.Initialize")
        Resume Next
    End Function

    Public Sub Translate()
        On Error GoTo ErrorHandler

        UCClientUI.Translate(Me)

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.Translate")
        Resume Next
    End Sub

    Private WithEvents m_Device As UCClient.Interfaces.IDeviceTelephony
    ''' <summary>
    ''' Events other than ACCOUNTUPDATE are ignored.
    ''' </summary>
    Private Sub m_Device_DeviceEvent(ByVal Packet As UCClient.dbPacket) Handles m_Device.DeviceEvent
        On Error GoTo ErrorHandler

        Select Case UCase(Packet("Event"))
            Case "ACCOUNTUPDATE"
                Redraw()
        End Select

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.m_Device_DeviceEvent")
        Resume Next
    End Sub

    Public Sub Redraw()
        On Error GoTo ErrorHandler

        ' Device events may arrive off the UI thread, so the call is re-queued onto the control's
        ' thread and this call returns before anything is drawn.
        If Me.InvokeRequired Then
            BeginInvoke(New Delegate_Redraw(AddressOf Redraw))
            Exit Sub
        End If

        ' The property name is the type plus "State", for example "DNDState".
        m_State = m_Device.GetProperty(m_Type & "State")
        If m_Type = "MESSAGE" Then
            ' A false message state is shown as a translated "(None)" rather than as the raw
            ' value.
            If IsFalse(m_State) Then m_State = "(" & QT("None") & ")"
            Label1.Text = QT("Messages") & ": " & m_State
            Pic.Image = UCClientUI.EntityPicture(m_Type, IIf(IsTrue(m_State), "ON", "OFF"))
        Else
            Pic.Image = UCClientUI.EntityPicture(m_Type, m_State)
            Label1.Text = QT(Proper(m_Type)) & ": " & QT(Proper(m_State))
        End If

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.Redraw")
        Resume Next
    End Sub

    Private Sub StateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click, Pic.Click, Label1.Click
        On Error GoTo ErrorHandler

        Select Case m_Type
            Case "DND"
                ' Any cached state other than "ON" sends "ON"; m_State itself only changes when
                ' Redraw runs again.
                If m_State = "ON" Then
                    m_Device.Feature(m_Type, "OFF")
                Else
                    m_Device.Feature(m_Type, "ON")
                End If
            ' Clicking a forward button sends nothing.
            Case "FORWARD"
            Case "MESSAGE"
                m_Device.MakeCall("VM")
        End Select

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.Click")
        Resume Next
    End Sub

    Private Sub StateButton_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseEnter, Pic.MouseEnter, Label1.MouseEnter
        On Error GoTo ErrorHandler

        m_MouseOver = True
        ' Hovering drops the background image, and MouseLeave restores it.
        Me.BackgroundImage = Nothing
        Invalidate()

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.MouseEnter")
        Resume Next
    End Sub

    Private Sub StateButton_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseLeave, Pic.MouseLeave, Label1.MouseLeave
        On Error GoTo ErrorHandler

        m_MouseOver = False
        Me.BackgroundImage = My.Resources.PresenceOps
        Invalidate()

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.MouseLeave")
        Resume Next
    End Sub

    Private Sub StateButton_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        On Error GoTo ErrorHandler

        ' Width and height are reduced by one so the right and bottom edges fall inside the
        ' control; a 100-pixel-wide control gets a border spanning x 0 to 99.
        e.Graphics.DrawRectangle(IIf(m_MouseOver, Pens.CornflowerBlue, Pens.LightBlue), New Rectangle(0, 0, Me.Width - 1, Me.Height - 1))

        Exit Sub
ErrorHandler:
        DealError(Err.Description & "  @  StateButton.Paint")
        Resume Next
    End Sub
End Class
